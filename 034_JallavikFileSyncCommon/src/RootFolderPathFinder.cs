namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Represents a static class that finds root folder path.
    /// </summary>
    public static class RootFolderPathFinder
    {
        /// <summary>
        /// Determines whether [is local folder path matches] [the specified sub folder path].
        /// </summary>
        /// <param name="subFolderPath">The sub folder path.</param>
        /// <param name="rootFolderPath">The root folder path.</param>
        /// <returns> True if path matches. </returns>
        private static bool Matches(string subFolderPath, string rootFolderPath)
        {
            // An empty root is not configured and matches nothing.
            if (rootFolderPath.Length == 0)
            {
                return false;
            }

            // An equal path matches regardless of case.
            if (string.Compare(subFolderPath, rootFolderPath, true) == 0)
            {
                return true;
            }

            // This is a prefix test on whole folder names, so a root only matches paths beneath it;
            // a null path or root throws here.
            string root = rootFolderPath.TrimEnd('\\', '/');
            return subFolderPath.StartsWith(root + "\\", System.StringComparison.OrdinalIgnoreCase)
                || subFolderPath.StartsWith(root + "/", System.StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Gets the local root folder path.
        /// </summary>
        /// <param name="folderPath">The folder path.</param>
        /// <param name="profile">The profile.</param>
        /// <returns> Folder path. </returns>
        public static string GetLocalRootFolderPath(string folderPath, ISyncProfile profile)
        {
            // Order matters: the first root that matches wins, so more specific roots have to be
            // checked before the site root that may contain them.
            if (Matches(folderPath, profile.AssetLibraryPath))
            {
                return profile.AssetLibraryPath;
            }
            else if (Matches(folderPath, profile.AssetsPath))
            {
                return profile.AssetsPath;
            }
            else if (Matches(folderPath, profile.PrivateAssetsPath))
            {
                return profile.PrivateAssetsPath;
            }
            else if (Matches(folderPath, profile.UploadedFilesPath))
            {
                return profile.UploadedFilesPath;
            }
            else if (Matches(folderPath, profile.UploadedImagesPath))
            {
                return profile.UploadedImagesPath;
            }
            else if (Matches(folderPath, profile.WorkareaPath))
            {
                return profile.WorkareaPath;
            }
            else if (Matches(folderPath, profile.SitePath))
            {
                return profile.SitePath;
            }
            else
            {
                // When no root matches, the input path itself is returned as its own root.
                return folderPath;
            }
        }

        /// <summary>
        /// Gets the remote root folder path.
        /// </summary>
        /// <param name="folderPath">The folder path.</param>
        /// <param name="profile">The profile.</param>
        /// <returns> Folder path. </returns>
        public static string GetRemoteRootFolderPath(string folderPath, ISyncProfile profile)
        {
            // Uses the same first-match order as the local lookup, here over the remote roots.
            if (Matches(folderPath, profile.RemoteAssetLibraryPath))
            {
                return profile.RemoteAssetLibraryPath;
            }
            else if (Matches(folderPath, profile.RemoteAssetsPath))
            {
                return profile.RemoteAssetsPath;
            }
            else if (Matches(folderPath, profile.RemotePrivateAssetsPath))
            {
                return profile.RemotePrivateAssetsPath;
            }
            else if (Matches(folderPath, profile.RemoteUploadedFilesPath))
            {
                return profile.RemoteUploadedFilesPath;
            }
            else if (Matches(folderPath, profile.RemoteUploadedImagesPath))
            {
                return profile.RemoteUploadedImagesPath;
            }
            else if (Matches(folderPath, profile.RemoteWorkareaPath))
            {
                return profile.RemoteWorkareaPath;
            }
            else if (Matches(folderPath, profile.RemoteSitePath))
            {
                return profile.RemoteSitePath;
            }
            else
            {
                return folderPath;
            }
        }
    }
}
