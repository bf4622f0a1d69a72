/*
 * File operations exposed through StorageContext.File, covering text writes, copies and moves,
 * stream and byte transfers, size and metadata queries, thumbnails and joining MP3 files.
 */
namespace Jallavik.Storage
{
    using System.Collections.Generic;
    using System.IO;
    using System.Text;

    public interface IFileService
    {
        /// <summary>
        /// In both overloads contents comes before path.
        /// </summary>
        void WriteAllText(string contents, string path);
        void WriteAllText(string contents, string path, Encoding encoding);
        void UploadFile(string sourceFileName, string destFileName);
        void Copy(string sourceFileName, string destFileName, bool overwrite);
        void Move(string sourceFileName, string destFileName);
        void Delete(string path);
        bool Exists(string path);
        void UploadStream(Stream stream, string path);
        Stream DownloadStream(string path);
        ObjectProperties GetObjectProperties(string path);
        /// <summary>
        /// The result reports whether the thumbnail was made.
        /// </summary>
        bool CreateThumbnail(string sourceFileName, string destFileName, int width, int height);
        byte[] DownloadByteArray(string path);
        long Length(string path);
        void CombineMp3Files(IEnumerable<string> inputFiles, Stream output);
    }
}
