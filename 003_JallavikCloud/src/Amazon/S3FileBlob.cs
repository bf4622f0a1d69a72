using Jallavik.Cloud.Azure;
using Jallavik.Storage;
using System;
using System.Text;
using System.IO;
using Amazon.S3;
using Amazon.S3.Model;

namespace Jallavik.Cloud.Amazon
{
    /// <summary>
    /// Represents an easy way to handle files in our S3 cloud storage.
    /// </summary>
    public class S3FileBlob
    {
        /// <summary>
        ///  Writes all the text to a file specified
        /// </summary>
        /// <param name="contents">String to write to file</param>
        /// <param name="path"> File path</param>
        public static void WriteAllText(String contents, String path)
        {
            // Paths that do not convert to a cloud key are rejected rather than written locally.
            if (S3Helper.TryConvertS3Path(path, out path))
            {
                var request = new global::Amazon.S3.Model.PutObjectRequest();
                request.WithContentBody(contents);
                request.WithKey(path);
                request.WithBucketName(S3Helper.BucketName);
                using (var result = S3Helper.BlobClient.PutObject(request))
                {
                }
            }
            else
            {
                throw new Exception("Unknown path reference detected:" + path);
            }
        }


        
        /// <summary>
        /// Writes all the text to a file specified.
        /// </summary>
        /// <param name="contents">String to write to file</param>
        /// <param name="path"> File path</param>
        /// <param name="encoding">Encoding to use</param>
        public static void WriteAllText(String contents, String path, Encoding encoding)
        {
            WriteAllText(contents, path);
        }

        /// <summary>
        /// Uploads a file
        /// </summary>
        /// <param name="sourceFileName">Full path and file name from source</param>
        /// <param name="destFileName">Destination full path and file name</param>
        public static void UploadFile(String sourceFileName, String destFileName)
        {
            if (S3Helper.TryConvertS3Path(destFileName, out destFileName))
            {                
                S3FileTransfer.TransferFile(S3Helper.BlobClient, sourceFileName, null, S3Helper.BucketName, destFileName);
            } 
            else
            {
                throw new Exception("Unknown path reference detected:" + destFileName);
            }
            
        }


        
        /// <summary>
        /// Copies an existing blob to the specified destination.
        /// </summary>
        /// <param name="sourceFileName">Source file name</param>
        /// <param name="destFileName">Destination full path and filename</param>
        /// <param name="overwrite">Overwrite the existing file</param>
        public static void Copy(String sourceFileName, String destFileName, Boolean overwrite)
        {
            if (!overwrite && Exists(destFileName))
            {
                throw new IOException("Destination file already exists:" + destFileName);
            }
            if (S3Helper.TryConvertS3Path(destFileName, out destFileName))
            {
                S3Helper.TryConvertS3Path(sourceFileName, out sourceFileName);
                var request = new global::Amazon.S3.Model.CopyObjectRequest();
                request.SourceBucket = S3Helper.BucketName;                                                
                request.DestinationBucket = S3Helper.BucketName;
                request.SourceKey = sourceFileName;
                request.DestinationKey = destFileName;
                // Public read is granted only when the destination passes CanMakePublic; otherwise
                // the copy gets the request's default ACL.
                if (S3Helper.CanMakePublic(destFileName)) {
                    request.CannedACL = S3CannedACL.PublicRead;
                }
                using (var result = S3Helper.BlobClient.CopyObject(request))
                {
                }            
            }
            else
            {
                throw new Exception("Unknown path reference detected:" + destFileName);
            }
        }


        
        /// <summary>
        /// Moves an existing blob to the specified destination.
        /// </summary>
        /// <param name="sourceFileName">Source filename</param>
        /// <param name="destFileName">Destination path and full filename</param>
        public static void Move(String sourceFileName, String destFileName)
        {
            if (S3Helper.TryConvertS3Path(destFileName, out destFileName))
            {
                S3Helper.TryConvertS3Path(sourceFileName, out sourceFileName);
                var request = new global::Amazon.S3.Model.CopyObjectRequest();
                request.SourceBucket = S3Helper.BucketName;
                request.DestinationBucket = S3Helper.BucketName;
                request.SourceKey = sourceFileName;
                request.DestinationKey = destFileName;
                if (S3Helper.CanMakePublic(destFileName))
                {
                    request.CannedACL = S3CannedACL.PublicRead;
                }
                using (var result = S3Helper.BlobClient.CopyObject(request))
                {
                }
                // The source is deleted only after the copy call returns without throwing.
                var request2 = new global::Amazon.S3.Model.DeleteObjectRequest();
                request2.BucketName = S3Helper.BucketName;
                request2.Key = sourceFileName;
                using (var result2 = S3Helper.BlobClient.DeleteObject(request2))
                {
                }
            }
            else
            {
                throw new Exception("Unknown path reference detected:" + destFileName);
            }
        }


        
        /// <summary>
        /// Deletes the blob in the specified path.
        /// </summary>
        /// <param name="path">File path</param>
        public static void Delete(String path)
        {
            if (S3Helper.TryConvertS3Path(path, out path))
            {
                var request = new global::Amazon.S3.Model.DeleteObjectRequest();
                request.BucketName = S3Helper.BucketName;
                request.Key = path;
                using (var result = S3Helper.BlobClient.DeleteObject(request))
                {
                }
            }
            else
            {
                throw new Exception("Unknown path reference detected:" + path);
            }
        }


        
        /// <summary>
        /// Returns true if a local path or cloud path exist
        /// </summary>
        /// <param name="path">Source file path</param>
        /// <returns>true if file exists</returns>
        public static Boolean Exists(String path)
        {
            Boolean result = false;
            if (S3Helper.TryConvertS3Path(path, out path))
            {
                var request = new global::Amazon.S3.Model.ListObjectsRequest();
                request.BucketName = S3Helper.BucketName;
                request.Prefix = path;
                using (var response = S3Helper.BlobClient.ListObjects(request))
                {
                    result = response.S3Objects.Exists(o => o.Key == path);
                }
            }
            else
            {
                // Non-cloud paths are checked through the local storage helper.
                result = StorageHelper.Exists(path);
            }
            return result;
        }


        
        /// <summary>
        /// Downloads the blob to a stream.
        /// </summary>
        /// <param name="path">Full path and filename</param>
        /// <returns>Returns a stream</returns>
        public static Stream DownloadStream(String path)
        {
            if (S3Helper.TryConvertS3Path(path, out path))
            {
                var request = new global::Amazon.S3.Model.GetObjectRequest();
                request.BucketName = S3Helper.BucketName;
                request.Key = path;
                using (var response = S3Helper.BlobClient.GetObject(request))
                {
                    MemoryStream memstream = new MemoryStream();
                    var buffer = new byte[4096];
                    int bytesRead;
                    while ((bytesRead = response.ResponseStream.Read(buffer, 0, buffer.Length)) > 0)
                    {
                        memstream.Write(buffer, 0, bytesRead);
                    }
                    // Rewinding lets callers read from the start without seeking themselves.
                    memstream.Position = 0;
                    return memstream;
                }
            }
            else
            {
                return StorageHelper.DownloadStream(path);
            }
        }


        
        /// <summary>
        /// Returns ObjectProperties for specified blob.
        /// </summary>
        /// <param name="path">Full path and filename</param>
        /// <returns>Returns a ObjectProperties</returns>
        public static ObjectProperties GetObjectProperties(String path)
        {
            ObjectProperties result = null;
            if (S3Helper.TryConvertS3Path(path, out path))
            {
                var request = new global::Amazon.S3.Model.GetObjectMetadataRequest();
                request.BucketName = S3Helper.BucketName;
                request.Key = path;
                var response = S3Helper.BlobClient.GetObjectMetadata(request);
                // Length and LastWriteTime come from the metadata headers without downloading the
                // body.
                if (response != null)
                {
                    result = new ObjectProperties();
                    result.Length = response.ContentLength;
                    result.LastWriteTime = response.LastModified;
                }
            }
            else
            {
                result = StorageHelper.GetObjectProperties(path);
            }
            return result;
        }


        /// <summary>
        /// Downloads the blob to a byte array.
        /// </summary>
        /// <param name="path">Full path and filename</param>
        /// <returns>Returns a byte array</returns>
        public static byte[] DownloadByteArray(String path)
        {
            if (S3Helper.TryConvertS3Path(path, out path))
            {
                var request = new global::Amazon.S3.Model.GetObjectRequest();
                request.BucketName = S3Helper.BucketName;
                request.Key = path;
                // The byte array is built before the response is disposed.
                using (var result = S3Helper.BlobClient.GetObject(request))
                {
                    return StorageHelper.ConvertStreamToByteArray(result.ResponseStream);
                }
            }
            else
            {
                return StorageHelper.DownloadByteArray(path);
            }
        }



        /// <summary>
        /// Uploads a stream
        /// </summary>
        /// <param name="stream">Source stream</param>
        /// <param name="path">Source full path and filename</param>
        public static void UploadStream(Stream stream, string path)
        {
            if (S3Helper.TryConvertS3Path(path, out path))
            {                                
                S3FileTransfer.TransferFile(S3Helper.BlobClient,stream, null, S3Helper.BucketName, path);
            }
            else
            {
                StorageHelper.UploadStream(stream, path);
            }
        }


        
        /// <summary>
        /// Creates a thumbnail of an existing image to the specified destination.
        /// </summary>
        /// <param name="sourceFileName">Source filename</param>
        /// <param name="destFileName">Destination path and full filename</param>
        /// <param name="width">Image width</param>
        /// <param name="height">Image height</param>
        /// <returns> If succeeded</returns>
        public static Boolean CreateThumbnail(String sourceFileName, String destFileName, Int32 width, Int32 height)
        {
            try
            {
                S3Helper.TryConvertS3Path(sourceFileName, out sourceFileName);
                S3Helper.TryConvertS3Path(destFileName, out destFileName);
                var request = new global::Amazon.S3.Model.GetObjectRequest();
                request.BucketName = S3Helper.BucketName;
                request.Key = sourceFileName;                
                using (var result = S3Helper.BlobClient.GetObject(request))
                {
                    // The source is copied to a seekable MemoryStream before image processing.
                    using (MemoryStream sourceStream = new MemoryStream(StorageHelper.ConvertStreamToByteArray(result.ResponseStream)))
                    {
                        using (MemoryStream destStream = new MemoryStream())
                        {
                            AzureStorageHelper.ProcessImage(sourceStream, destStream);                            
                            S3FileTransfer.TransferFile(S3Helper.BlobClient, destStream, null, S3Helper.BucketName, destFileName);
                        }
                    }
                }
                return true;
            }
            catch
            {
                return false;
            }
        }


        
        /// <summary>
        /// Returns the number of bytes for the specified blob.
        /// </summary>
        /// <param name="path">Source file path</param>        
        /// <returns>File size in bytes</returns>
        public static Int64 Length(String path)
        {
            if (S3Helper.TryConvertS3Path(path, out path))
            {
                var request = new global::Amazon.S3.Model.GetObjectRequest();
                request.BucketName = S3Helper.BucketName;
                request.Key = path;
                using (var response = S3Helper.BlobClient.GetObject(request))
                {
                    return response.ContentLength;
                }

            }
            else
            {
                return StorageHelper.Length(path);
            }
        }

    }



}
