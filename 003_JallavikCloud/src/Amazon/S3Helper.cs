/*
 * Static S3 helpers: a lazily created shared client, the bucket name read from app settings,
 * conversion of URL-style asset paths into bucket keys, the public/private check that
 * S3FileTransfer uses to pick an upload ACL, bucket deletion, and directory key normalising.
 * TryConvertS3Path looks for a known folder name in the path and keeps what follows it, using
 * Contains to find the folder and Translate or IsGuid to cut the path.
 */
using System;
using System.Configuration;
using System.Threading;
using System.Web;
using Amazon;
using Amazon.EC2;
using Amazon.EC2.Model;
using Amazon.S3;
using Amazon.S3.Model;
using Amazon.S3.Transfer;
using Jallavik.Cloud.Common;
using Jallavik.FileSync.Common;

namespace Jallavik.Cloud.Amazon
{
    internal static class S3Helper
    {
        static S3Helper()
        {
        }
        #region properties

        private static AmazonS3Client p_awsClient;

        /// <summary>
        /// Created on first access from the SDK's default credentials and configuration. If
        /// construction throws, the error is logged, null is returned, and the next access tries
        /// again.
        /// </summary>
        private static AmazonS3Client _awsClient
        {
            get
            {
                if (p_awsClient != null)
                {
                    return p_awsClient;
                }

                try
                {
                    p_awsClient = new AmazonS3Client();
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }

                return p_awsClient;
            }
        }

        private static String _bucketName
        {
            // Read from the BlobStorageName app setting on every access.
            get { return ConfigurationManager.AppSettings["BlobStorageName"]; }
        }

        internal static String BucketName
        {
            get { return _bucketName; }
        }

        internal static AmazonS3Client BlobClient
        {
            get { return _awsClient; }
        }

        #endregion

        #region private methods

        /// <summary>
        /// The path is URL-decoded, lowercased and parsed as an absolute Uri, whose segments keep
        /// their trailing slashes. The first folder name that matches, in the order written,
        /// decides the key. For ".../site/uploadedimages/a/b.png" the result is
        /// "uploadedimages/a/b.png" and the method returns true. With no match, it returns false
        /// and blobPath is the decoded path without a folder prefix.
        /// </summary>
        internal static bool TryConvertS3Path(string path, out string blobPath)
        {
            bool success = true;
            string blobPathKey = string.Empty;

            path = HttpUtility.UrlDecode(path);
            path = path.ToLower();
            Uri uri = new Uri(path);
            string subkey = string.Empty;
            if (Contains(path, "dmdata"))
            {
                subkey = "dmdata";
                // Only the last segment is kept, so ".../dmdata/x/y.xml" becomes "dmdata/y.xml".
                blobPathKey += uri.Segments[uri.Segments.Length - 1];
            }
            else if (Contains(path, "uploadedimages"))
            {
                subkey = "uploadedimages";
                blobPathKey = Translate(uri.Segments, subkey, blobPathKey);
            }
            else if (Contains(path, "uploadedfiles"))
            {
                subkey = "uploadedfiles";
                blobPathKey = Translate(uri.Segments, subkey, blobPathKey);
            }
            else if (Contains(path, "assetlibrary"))
            {
                subkey = "assetlibrary";
                var blobPathKeyFound = false;
                // Keeps every segment from the first GUID segment onward.
                // ".../assetlibrary/site/<guid>/img.jpg" becomes "<guid>/img.jpg", and the folder
                // prefix is added later.
                foreach (var seg in uri.Segments)
                {
                    if (blobPathKeyFound || IsGuid(seg))
                    {
                        if (!blobPathKeyFound)
                        {
                            blobPathKeyFound = true;
                        }
                        blobPathKey += HttpUtility.UrlDecode(seg);
                    }
                }
                blobPathKey = blobPathKey.TrimEnd('/');
            }
            else if (Contains(path, "privateassets"))
            {
                subkey = "privateassets";
                blobPathKey = Translate(uri.Segments, subkey, blobPathKey);
            }
            else if (Contains(path, "assets"))
            {
                subkey = "assets";
                blobPathKey = Translate(uri.Segments, subkey, blobPathKey);
            }
            else
            {
                blobPathKey = path;
                subkey = "";
                success = false;
            }
            path = blobPathKey.Replace("//", "/");
            blobPath = HttpUtility.UrlDecode(path);
            if (success)
                blobPath = subkey + "/" + blobPath;

            return success;
        }

        private static bool Contains(string path, string subkey)
        {
            // Matches the folder name only as a whole segment with either separator, so
            // "uploadedimages" does not match inside "myuploadedimagesx".
            return path.Contains("\\" + subkey + "\\") || path.StartsWith(subkey + "\\") || path.StartsWith(subkey + "/") || path.Contains("/" + subkey + "/");
        }

        /// <summary>
        /// Concatenates the segments after the first segment equal to the container name plus "/",
        /// then trims the trailing slash. A later segment with the same name is skipped as well. If
        /// the name never appears, only the trimmed prefix is returned.
        /// </summary>
        private static String Translate(String[] segments, String containerName, String prefix)
        {
            bool begin = false;
            foreach (string seg in segments)
            {
                if (seg == containerName + "/")
                {
                    begin = true;
                    continue;
                }

                if (begin)
                {
                    prefix += seg;
                }
            }

            return prefix.TrimEnd('/');
        }

        internal static Boolean IsGuid(String s)
        {
            // Uri segments end with "/", which Guid.TryParse would reject.
            s = s.TrimEnd('/');
            Guid g;
            return Guid.TryParse(s, out g);
        }

        /// <summary>
        /// Returns false when the key starts with any private folder prefix, with or without a
        /// leading slash. Otherwise it returns true.
        /// </summary>
        internal static Boolean CanMakePublic(String key)
        {
            try
            {
                foreach (string p in GlobalVariable.PrivateFolderPrefix)
                {
                    if (key.StartsWith(p) || key.StartsWith(p + "/") || key.StartsWith("/" + p + "/"))
                    {
                        return false;
                    }
                }

                return true;
            }
            catch(AmazonS3Exception)
            {
                return false;
            }
        }

        private static void DeleteBucket(String bucketName)
        {
            S3Helper.DeleteBucket(_awsClient, bucketName);
        }

        /// <summary>
        /// Deletes every object page by page before deleting the bucket, since S3 refuses to delete
        /// a bucket that still holds objects.
        /// </summary>
        internal static void DeleteBucket(AmazonS3Client client, String bucketName)
        {
            try
            {
                ListObjectsRequest getObjectsRequest = new ListObjectsRequest();
                getObjectsRequest.BucketName = bucketName;
                ListObjectsResponse getObjectsResponse = null;
                do
                {
                    // Listing, per-object deletes and the final bucket delete all use the client
                    // passed in.
                    getObjectsResponse = client.ListObjects(getObjectsRequest);

                    foreach (S3Object s3Object in getObjectsResponse.S3Objects)
                    {
                        DeleteObjectRequest deleteObjectRequest = new DeleteObjectRequest();
                        deleteObjectRequest.BucketName = bucketName;
                        deleteObjectRequest.Key = s3Object.Key;

                        client.DeleteObject(deleteObjectRequest);
                    }

                    // NextMarker sets where the next page starts. The method then waits one minute
                    // after each page before checking IsTruncated.
                    getObjectsRequest.Marker = getObjectsResponse.NextMarker;
                    getObjectsResponse.Dispose();
                    Thread.Sleep(new TimeSpan(0, 1, 0));
                } while (getObjectsResponse.IsTruncated);

                DeleteBucketRequest deleteBucketRequest = new DeleteBucketRequest();
                deleteBucketRequest.BucketName = bucketName;

                client.DeleteBucket(deleteBucketRequest);
            }
            catch (AmazonS3Exception s3Exception)
            {
                S3Exception.Throw(s3Exception);
            }
        }

        #endregion

        #region public methods

        /// <summary>
        /// Ensures exactly one trailing slash, so "a//" and "a" both become "a/". Null or empty
        /// input is returned unchanged.
        /// </summary>
        internal static String ValidateDirectoryKey(String path)
        {
            if (!String.IsNullOrEmpty(path))
            {
                path = path.TrimEnd('/') + "/";
            }

            return path;
        }

        #endregion
    }
}
