/*
 * Directory operations that StorageContext exposes through its Directory property.
 */
namespace Jallavik.Storage
{
    using System.IO;

    public interface IDirectoryService
    {
        void CreateDirectory(string path);

        void Delete(string path, bool recursive = true);

        bool Exists(string path);

        /// <summary>
        /// Through this interface searchOption defaults to AllDirectories, though it only applies
        /// when a pattern is given.
        /// </summary>
        string[] GetFiles(string path, string searchPattern = "", SearchOption searchOption = SearchOption.AllDirectories);
    }
}
