/*
 * Implements IFileService on the local disk by forwarding every call to the matching static
 * StorageHelper method. It keeps no state of its own, so behaviour such as which streams get
 * closed and how missing files are reported comes entirely from StorageHelper.
 */
namespace Jallavik.Storage
{
    using System.Collections.Generic;
    using System.IO;
    using System.Text;

    public class FileService : IFileService
    {
        /// <summary>
        /// Writes all text.
        /// </summary>
        /// <param name="contents">The contents.</param>
        /// <param name="path">The path.</param>
        public void WriteAllText(string contents, string path)
        {
            // Arguments arrive as contents then path, the reverse of File.WriteAllText; the helper
            // puts them back in that order.
            StorageHelper.WriteAllText(contents, path);
        }

        /// <summary>
        /// Writes all text.
        /// </summary>
        /// <param name="contents">The contents.</param>
        /// <param name="path">The path.</param>
        /// <param name="encoding">The encoding.</param>
        public void WriteAllText(string contents, string path, Encoding encoding)
        {
            StorageHelper.WriteAllText(contents, path, encoding);
        }

        public void UploadFile(string sourceFileName, string destFileName)
        {
            StorageHelper.UploadFile(sourceFileName, destFileName);
        }

        public void Copy(string sourceFileName, string destFileName, bool overwrite)
        {
            StorageHelper.Copy(sourceFileName, destFileName, overwrite);
        }

        public void Move(string sourceFileName, string destFileName)
        {
            StorageHelper.Move(sourceFileName, destFileName);
        }

        public void Delete(string path)
        {
            StorageHelper.Delete(path);
        }

        public bool Exists(string path)
        {
            return StorageHelper.Exists(path);
        }

        public Stream DownloadStream(string path)
        {
            // The caller owns the returned file stream and must dispose it.
            return StorageHelper.DownloadStream(path);
        }

        public ObjectProperties GetObjectProperties(string path)
        {
            // Returns null rather than throwing when no file exists at path.
            return StorageHelper.GetObjectProperties(path);
        }

        /// <summary>
        /// Uploads the stream.
        /// </summary>
        /// <param name="stream">The stream.</param>
        /// <param name="path">The path.</param>
        public void UploadStream(Stream stream, string path)
        {
            // The helper rewinds stream to position 0, so it must be seekable, and closes it when
            // done.
            StorageHelper.UploadStream(stream, path);
        }

        public bool CreateThumbnail(string sourceFileName, string destFileName, int width, int height)
        {
            // The helper replaces width and height so that the thumbnail's longer side is 128
            // pixels. Any failure comes back as false.
            return StorageHelper.CreateThumbnail(sourceFileName, destFileName, width, height);
        }

        public byte[] DownloadByteArray(string path)
        {
            // The file is read whole into memory, so memory use grows with file size.
            return StorageHelper.DownloadByteArray(path);
        }

        public long Length(string path)
        {
            return StorageHelper.Length(path);
        }

        public void CombineMp3Files(IEnumerable<string> inputFiles, Stream output)
        {
            // Only the first file's ID3v2 tag is written, and only if output starts at position 0.
            StorageHelper.CombineMp3Files(inputFiles, output);
        }
    }
}
