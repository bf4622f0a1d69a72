/*
 * Exposes local file-system directory operations through IDirectoryService, with each method
 * passing its arguments straight to System.IO.Directory.
 */
namespace Jallavik.Storage
{
    using System.IO;

    public class DirectoryService : IDirectoryService
    {
        public void CreateDirectory(string path)
        {
            Directory.CreateDirectory(path);
        }

        /// <summary>
        /// Deletes directory.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="recursive">if set to <c>true</c> [recursive].</param>
        public void Delete(string path, bool recursive = true)
        {
            // With recursive true, which is the default, the contents are removed too; with false,
            // Directory.Delete throws on a directory that is not empty.
            Directory.Delete(path, recursive);
        }

        public bool Exists(string path)
        {
            return Directory.Exists(path);
        }

        public string[] GetFiles(string path, string searchPattern = "", SearchOption searchOption = SearchOption.TopDirectoryOnly)
        {
            // When searchPattern is null or empty, searchOption is not used and only the top
            // directory is listed.
            if (!string.IsNullOrEmpty(searchPattern))
                return Directory.GetFiles(path, searchPattern, searchOption);
            return Directory.GetFiles(path);
        }
    }
}
