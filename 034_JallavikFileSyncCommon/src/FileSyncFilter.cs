namespace Jallavik.FileSync.Common
{
    /// <summary>The parts of a site a file sync covers, and the file-level conditions it reports.</summary>
    public enum FileSyncFilter
    {
        SyncAssetLibrary,
        SyncAssets,
        SyncPrivateAssets,
        SyncUploadedFiles,
        SyncUploadedImages,
        SyncTemplates,
        SyncWorkArea,
        ExceptTemplates,
        ExceptWorkArea,
        CustomFolder,
        File,
        FoldersWithoutFiles,
        NoFilesAvailableInFolder,
        SearchAndReplace,
        ServerDeletedFiles
    }

    /// <summary>
    /// The site folder a load balancer's file watcher saw a file in, numbered like the CMS's
    /// FileWatchedLoadBalancedFolder it is sent as.
    /// </summary>
    public enum FileWatchedLoadBalancerFolder
    {
        WatchedUploadedImagePath = 0,
        WatchedUploadedFilePath = 1,
        WatchedAssetFoldersPath = 2,
        WatchedPrivateAssetFoldersPath = 3
    }
}
