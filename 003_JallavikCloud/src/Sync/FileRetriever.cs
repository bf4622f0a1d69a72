using System.IO;
using Microsoft.Synchronization.Files;

namespace Jallavik.Cloud.Sync
{
    /// <summary>
    /// A file of a blob store handed to the file provider: its metadata, its folder relative to the
    /// sync root, and its content (null for a folder). It comes from the store, not from a local
    /// path, so it has no absolute source path.
    /// </summary>
    internal class FileRetriever : IFileDataRetriever
    {
        internal FileRetriever(FileData fileData, string relativeDirectoryPath, Stream stream)
        {
            FileData = fileData;
            RelativeDirectoryPath = relativeDirectoryPath;
            FileStream = stream;
        }

        public FileData FileData { get; private set; }

        public string RelativeDirectoryPath { get; private set; }

        public string AbsoluteSourceFilePath
        {
            get { return null; }
        }

        public Stream FileStream { get; private set; }
    }
}
