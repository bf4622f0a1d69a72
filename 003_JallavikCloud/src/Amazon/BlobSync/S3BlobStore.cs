/*
 * Maps sync-provider item operations onto one S3 bucket under a key prefix: it lists objects as
 * item field dictionaries, downloads an object into a temp file wrapped in a FileRetriever,
 * uploads new or changed files with their file details stored as object metadata, and deletes
 * keys. Uploads go through S3FileTransfer.TransferFile. The metadata names written by
 * SetupMetadata are the ones GetFileRetriever reads back, so the two must change together. The S3
 * calls share one AmazonS3Client built in the constructor from the given credentials. Keys are the
 * prefix, a slash and the lowercased relative path with backslashes turned into slashes, and
 * directory keys end with a slash.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Threading;
using Amazon;
using Amazon.S3;
using Amazon.S3.Model;
using Amazon.S3.Transfer;
using Jallavik.Cloud.Common;
using Jallavik.Cloud.Sync;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization.Files;
using Microsoft.Synchronization.SimpleProviders;

namespace Jallavik.Cloud.Amazon.BlobSync
{
    internal class S3BlobStore
    {
        private AmazonS3Client _awsClient = null;
        private String _targetContainer;
        private String _syncDir = "";
        private string _awsAccessKey = string.Empty;
        private string _awsSecretKey = string.Empty;
        /// <summary>
        /// Prefix placed before every key this store writes. ListBlobs filters on it only when it
        /// is non-empty.
        /// </summary>
        private string _prefix = string.Empty;
        private bool _scopeInializing = false;

        #region constructors

        internal S3BlobStore(String rootFolderName, String prefix, String syncDir, String awsAccessKeyId, String awsSecretAccessKey, bool scopeInitializing = false)
        {
            _awsAccessKey = awsAccessKeyId;
            _awsSecretKey = awsSecretAccessKey;
            _prefix = prefix;

            _awsClient = new AmazonS3Client(awsAccessKeyId, awsSecretAccessKey);

            _targetContainer = rootFolderName;
            // Normalises the sync directory to exactly one trailing backslash, so "C:\sync\\" and
            // "C:\sync" both become "C:\sync\".
            _syncDir = syncDir.TrimEnd(System.Char.Parse("\\")) + "\\";
            _scopeInializing = scopeInitializing;
        }

        #endregion constructors

        #region properties

        private bool ScopeInitializing
        {
            get { return _scopeInializing; }
        }

        #endregion properties

        /// <summary>
        /// Pages through ListObjects, copying NextMarker into the request while the response is
        /// truncated. Setting the request to null ends the loop. Zero-size objects are skipped, so
        /// the empty objects InsertFile writes for directories are never listed.
        /// </summary>
        internal List<ItemFieldDictionary> ListBlobs()
        {
            List<ItemFieldDictionary> itemFieldList = new List<ItemFieldDictionary>();

            ListObjectsRequest listObjectsRequest = new ListObjectsRequest();
            listObjectsRequest.BucketName = _targetContainer;
            if (!String.IsNullOrEmpty(_prefix))
            {
                listObjectsRequest.Prefix = _prefix;
            }

            do
            {
                ListObjectsResponse response = _awsClient.ListObjects(listObjectsRequest);

                ItemFieldDictionary itemFields;

                if (response != null)
                {
                    foreach (S3Object entry in response.S3Objects)
                    {
                        if (entry.Size != 0)
                        {
                            itemFields = new ItemFieldDictionary();
                            // Field 1 holds the full object key, including the prefix.
                            itemFields.Add(new ItemField(1u, typeof(String), entry.Key.ToString()));
                            // The last-modified value goes through its string form back to a
                            // DateTime, and its ToBinary value is stored reinterpreted as UInt64.
                            itemFields.Add(new ItemField(2u, typeof(UInt64), (UInt64)Convert.ToDateTime(entry.LastModified.ToString()).ToBinary()));
                            itemFieldList.Add(itemFields);
                        }
                    }
                }

                //next listing
                if (response.IsTruncated)
                {
                    listObjectsRequest.Marker = response.NextMarker;
                }
                else
                {
                    listObjectsRequest = null;
                }
            } while (listObjectsRequest != null);

            return itemFieldList;
        }

        /// <summary>
        /// Downloads the object into a fresh temp file and describes it with a FileData. When the
        /// object carries a FileName metadata entry, the details come from the entries
        /// SetupMetadata wrote. Otherwise they are derived from the key and the Last-Modified
        /// header.
        /// </summary>
        internal FileRetriever GetFileRetriever(String name, DateTime expectedLastUpdate)
        {
            DateTime creationTime;
            DateTime lastAccessTime;
            DateTime lastWriteTime;
            FileStream fileStream = null;
            long fileSize = 0;
            String relativePath = "";
            FileAttributes attributes = 0;
            String fileNameToUse = System.IO.Path.GetTempFileName();

            GetObjectRequest request = new GetObjectRequest();
            request.BucketName = _targetContainer;
            request.Key = name;
            // UnmodifiedSinceDate makes S3 return the object only if it has not changed after the
            // expected update, so a changed object makes the call fail instead of returning data.
            request.UnmodifiedSinceDate = expectedLastUpdate;
            // GetObject runs outside the try, so its AmazonS3Exception reaches the caller
            // unchanged. Only errors from writing the stream to the file pass through
            // S3Exception.Throw.
            GetObjectResponse response = _awsClient.GetObject(request);

            try
            {
                response.WriteResponseStreamToFile(fileNameToUse);
            }
            catch (AmazonS3Exception s3Exception)
            {
                S3Exception.Throw(s3Exception);
            }

            String filename;
            String pathWithFile;

            if (response.Metadata.Count > 0 && response.Metadata["FileName"] != null)
            {
                filename = response.Metadata["FileName"];
                creationTime = DateTime.Parse(response.Metadata["CreationTime"]);
                lastAccessTime = DateTime.Parse(response.Metadata["LastAccessTime"]);
                lastWriteTime = DateTime.Parse(response.Metadata["LastWriteTime"]);
                relativePath = response.Metadata["RelativePath"];
                // Attributes are stored as an Int64 string, parsed as long and narrowed to int
                // before the enum cast.
                attributes = (FileAttributes)(int)long.Parse(response.Metadata["Attributes"]);

                // Directories get no stream and keep size 0.
                if (!bool.Parse(response.Metadata["IsDirectory"]))
                {
                    fileStream = File.OpenRead(fileNameToUse);
                    fileSize = long.Parse(response.Metadata["Size"]);
                }

                pathWithFile = response.Metadata["PathWithName"];
            }
            else
            {
                // Token 0 is skipped as the prefix. For "pre/a/b/c.txt" this gives filename
                // "c.txt", relativePath "a/b/" and pathWithFile "a/b/c.txt". A directory key
                // "pre/a/" gives filename "" and relativePath "a/".
                string[] arrTokens = response.Key.Split('/');
                filename = arrTokens[arrTokens.Length - 1];
                for (int i = 1; i < arrTokens.Length - 1; i++)
                {
                    relativePath += arrTokens[i] + "/";
                }

                DateTime dtLastModifiedFound = Convert.ToDateTime(response.Headers["Last-Modified"]);
                creationTime = dtLastModifiedFound;
                lastWriteTime = dtLastModifiedFound;
                lastAccessTime = dtLastModifiedFound;
                pathWithFile = relativePath + filename;

                // An object with no content is treated as a directory, matching the empty uploads
                // InsertFile makes for directories.
                if (response.ContentLength > 0)
                {
                    attributes = 0;
                    fileStream = File.OpenRead(fileNameToUse);
                    fileSize = response.ContentLength;
                }
                else
                {
                    attributes = FileAttributes.Directory;
                }
            }

            FileData fileData = new FileData(
                pathWithFile,
                attributes,
                creationTime,
                lastAccessTime,
                lastWriteTime,
                fileSize
            );

            // Only the S3 response is disposed here. The FileStream on the temp file stays open
            // and passes to the FileRetriever.
            DisposeResponse(response);
            return new FileRetriever(fileData, relativePath, fileStream);
        }

        /// <summary>
        /// Uploads a new object, then polls its metadata until S3 returns it, and returns the key
        /// with the server's Last-Modified time. Names longer than 255 characters are rejected
        /// before any S3 call.
        /// </summary>
        internal SyncedBlobAttributes InsertFile(FileData fileData, String relativePath, Stream dataStream)
        {
            if (fileData.Name.Length > 255)
            {
                throw new ApplicationException("Name Too Long");
            }

            // This value is used only for the RelativePath metadata entry. With prefix "p" and
            // relativePath "docs" it becomes "p\docs", an empty relativePath gives "p", and a
            // directory then gets "p\docs/".
            relativePath = (_prefix + "\\" + relativePath).TrimEnd('\\');
            if (fileData.IsDirectory)
            {
                relativePath += "/";
                // A directory is uploaded as an empty object, whatever stream was passed.
                dataStream = new MemoryStream();
            }

            // With prefix "p" and RelativePath "Docs\A.txt", the key is "p/docs/a.txt". A
            // directory "Docs" gives "p/docs/".
            String utf8Key = _prefix + "/" + fileData.RelativePath.ToLower().Replace("\\", "/") + (fileData.IsDirectory ? "/" : "");
            SyncedBlobAttributes result = default(SyncedBlobAttributes);

            try
            {
                NameValueCollection metadata = new NameValueCollection();

                S3FileTransfer.TransferFile(_awsClient, dataStream, SetupMetadata(metadata, fileData, relativePath), _targetContainer, utf8Key);

                //let's make sure we're getting correct modified date
                GetObjectMetadataRequest getObjectMetadataRequest = new GetObjectMetadataRequest();
                getObjectMetadataRequest.BucketName = _targetContainer;
                getObjectMetadataRequest.Key = utf8Key;
                // The metadata call succeeds only once S3 reports the object modified after the
                // file's last-access time. Until then it throws and the loop retries.
                getObjectMetadataRequest.ModifiedSinceDate = fileData.LastAccessTime;

                bool created = false;
                int retry = 0;
                // Up to 60 attempts 500 ms apart, about 30 seconds. Any exception counts as the
                // object not being visible yet.
                while (!created && retry < 60)
                {
                    try
                    {
                        using (GetObjectMetadataResponse metaResponse = _awsClient.GetObjectMetadata(getObjectMetadataRequest))
                        {
                            result = new SyncedBlobAttributes(utf8Key, Convert.ToDateTime(metaResponse.Headers["Last-Modified"]));
                            created = true;
                        }
                    }
                    catch (Exception e)
                    {
                        ConsoleWriter.WriteLine(String.Format("Problem reading metadata from recently created file, {0}, on S3. Waiting for S3 consistency. Retry count: {1}", fileData.RelativePath, retry), e);
                        retry++;
                        Thread.Sleep(500);
                    }
                }

                // Running out of attempts is only logged, and the method then returns the default
                // SyncedBlobAttributes.
                if (!created)
                {
                    ConsoleWriter.WriteLine(String.Format("File, {0}, could not be located on S3, even after successful upload. Please check file existance on S3.", fileData.RelativePath), Jallavik.Cloud.Common.ConsoleMessageType.Error);
                }
            }
            catch (AmazonS3Exception s3Exception)
            {
                // If S3Exception.Throw returns, the error is rethrown as an ApplicationException
                // carrying only its message.
                S3Exception.Throw(s3Exception);
                throw new ApplicationException(s3Exception.Message);
            }
            catch (Exception e)
            {
                // Other failures, including wrapped upload errors from TransferFile, become an
                // ApplicationException keeping only the message.
                throw new ApplicationException(e.Message);
            }

            return result;
        }

        /// <summary>
        /// Re-uploads the object with its existing metadata overwritten by fresh file details. The
        /// metadata fetch fails if the object has changed since expectedLastModified.
        /// </summary>
        internal SyncedBlobAttributes UpdateFile(String oldName, FileData fileData, String relativePath, Stream dataStream, DateTime expectedLastModified)
        {
            // Built the same way as in InsertFile, so the update targets the object InsertFile
            // created for the same FileData.
            String utf8Key = _prefix + "/" + fileData.RelativePath.ToLower().Replace("\\", "/") + (fileData.IsDirectory ? "/" : "");

            GetObjectMetadataRequest getObjectMetadataRequest = new GetObjectMetadataRequest();
            getObjectMetadataRequest.BucketName = _targetContainer;
            getObjectMetadataRequest.Key = utf8Key;
            getObjectMetadataRequest.UnmodifiedSinceDate = expectedLastModified;

            GetObjectMetadataResponse getObjectMetadataResponse = null;

            // A directory, or a call without data, uploads an empty object.
            if (dataStream == null || fileData.IsDirectory)
            {
                dataStream = new MemoryStream();
            }

            try
            {
                getObjectMetadataResponse = _awsClient.GetObjectMetadata(getObjectMetadataRequest);
                getObjectMetadataResponse.ContentType = MimeType.LookupMimeType(Path.GetExtension(fileData.Name));

                // The existing metadata collection is the base. SetupMetadata overwrites its own
                // entries, and any other entries already on the object are sent again.
                S3FileTransfer.TransferFile(_awsClient, dataStream, SetupMetadata(getObjectMetadataResponse.Metadata, fileData, relativePath), _targetContainer, utf8Key);

                DisposeResponse(getObjectMetadataResponse);
                GetObjectMetadataRequest updatedMetadataRequest = new GetObjectMetadataRequest();
                updatedMetadataRequest.BucketName = _targetContainer;
                updatedMetadataRequest.Key = utf8Key;
                // The read-back request carries no date condition, so it succeeds against the
                // object just uploaded.
                getObjectMetadataResponse = _awsClient.GetObjectMetadata(updatedMetadataRequest);
            }
            catch (AmazonS3Exception s3Exception)
            {
                S3Exception.Throw(s3Exception);
                throw new ApplicationException(s3Exception.Message);
            }
            // The LastModified returned is read back after the upload, so it is the time of the new
            // write.
            SyncedBlobAttributes result = new SyncedBlobAttributes(utf8Key, getObjectMetadataResponse.LastModified);
            DisposeResponse(getObjectMetadataResponse);
            return result;
        }

        internal void DeleteFile(String name, DateTime expectedLastModified)
        {
            // The name is used as given apart from lowercasing and slash conversion, with no
            // prefix added, so it must already hold the full key as ListBlobs reports it.
            String utf8Key = name.ToLower().Replace("\\", "/");

            DeleteObjectRequest deleteObjectRequest = new DeleteObjectRequest();
            deleteObjectRequest.BucketName = _targetContainer;
            deleteObjectRequest.Key = utf8Key;

            try
            {
                _awsClient.DeleteObject(deleteObjectRequest);
            }
            catch (AmazonS3Exception s3Exception)
            {
                S3Exception.Throw(s3Exception);
                throw new ApplicationException(s3Exception.Message);
            }
        }

        /// <summary>
        /// Matches the start of every key InsertFile and UpdateFile build.
        /// </summary>
        internal String GetRootPath()
        {
            return _prefix + "/";
        }

        /// <summary>
        /// Writes the file details as string entries into the given collection, creating one when
        /// null, and returns it. Times are written with DateTime.ToString and read by
        /// GetFileRetriever with DateTime.Parse, so both sides depend on the current culture's
        /// format.
        /// </summary>
        private NameValueCollection SetupMetadata(NameValueCollection metadata, FileData fileData, String relativePath)
        {
            if (metadata == null)
            {
                metadata = new NameValueCollection();
            }

            metadata["FileName"] = fileData.Name;
            metadata["Attributes"] = ((Int64)fileData.Attributes).ToString();
            metadata["CreationTime"] = fileData.CreationTime.ToString();
            metadata["LastAccessTime"] = fileData.LastAccessTime.ToString();
            metadata["LastWriteTime"] = fileData.LastWriteTime.ToString();

            // An empty relativePath writes nothing, so a collection reused by UpdateFile keeps its
            // earlier RelativePath entry.
            if (relativePath != "")
            {
                metadata["RelativePath"] = relativePath;
            }

            metadata["PathWithName"] = fileData.RelativePath;
            metadata["Size"] = fileData.Size.ToString();
            metadata["IsDirectory"] = fileData.IsDirectory.ToString();

            return metadata;
        }

        /// <summary>
        /// Null-tolerant disposal, so callers need no null check before releasing a response.
        /// </summary>
        private void DisposeResponse(GetObjectResponse response)
        {
            if (response != null)
            {
                response.Dispose();
            }
        }

        private void DisposeResponse(GetObjectMetadataResponse response)
        {
            if (response != null)
            {
                response.Dispose();
            }
        }
    }
}
