/*
 * Wraps TransferUtility uploads to S3 with a fixed part size, no timeout and optional user
 * metadata. The stream overload rewinds the stream, lets the upload close it, and asks for a
 * public-read ACL when S3Helper.CanMakePublic allows the key. PutObject picks the ACL from a flag
 * and sends no metadata. TransferFileWithRetry reruns the whole upload through RetryAction and
 * closes the stream itself only after an upload returns. SetupMetadata builds the same metadata
 * names that S3BlobStore writes from a FileData.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using Amazon;
using Amazon.S3;
using Amazon.S3.Model;
using Amazon.S3.Transfer;

namespace Jallavik.Cloud.Amazon
{
    /// <summary>
    /// A class for uploading assets to S3.
    /// </summary>
    internal class S3FileTransfer
    {
        /// <summary>
        /// Builds the metadata from loose values rather than a FileData. An empty relativePath
        /// leaves out the RelativePath entry.
        /// </summary>
        internal static NameValueCollection SetupMetadata(string fileNameKey, long attribute, DateTime creationTime,
            DateTime lastAccessTime, DateTime lastWriteTime, string relativePath, string pathWithNameKey, long size,
            bool isDirectory)
        {
            NameValueCollection metadata = new NameValueCollection();
            metadata["FileName"] = fileNameKey;
            metadata["Attributes"] = attribute.ToString();
            metadata["CreationTime"] = creationTime.ToString();
            metadata["LastAccessTime"] = lastAccessTime.ToString();
            metadata["LastWriteTime"] = lastWriteTime.ToString();

            if (relativePath != "")
            {
                metadata["RelativePath"] = relativePath;
            }

            metadata["PathWithName"] = pathWithNameKey;
            metadata["Size"] = size.ToString();
            metadata["IsDirectory"] = isDirectory.ToString();

            return metadata;
        }

        /// <summary>
        /// Uploads from a local path and sets no canned ACL, so the public/private check of the
        /// stream overload does not apply here.
        /// </summary>
        internal static void TransferFile(AmazonS3Client client, string filePath, NameValueCollection metadata,
            string bucketName, string key)
        {
            try
            {
                using (TransferUtility fileTransferUtility = new TransferUtility(client))
                {
                    TransferUtilityUploadRequest fileTransferUtilityRequest = new TransferUtilityUploadRequest();

                    if (metadata != null)
                    {
                        fileTransferUtilityRequest.WithMetadata(metadata);
                    }

                    fileTransferUtilityRequest.BucketName = bucketName;
                    fileTransferUtilityRequest.Key = key;
                    fileTransferUtilityRequest.FilePath = filePath;
                    // The part size is in bytes: 5242880 is 5 × 1024 × 1024.
                    fileTransferUtilityRequest.PartSize = 5242880;
                    fileTransferUtilityRequest.AutoCloseStream = true;
                    fileTransferUtilityRequest.Timeout = -1; //no time out
                    fileTransferUtility.Upload(fileTransferUtilityRequest);
                }
            }
            catch (Exception e)
            {
                // Every failure, including AmazonS3Exception, becomes an ApplicationException with
                // only the message, so callers cannot catch the S3 type from this method.
                throw new ApplicationException(e.Message);
            }
        }

        internal static void TransferFile(AmazonS3Client client, Stream stream, NameValueCollection metadata,
            string bucketName, string key)
        {
            try
            {
                using (TransferUtility fileTransferUtility = new TransferUtility(client))
                {
                    // Rewinding lets a stream that was already written or read upload from its
                    // start.
                    stream.Position = 0;
                    TransferUtilityUploadRequest fileTransferUtilityRequest = new TransferUtilityUploadRequest();

                    if (metadata != null)
                    {
                        fileTransferUtilityRequest.WithMetadata(metadata);
                    }

                    fileTransferUtilityRequest.BucketName = bucketName;
                    fileTransferUtilityRequest.Key = key;
                    fileTransferUtilityRequest.InputStream = stream;
                    fileTransferUtilityRequest.PartSize = 5242880;
                    // The upload closes the stream when it finishes, so the caller cannot reuse it
                    // afterwards.
                    fileTransferUtilityRequest.AutoCloseStream = true;
                    fileTransferUtilityRequest.Timeout = -1; //no time out
                    // Keys under any private folder prefix keep the default ACL, and all other
                    // keys become publicly readable.
                    if (S3Helper.CanMakePublic(key))
                    {
                        fileTransferUtilityRequest.CannedACL = S3CannedACL.PublicRead;
                    }
                    fileTransferUtility.Upload(fileTransferUtilityRequest);
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(e.Message);
            }
        }

        /// <summary>
        /// Unlike the TransferFile overloads, exceptions propagate with their original type rather
        /// than being wrapped.
        /// </summary>
        internal static void PutObject(AmazonS3Client client, string BucketName, string FileName, Stream InputStream, Boolean PublicRead)
        {
            try
            {
                using(TransferUtility fileTransferUtility = new TransferUtility(client))
                {
                    InputStream.Position = 0;
                    TransferUtilityUploadRequest fileTransferUtilityRequest = new TransferUtilityUploadRequest();
                    fileTransferUtilityRequest.BucketName = BucketName;
                    fileTransferUtilityRequest.Key = FileName;
                    fileTransferUtilityRequest.InputStream = InputStream;
                    fileTransferUtilityRequest.PartSize = 5242880;
                    fileTransferUtilityRequest.AutoCloseStream = true;
                    fileTransferUtilityRequest.Timeout = -1; //no time out
                    fileTransferUtilityRequest.CannedACL = (PublicRead) ? S3CannedACL.PublicRead : S3CannedACL.Private;
                    fileTransferUtility.Upload(fileTransferUtilityRequest);
                }
            }
            catch (AmazonS3Exception)
            {
                throw;
            }
        }
        internal static void TransferFileWithRetry(AmazonS3Client client, Stream stream, NameValueCollection metadata,
            string bucketName, string key)
        {
            try
            {
                // Each attempt rewinds the stream and builds a fresh request, so a retry resends
                // the whole object from the beginning.
                Action operation = () =>
                {
                    stream.Position = 0;
                    TransferUtilityUploadRequest fileTransferUtilityRequest = new TransferUtilityUploadRequest();

                    if (metadata != null)
                    {
                        fileTransferUtilityRequest.WithMetadata(metadata);
                    }

                    // AutoCloseStream is false so a failed attempt does not close the stream
                    // before the next attempt rewinds it.
                    fileTransferUtilityRequest.AutoCloseStream = false;
                    fileTransferUtilityRequest.BucketName = bucketName;
                    fileTransferUtilityRequest.Key = key;
                    fileTransferUtilityRequest.InputStream = stream;
                    fileTransferUtilityRequest.PartSize = 5242880;
                    fileTransferUtilityRequest.AutoCloseStream = false;
                    fileTransferUtilityRequest.Timeout = -1; //no time out
                    using (TransferUtility fileTransferUtility = new TransferUtility(client))
                    {
                        fileTransferUtility.Upload(fileTransferUtilityRequest);
                    }

                    // Reached only when the upload returns. If it throws, this method does not
                    // close the stream.
                    stream.Close();
                    stream.Dispose();
                };
                RetryAction.Execute(operation, 5, 1000);
            }
            catch (Exception e)
            {
                throw new ApplicationException(e.Message);
            }
        }
    }
}
