/*
 * Maps file paths between a sync profile's local and remote site and asset library roots, and
 * collapses doubled backslashes.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.FileSync.Common
{
    public static class FilePathAdjuster
    {
        /// <summary>
        /// With a profile, both Replace calls run on a lowercased copy, so the result is all
        /// lowercase even where no root matched; e.g. remote site root \\Srv\Site and local root
        /// c:\site turn \\SRV\Site\A.txt into c:\site\a.txt.
        /// </summary>
        public static string ToLocalFilePath(string original, ISyncProfileActions profile)
        {
            string returnString = profile != null ? original.ToLower().Replace(profile.RemoteSitePath.ToLower(), profile.SitePath.ToLower()) : original;
            returnString = profile != null ? returnString.ToLower().Replace(profile.RemoteAssetLibraryPath.ToLower(), profile.AssetLibraryPath.ToLower()) : returnString;
            return returnString;
        }

        public static string ToRemoteFilePath(string original, ISyncProfileActions profile)
        {
            string returnString = profile != null ? original.ToLower().Replace(profile.SitePath.ToLower(), profile.RemoteSitePath.ToLower()) : original; 
            returnString = profile != null ? returnString.ToLower().Replace(profile.AssetLibraryPath.ToLower(), profile.RemoteAssetLibraryPath.ToLower()) : returnString;
            return returnString;
        }

        /// <summary>
        /// Collapses doubled backslashes into one, keeping the two that open a network share path.
        /// </summary>
        public static string CollapseSeparators(string path)
        {
            // A network share keeps its two leading backslashes, so \\srv\\share\\a becomes
            // \\srv\share\a.
            if (path.StartsWith(@"\\"))
            {
                return @"\\" + path.Substring(2).Replace(@"\\", @"\");
            }
            return path.Replace(@"\\", @"\");
        }
    }
}
