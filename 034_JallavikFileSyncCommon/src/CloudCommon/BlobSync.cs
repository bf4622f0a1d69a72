using System;
using Jallavik.FileSync.Common;

namespace Jallavik.Cloud.Common
{
    /// <summary>Direction of a sync between a site folder and its blob container.</summary>
    public enum BlobSyncDirection
    {
        Up = 0,
        Down,
        Sync,
        TwoWays = Sync,
        UploadAndDownload = Sync,
    }

    /// <summary>The kind of blob storage a sync request works on.</summary>
    public enum StorageType
    {
    }

    /// <summary>Syncs a site folder with a container of a cloud's blob storage.</summary>
    public interface IBlobSyncService
    {
        void Synchronize(BasicSyncProfile profileActions, string pathToSync, string containerName, string resourceFolderType, BlobSyncDirection direction);
    }

    /// <summary>Progress of a blob sync.</summary>
    public class BlobProgressEventArgs : EventArgs
    {
    }

    /// <summary>
    /// The blob sync service of the cloud a container configuration names: "amazon" gives the S3
    /// sync manager, any other name the Azure one. Both are in the cloud assembly (Jallavik.Cloud.Azure),
    /// which sits above this one, so they are created by their type names.
    /// </summary>
    public class BlobSyncClient : IDisposable
    {
        internal const string CloudAssembly = "Jallavik.Cloud.Azure";
        private const string AmazonSyncManager = "Jallavik.Cloud.Amazon.BlobSync.S3SyncManager";
        private const string AzureSyncManager = "Jallavik.Cloud.Azure.Sync.AzureBlobSyncManager";

        public BlobSyncClient(string containerConfigName, string accountName, string accountKey)
        {
            string typeName = string.Equals(containerConfigName, "amazon", StringComparison.OrdinalIgnoreCase) ? AmazonSyncManager : AzureSyncManager;
            BlobSyncService = (IBlobSyncService)Activator.CreateInstance(CloudType(typeName), accountName, accountKey, false);
        }

        public IBlobSyncService BlobSyncService { get; private set; }

        internal static Type CloudType(string typeName)
        {
            return Type.GetType(typeName + ", " + CloudAssembly, true);
        }

        public void Dispose()
        {
            IDisposable disposable = BlobSyncService as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
        }
    }
}
