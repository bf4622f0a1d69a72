/*
 * Implements IDirectoryService by passing every call and its arguments to the matching static
 * method of S3DirectoryBlob, keeping no state of its own. Its defaults are recursive deletes and
 * file searches across all directories.
 */
using System.IO;
using Jallavik.Cloud.Amazon;
using Jallavik.Storage;

namespace Jallavik.Cloud.Amazon.Storage
{
    public class S3DirectoryService : IDirectoryService
    {
        public void CreateDirectory(string path)
        {
            S3DirectoryBlob.CreateDirectory(path);
        }

        public bool Exists(string path)
        {
            return S3DirectoryBlob.Exists(path);
        }

        public void Delete(string path, bool recursive = true)
        {
            S3DirectoryBlob.Delete(path, recursive);
        }

        public string[] GetFiles(string path, string searchPattern = "", SearchOption searchOption = SearchOption.AllDirectories)
        {
            return S3DirectoryBlob.GetFiles(path, searchPattern, searchOption);
        }
    }
}
