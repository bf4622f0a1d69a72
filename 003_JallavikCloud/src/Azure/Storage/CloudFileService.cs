/*
 * Implements the file service interface by forwarding each call unchanged to the static FileBlob
 * methods, so behaviour on missing paths or failures is whatever FileBlob does. Only
 * CombineMp3Files has no blob counterpart; it throws NotSupportedException.
 */
using System.IO;
using System.Text;

using FileBlob = Jallavik.Cloud.Azure.Blob.FileBlob;

using Jallavik.Storage;
using System.Collections.Generic;

namespace Jallavik.Cloud.Azure.Storage
{
    public class CloudFileService : IFileService
    {
        public void WriteAllText(string contents, string path, Encoding encoding)
        {
            FileBlob.WriteAllText(contents, path, encoding);
        }

        /// <summary>
        /// Uses FileBlob's overload without an encoding argument.
        /// </summary>
        public void WriteAllText(string contents, string path)
        {
            FileBlob.WriteAllText(contents, path);
        }

        public void UploadFile(string sourceFileName, string destFileName)
        {
            FileBlob.UploadFile(sourceFileName, destFileName);
        }

        /// <summary>
        /// Passes the overwrite flag through to FileBlob.
        /// </summary>
        public void Copy(string sourceFileName, string destFileName, bool overwrite)
        {
            FileBlob.Copy(sourceFileName, destFileName, overwrite);
        }

        public void Move(string sourceFileName, string destFileName)
        {
            FileBlob.Move(sourceFileName, destFileName);
        }

        public void Delete(string path)
        {
            FileBlob.Delete(path);
        }

        public bool Exists(string path)
        {
            return FileBlob.Exists(path);
        }

        public Stream DownloadStream(string path)
        {
            return FileBlob.DownloadStream(path);
        }

        public ObjectProperties GetObjectProperties(string path)
        {
            return FileBlob.GetObjectProperties(path);
        }

        public void UploadStream(Stream stream, string path)
        {
            FileBlob.UploadStream(stream, path);
        }

        /// <summary>
        /// Returns FileBlob's result as is.
        /// </summary>
        public bool CreateThumbnail(string sourceFileName, string destFileName, int width, int height)
        {
            return FileBlob.CreateThumbnail(sourceFileName, destFileName, width, height);
        }

        public byte[] DownloadByteArray(string path)
        {
            return FileBlob.DownloadByteArray(path);
        }

        public long Length(string path)
        {
            return FileBlob.Length(path);
        }

        /// <summary>
        /// Always throws NotSupportedException, so callers must not use this method with cloud
        /// storage.
        /// </summary>
        public void CombineMp3Files(IEnumerable<string> inputFiles, Stream output)
        {
            throw new System.NotSupportedException();
        }
    }
}
