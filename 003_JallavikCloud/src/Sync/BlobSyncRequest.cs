/*
 * Derives, from a local path, matching metadata, temp and conflict paths for syncing it with one
 * storage account and knowledge identifier.
 */
using System;
using System.IO;

namespace Jallavik.Cloud.Sync
{
    class BlobSyncRequest
    {
        public BlobSyncRequest(string pathToSync, string accountName, string knowledgeIdentifier, string storageEndPoint="blob.core.windows.net")
        {
            PathToSync = pathToSync;
            var pathRoot = Path.GetPathRoot(pathToSync);
            // Inserts a per-account folder after the root, so C:\data\x with account a and
            // identifier k gives C:\sync\a.blob.core.windows.net\k\data\x; the temp and conflict
            // paths differ only in their first folder.
            MetadataPath = pathToSync.Replace(pathRoot, pathRoot + string.Format("sync\\{0}.{1}\\{2}\\", accountName, storageEndPoint, knowledgeIdentifier));
            TempDirectoryPath = pathToSync.Replace(pathRoot, pathRoot + string.Format("temp\\{0}.{1}\\{2}\\", accountName, storageEndPoint, knowledgeIdentifier));
            ConflictLosserPath = pathToSync.Replace(pathRoot, pathRoot + string.Format("conflict\\{0}.{1}\\{2}\\", accountName, storageEndPoint, knowledgeIdentifier));
        }

        public string MetadataPath { get; internal set; }
        public string TempDirectoryPath { get; internal set; }
        public string ConflictLosserPath { get; internal set; }
        public string PathToSync { get; set; }

        public Cloud.Common.StorageType StorageType { get; set; }
    }
}
