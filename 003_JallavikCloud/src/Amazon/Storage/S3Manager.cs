/*
 * Wraps the Amazon S3 SDK client for bucket and object work under one pair of credentials. The
 * PutObject and PutBucket variants create content, GetObjectStream and ListObjects read it, and
 * DeleteBucket, DeleteFolder and DeleteObject remove it. Every call goes through the lazily
 * created S3Client property, so the SDK client is built on first use and then reused for the life
 * of the instance. ListObjects copies the SDK listing into the program's own S3ObjectResponse and
 * S3Object types. Some methods rethrow S3 errors, while DeleteFolder and DeleteObject only log
 * them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Amazon;
using Amazon.S3;
using Amazon.S3.Model;
using Jallavik.Cloud.Azure;
using Jallavik.FileSync.Common;
namespace Jallavik.Cloud.Amazon.Storage
{
    /// <summary>
    /// Summary description for S3Manager
    /// </summary>
    public class S3Manager : HandleProgressChangeEvent
    {
        string _accessKey = String.Empty;
        string _secretKey = String.Empty;
        /// <summary>
        /// Cached SDK client, null until S3Client is first read.
        /// </summary>
        AmazonS3 _s3Client = null; 

        public S3Manager(string AccessKey, string SecretKey)
        {
            _accessKey = AccessKey;
            _secretKey = SecretKey;
        }

        private AmazonS3 S3Client
        {
            get
            {
                if (_s3Client == null)
                {
                    // Created once from the stored keys and reused by every later call on this
                    // instance.
                    _s3Client = AWSClientFactory.CreateAmazonS3Client(_accessKey, _secretKey); 
                }
                return _s3Client;
            }
        }

        /// <summary>
        ///  Invokes the PutObject method for the AmazonS3Client with a PublicRead ACL
        /// </summary>
        public bool PutObject(string BucketName, string File)
        {
            // Defaults to a public-read ACL; callers who want private objects must use the
            // overload with PublicRead false.
            return PutObject(BucketName, File, true);
        }

        /// <summary>
        /// Invokes the PutObject method for the AmazonS3Client
        /// </summary>
        /// <param name="File"></param>
        /// <param name="PublicRead"></param>
        /// <returns></returns>
        public bool PutObject(string BucketName, string File, bool PublicRead)
        {
            try
            {
                // Uploads the local file at File. PublicRead false gives the bucket owner full
                // control instead of public read access.
                S3Client.PutObject(new PutObjectRequest()
                                           {
                                               BucketName = BucketName,
                                               FilePath = File,
                                               CannedACL = PublicRead ? S3CannedACL.PublicRead : S3CannedACL.BucketOwnerFullControl
                                           });
            }
            catch (AmazonS3Exception)
            {
                // The method either throws or returns true, so the Boolean never signals a
                // failure.
                throw;
            }

            return true;
        }

        public bool PutObject(string BucketName, string FileName, Stream InputStream, bool PublicRead)
        {
            try
            {
                // Stream upload under the key FileName, with the same ACL choice as the file
                // overload.
                S3Client.PutObject(new PutObjectRequest()
                {
                    BucketName = BucketName,
                    InputStream = InputStream,
                    Key = FileName,
                    CannedACL = PublicRead ? S3CannedACL.PublicRead : S3CannedACL.BucketOwnerFullControl
                });
            }
            catch (AmazonS3Exception)
            {
                throw;
            }

            return true;
        }

        /// <summary>
        /// creates an S3 bucket in the specified region
        /// </summary>
        public bool PutBucketInRegion(string BucketName, string RegionName)
        {
            try
            {
                // BucketRegionName asks S3 to create the bucket in that region; PutBucket leaves
                // the region unset.
                S3Client.PutBucket(new PutBucketRequest() { BucketName = BucketName, BucketRegionName = RegionName });
            }
            catch (AmazonS3Exception)
            {
                throw;
            }

            return true;
        }

        public bool PutBucket(string BucketName)
        {
            try
            {
                S3Client.PutBucket(new PutBucketRequest() { BucketName = BucketName });
            }
            catch (AmazonS3Exception)
            {
                throw;
            }
            return true;
        }

        public bool DoesBucketExistInCurrentAccount(string BucketName)
        {
            bool bucketExists = false;
            // Uses an exact, case-sensitive name match against the buckets owned by these
            // credentials. A bucket with that name in another account counts as absent.
            List<S3Bucket> buckets = GetBuckets().Select(x => x).Where(x => x.BucketName == BucketName).ToList();

            if (buckets != null && buckets.Count > 0)
            {
                bucketExists = true;
            }
            else
            {
                bucketExists = false;
            }

            return bucketExists;

        }

        public List<S3Bucket> GetBuckets()
        {
            List<S3Bucket> s3Buckets = new List<S3Bucket>();
            // ListBuckets returns only the buckets of the authenticated account. An empty list is
            // returned if the response or its bucket list is null.
            var response = S3Client.ListBuckets();

            if (response != null && response.Buckets != null)
            {
                s3Buckets = response.Buckets;
            }

            return s3Buckets;

        }

        /// <summary>
        /// Cleans up all objects in the bucket and then deletes the bucket, this can be a time consuming process
        /// as there is built in delay in the operations in this process.
        /// </summary>
        public void DeleteBucket(string BucketName)
        {
            try
            {
                //clean up all bucket objects
                ListObjectsResponse response = S3Client.ListObjects(new ListObjectsRequest() { BucketName = BucketName });
                // Each pass deletes the listed objects, lists again from the start and waits 10
                // seconds, even after the last object is gone. It repeats until a listing comes
                // back empty, so relisting picks up objects beyond the first page of a large
                // bucket.
                do
                {
                    foreach (global::Amazon.S3.Model.S3Object entry in response.S3Objects)
                    {
                        S3Client.DeleteObject(new DeleteObjectRequest { BucketName = entry.BucketName, Key = entry.Key });
                    }

                    response = S3Client.ListObjects(new ListObjectsRequest() { BucketName = BucketName });
                    System.Threading.Thread.Sleep(new TimeSpan(0, 0, 10));
                } while (response.S3Objects.Count > 0);

                //delete the actual bucket
                S3Client.DeleteBucket(new DeleteBucketRequest() { BucketName = BucketName});
            }
            catch (AmazonS3Exception amazonS3Exception)
            {
                // A NoSuchBucket error makes deleting a missing bucket a no-op; every other S3
                // error propagates.
                if (amazonS3Exception.ErrorCode != null &&
                    (amazonS3Exception.ErrorCode.Equals("NoSuchBucket")))
                {
                    // thrown when a non-existent bucket gets deleted
                }
                else
                {
                    throw;
                }
            }
        }

        public void DeleteFolder(string BucketName, string FolderName)
        {
            try
            {
                //clean up all bucket objects with matching prefix
                ListObjectsResponse response = S3Client.ListObjects(new ListObjectsRequest() { BucketName = BucketName, Prefix = FolderName });
                // Same loop as DeleteBucket, but limited to keys starting with FolderName, and it
                // sleeps only while objects remain. FolderName "logs" also matches "logs2/x",
                // since it is a plain prefix.
                do
                {
                    foreach (global::Amazon.S3.Model.S3Object entry in response.S3Objects)
                    {
                        S3Client.DeleteObject(new DeleteObjectRequest { BucketName = entry.BucketName, Key = entry.Key });
                    }

                    response = S3Client.ListObjects(new ListObjectsRequest() { BucketName = BucketName, Prefix = FolderName });
                    if (response.S3Objects.Count > 0)
                    {
                        System.Threading.Thread.Sleep(new TimeSpan(0, 0, 10));
                    }
                } while (response.S3Objects.Count > 0);
            }
            catch (AmazonS3Exception amazonS3Exception)
            {
                // S3 errors are logged and swallowed, so callers cannot tell a partial delete from
                // a complete one.
                ConsoleWriter.WriteLine(amazonS3Exception);
            }
        }

        public void DeleteObject(string BucketName, string Key)
        {
            try
            {
                S3Client.DeleteObject(new DeleteObjectRequest
                                               {
                                                   BucketName = BucketName,
                                                   Key = Key
                                               });
            }
            catch (AmazonS3Exception amazonS3Exception)
            {
                // Errors are logged and not rethrown.
                ConsoleWriter.WriteLine(amazonS3Exception);
            }
        }



        public Stream GetObjectStream(string BucketName, string KeyName)
        {
            Stream s = null;
            try
            {
                // Set File name in parameter with path
                var response = S3Client.GetObject(new GetObjectRequest()
                                                  
                                                  {
                                                      BucketName = BucketName,
                                                      Key = KeyName
                                                  }
                                                  );
                if (response != null)
                {
                    // The response is not disposed, so its stream stays open and belongs to the
                    // caller, who must dispose it.
                    s = response.ResponseStream;
                }
            }
            catch (AmazonS3Exception)
            {
                throw;

            }
            // Null only if the SDK returned no response.
            return s;
        }

        public S3ObjectResponse ListObjects(string BucketName)
        {
            // An empty prefix lists from the start of the bucket.
            return ListObjects(BucketName, String.Empty);
        }

        public S3ObjectResponse ListObjects(string BucketName, string Prefix)
        {
            S3ObjectResponse results = new S3ObjectResponse();
            try
            {
                // Sends one request with no Delimiter or Marker. The result holds keys at any
                // depth below Prefix, but only the first page S3 returns, and IsTruncated tells
                // whether more exist.
                ListObjectsRequest request = new ListObjectsRequest { BucketName = BucketName, Prefix = Prefix };
                ListObjectsResponse response = S3Client.ListObjects(request);
                results = ConvertToObjectList(response);
            }
            catch (AmazonS3Exception)
            {
                throw;

            }
            return results;
        }

        private S3ObjectResponse ConvertToObjectList(ListObjectsResponse response)
        {
            // Only the fields named here are copied; Delimiter, Headers, RequestId and the stream
            // fields stay unset. Each S3Object gets BucketName, ETag, Key, LastModified and Owner,
            // but not Size or StorageClass. S3Objects becomes null rather than an empty list when
            // nothing matched.
            S3ObjectResponse res = new S3ObjectResponse
                                                {
                                                    AmazonId2 = response.AmazonId2,
                                                    IsTruncated = response.IsTruncated,
                                                    MaxKeys = response.MaxKeys,
                                                    Name = response.Name,
                                                    NextMarker = response.NextMarker,
                                                    Prefix = response.Prefix,
                                                    S3Objects = (response.S3Objects != null && response.S3Objects.Count > 0) ?
                                                    response.S3Objects.ConvertAll(x => new S3Object() { BucketName = x.BucketName, ETag = x.ETag,
                                                                                                         Key = x.Key, LastModified = x.LastModified,
                                                                                                         Owner = (x.Owner != null) ? new Owner { DisplayName = x.Owner.DisplayName,
                                                                                                                                                 Id = x.Owner.Id } : null }) : null
                                                };

            return res;
        }

      
    }
}
