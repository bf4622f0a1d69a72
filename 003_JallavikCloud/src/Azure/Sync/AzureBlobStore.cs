/*
 * Maps the files of a sync folder onto the blobs of one container and back. ListBlobs gives the
 * sync provider each blob's name and last-modified time, which serve as the item's key and
 * version. GetFileRetriever downloads a blob for the local side, and InsertFile, UpdateFile and
 * DeleteFile write incoming changes. Upload stores each file's name, attributes, times, size and
 * folder flag as blob metadata. GetFileRetriever parses that metadata back, or falls back to the
 * blob's own name and properties when it is absent. GetFileRetriever and UpdateFile throw
 * "Concurrency Violation" when the server's last-modified time differs from the expected one.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using Jallavik.Cloud.Sync;
using Microsoft.Synchronization.Files;
using Microsoft.Synchronization.SimpleProviders;
using Microsoft.WindowsAzure;
using Microsoft.WindowsAzure.StorageClient;

namespace Jallavik.Cloud.Azure.Sync
{
    /// <summary>
    /// Sync-side view of one blob container: every blob in it is an item, named by the file's path
    /// relative to the sync folder, lower-cased with forward slashes. A file's details travel as the
    /// blob's metadata, as in the S3 store.
    /// </summary>
    internal class AzureBlobStore
    {
        private readonly CloudBlobContainer _container;

        internal AzureBlobStore(string containerName, string syncDir, CloudStorageAccount storageAccount, bool scopeInitializing = false)
        {
            _container = storageAccount.CreateCloudBlobClient().GetContainerReference(containerName);
        }

        /// <summary>Field 1 holds the blob name, field 2 its last-modified time (UTC) as DateTime.ToBinary cast to UInt64.</summary>
        internal List<ItemFieldDictionary> ListBlobs()
        {
            var items = new List<ItemFieldDictionary>();
            // Flat listing returns blobs under every virtual folder directly, so "docs/a/b.txt"
            // comes back as one item rather than through a folder entry; any item that is not a
            // CloudBlob is skipped below.
            var options = new BlobRequestOptions { UseFlatBlobListing = true, BlobListingDetails = BlobListingDetails.Metadata };
            foreach (IListBlobItem item in _container.ListBlobs(options))
            {
                var blob = item as CloudBlob;
                if (blob != null)
                {
                    // The time goes through DateTime.ToBinary and a cast to ulong because the
                    // schema's version field is a ulong; AzureBlobSyncProvider.Version reverses
                    // both steps to recover the same DateTime.
                    items.Add(new ItemFieldDictionary
                    {
                        new ItemField(1u, typeof(string), blob.Name),
                        new ItemField(2u, typeof(ulong), (ulong)blob.Properties.LastModifiedUtc.ToBinary()),
                    });
                }
            }

            return items;
        }

        /// <summary>Downloads a blob to a temporary file and describes it from its metadata, or from its name when it has none.</summary>
        internal FileRetriever GetFileRetriever(string name, DateTime expectedLastUpdate)
        {
            CloudBlob blob = _container.GetBlobReference(name);
            string tempFile = Path.GetTempFileName();
            try
            {
                // Loads the blob's current properties and metadata, so the check below uses the
                // server's time and the metadata read after the download is filled in.
                blob.FetchAttributes();
                // DateTime equality compares ticks only, so this passes exactly when the blob has
                // not been rewritten since it was listed; the ApplicationException is not a
                // StorageClientException, so it passes the catch and reaches the provider.
                if (blob.Properties.LastModifiedUtc != expectedLastUpdate)
                {
                    throw new ApplicationException("Concurrency Violation");
                }

                using (var file = File.Create(tempFile))
                {
                    blob.DownloadToStream(file);
                }
            }
            catch (StorageClientException e)
            {
                // When AzureStorageException.Throw returns, the failure is rethrown as
                // ApplicationException, the type the sync provider records as a recoverable error.
                AzureStorageException.Throw(e);
                throw new ApplicationException(e.Message, e);
            }

            NameValueCollection metadata = blob.Metadata;
            FileData fileData;
            string relativePath;
            Stream stream = null;
            // A FileName entry marks a blob written by Upload; its values are parsed with the
            // formats Upload wrote: attributes as a long, times via DateTime.ToString in the
            // current culture, the folder flag via bool.ToString, and size 0 for a folder.
            if (metadata["FileName"] != null)
            {
                relativePath = metadata["RelativePath"] ?? string.Empty;
                fileData = new FileData(metadata["PathWithName"], (FileAttributes)(int)long.Parse(metadata["Attributes"]),
                    DateTime.Parse(metadata["CreationTime"]), DateTime.Parse(metadata["LastAccessTime"]), DateTime.Parse(metadata["LastWriteTime"]),
                    bool.Parse(metadata["IsDirectory"]) ? 0 : long.Parse(metadata["Size"]));
            }
            else
            {
                // For other blobs the folder is the name up to and including the last '/':
                // "docs/a/b.txt" gives "docs/a/", "b.txt" gives an empty string; all three times
                // are the blob's last-modified time.
                int slash = name.LastIndexOf('/');
                relativePath = slash < 0 ? string.Empty : name.Substring(0, slash + 1);
                DateTime modified = blob.Properties.LastModifiedUtc;
                fileData = new FileData(name, 0, modified, modified, modified, blob.Properties.Length);
            }

            // Only a non-folder gets a stream, opened on the downloaded temporary file; a folder's
            // retriever carries null.
            if (!fileData.IsDirectory)
            {
                stream = File.OpenRead(tempFile);
            }

            return new FileRetriever(fileData, relativePath, stream);
        }

        /// <summary>Uploads a file or folder (a folder as an empty blob) and returns its name and last-modified time. Names longer than 255 characters are refused.</summary>
        internal SyncedBlobAttributes InsertFile(FileData fileData, string relativePath, Stream dataStream)
        {
            // The limit applies to FileData.Name, not to the blob name built from the relative
            // path.
            if (fileData.Name.Length > 255)
            {
                throw new ApplicationException("Name Too Long");
            }

            return Upload(BlobName(fileData), fileData, relativePath, dataStream);
        }

        /// <summary>Uploads the file over its blob, when the blob still has the last-modified time the sync knows.</summary>
        internal SyncedBlobAttributes UpdateFile(string oldName, FileData fileData, string relativePath, Stream dataStream, DateTime expectedLastModified)
        {
            // Fetching first gives the server's current time for the check below; a missing blob
            // fails here as a storage error.
            CloudBlob blob = _container.GetBlobReference(oldName);
            try
            {
                blob.FetchAttributes();
            }
            catch (StorageClientException e)
            {
                AzureStorageException.Throw(e);
                throw new ApplicationException(e.Message, e);
            }

            if (blob.Properties.LastModifiedUtc != expectedLastModified)
            {
                throw new ApplicationException("Concurrency Violation");
            }

            // The upload goes to the name built from the new file data; the sync provider calls
            // this only when SyncHelper.IsMoveOrRename reports no move or rename between oldName
            // and that name.
            return Upload(BlobName(fileData), fileData, relativePath, dataStream);
        }

        internal void DeleteFile(string name, DateTime expectedLastModified)
        {
            try
            {
                // Normalised as BlobName does, so a blob name and a Windows-style relative path
                // reach the same blob.
                _container.GetBlobReference(name.ToLower().Replace("\\", "/")).Delete();
            }
            catch (StorageClientException e)
            {
                AzureStorageException.Throw(e);
                throw new ApplicationException(e.Message, e);
            }
        }

        private static string BlobName(FileData fileData)
        {
            // "Docs\Report.TXT" becomes "docs/report.txt", so paths differing only in case or
            // separator share one blob.
            return fileData.RelativePath.ToLower().Replace("\\", "/");
        }

        private SyncedBlobAttributes Upload(string blobName, FileData fileData, string relativePath, Stream dataStream)
        {
            CloudBlob blob = _container.GetBlobReference(blobName);
            NameValueCollection metadata = blob.Metadata;
            metadata["FileName"] = fileData.Name;
            metadata["Attributes"] = ((long)fileData.Attributes).ToString();
            metadata["CreationTime"] = fileData.CreationTime.ToString();
            metadata["LastAccessTime"] = fileData.LastAccessTime.ToString();
            metadata["LastWriteTime"] = fileData.LastWriteTime.ToString();
            // Written only when non-empty; GetFileRetriever reads a missing entry as an empty
            // string.
            if (!string.IsNullOrEmpty(relativePath))
            {
                metadata["RelativePath"] = relativePath;
            }

            metadata["PathWithName"] = fileData.RelativePath;
            metadata["Size"] = fileData.Size.ToString();
            metadata["IsDirectory"] = fileData.IsDirectory.ToString();
            blob.Properties.ContentType = MimeType.GetMIMEType(blobName);
            try
            {
                // Folders, and files given no stream, are stored as empty blobs.
                blob.UploadFromStream(fileData.IsDirectory || dataStream == null ? new MemoryStream() : dataStream);
                // Re-fetching after the upload gets the server-assigned last-modified time, which
                // is returned as the item's new version so the next listing matches it.
                blob.FetchAttributes();
            }
            catch (StorageClientException e)
            {
                AzureStorageException.Throw(e);
                throw new ApplicationException(e.Message, e);
            }

            return new SyncedBlobAttributes(blobName, blob.Properties.LastModifiedUtc);
        }
    }
}
