/*
 * Groups a list of file paths by the directory that contains them, mapping each folder to its
 * paths in input order.
 */
using System.Collections.Generic;
using System.IO;

namespace Jallavik.Sync.Communication
{
    internal static class SynchronizeFileHelper
    {
        /// <summary>
        /// Build a lookup of items that exist in the same folder.
        /// </summary>
        /// <param name="localFilePaths">List of all local files</param>
        /// <returns></returns>
        internal static Dictionary<string, List<string>> GetUniqueFolderLookUpForFileList(List<string> localFilePaths)
        {
            var result = new Dictionary<string, List<string>>();

            // Null or empty input yields an empty dictionary rather than null.
            if (localFilePaths == null || localFilePaths.Count == 0)
            {
                return result;
            }

            foreach (var localFilePath in localFilePaths)
            {
                // For example, C:\site\a\x.txt groups under C:\site\a; the default comparer is
                // case-sensitive, so C:\Site and C:\site form separate groups.
                string folder = Path.GetDirectoryName(localFilePath);
                if (!result.ContainsKey(folder))
                {
                    // The first path seen in a folder creates that folder's list.
                    result.Add(folder, new List<string>() {localFilePath});
                    continue;
                }

                result[folder].Add(localFilePath);
            }

            return result;
        }
    }
}
