/*
 * Implements IFileService with no state of its own, forwarding most calls unchanged to the
 * same-named static methods of S3FileBlob. DownloadByteArray reuses this class's DownloadStream
 * and converts the stream with StorageHelper. CombineMp3Files always throws NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Jallavik.Cloud.Amazon;
using Jallavik.Storage;

namespace Jallavik.Cloud.Amazon.Storage
{
    public class S3FileService : IFileService
    {
        public void WriteAllText(string contents, string path, System.Text.Encoding encoding)
        {
            S3FileBlob.WriteAllText(contents, path, encoding);
        }

        /// <summary>
        /// Leaves the choice of encoding to S3FileBlob's own overload.
        /// </summary>
        public void WriteAllText(string contents, string path)
        {
            S3FileBlob.WriteAllText(contents, path);
        }

        public void UploadFile(string sourceFileName, string destFileName)
        {
            S3FileBlob.UploadFile(sourceFileName, destFileName);
        }

        public void Copy(string sourceFileName, string destFileName, bool overwrite)
        {
            S3FileBlob.Copy(sourceFileName, destFileName, overwrite);
        }

        public void Move(string sourceFileName, string destFileName)
        {
            S3FileBlob.Move(sourceFileName, destFileName);
        }

        public void Delete(string path)
        {
            S3FileBlob.Delete(path);
        }

        public bool Exists(string path)
        {
            return S3FileBlob.Exists(path);
        }

        public Stream DownloadStream(string path)
        {
            return S3FileBlob.DownloadStream(path);
        }

        public ObjectProperties GetObjectProperties(string path)
        {
            return S3FileBlob.GetObjectProperties(path);
        }

        public void UploadStream(Stream stream, string path)
        {
            S3FileBlob.UploadStream(stream, path);
        }
        
        public bool CreateThumbnail(string sourceFileName, string destFileName, int width, int height)
        {
            return S3FileBlob.CreateThumbnail(sourceFileName, destFileName, width, height);
        }

        /// <summary>
        /// Goes through this class's DownloadStream, so it reads from the same source as a stream
        /// download, then copies the whole content into memory.
        /// </summary>
        public byte[] DownloadByteArray(string path)
        {
            return StorageHelper.ConvertStreamToByteArray(DownloadStream(path));
        }

        public long Length(string path)
        {
            return S3FileBlob.Length(path);
        }

        /// <summary>
        /// Throws for any input, so code written against IFileService must not rely on combining
        /// files when this service is in use.
        /// </summary>
        public void CombineMp3Files(IEnumerable<string> inputFiles, Stream output)
        {
            throw new NotSupportedException();
        }
    }
}
