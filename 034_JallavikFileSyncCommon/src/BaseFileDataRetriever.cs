using System;
using System.IO;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// The data of one changed file that a file sync provider hands to the other side: where the
    /// file is, on which server, its stream, and the delegates that reach the remote server for what
    /// is not local. The file's metadata (FileData) belongs to the classic or hash-mode subclass.
    /// Serialized with the values GetObjectData writes, so the receiving server knows the file's
    /// path and source server.
    /// </summary>
    [Serializable]
    public abstract class BaseFileDataRetriever : IDisposable
    {
        protected FileAttributes _attributes;

        [NonSerialized]
        protected object _sourceStreamSyncLock = new object();

        [NonSerialized]
        private Stream _fileStream;

        [NonSerialized]
        public Func<BaseFileDataRetriever, Stream> GetRemoteFileStream;

        [NonSerialized]
        public Func<string, ActionResultBoolean> IsRemotePathFolder;

        [NonSerialized]
        public Func<System.Collections.Generic.List<FileHashCode>, ActionResult<FileHashCode>> RemoteHashCodeRetrieverFunction;

        [NonSerialized]
        public Func<System.Collections.Generic.List<SyncedFileAttributes>, ActionResult<SyncedFileAttributes>> RemoteFileAttributesRetrieverFunction;

        protected BaseFileDataRetriever()
        {
        }

        /// <summary>Restores the values GetObjectData wrote and builds the file's metadata from them.</summary>
        protected BaseFileDataRetriever(SerializationInfo info, StreamingContext context)
        {
            this._attributes = (FileAttributes)info.GetInt32("Attributes");
            this.AbsoluteSourceFilePath = info.GetString("AbsoluteSourceFilePath");
            this.RelativeDirectoryPath = info.GetString("RelativeDirectoryPath");
            this.SourceServerName = info.GetString("SourceServerName");
            this.InitializeFileData(
                info.GetString("RelativePath"),
                info.GetDateTime("CreationTime"),
                info.GetDateTime("LastAccessTime"),
                info.GetDateTime("LastWriteTime"),
                info.GetInt64("Size"));
        }

        /// <summary>The full path of the file on its source server.</summary>
        public string AbsoluteSourceFilePath { get; set; }

        /// <summary>The folder of the file, relative to the synced folder.</summary>
        public string RelativeDirectoryPath { get; set; }

        /// <summary>The server the file is on.</summary>
        public string SourceServerName { get; set; }

        /// <summary>Guards the file stream, which several threads may read.</summary>
        public object FileStreamSyncLock
        {
            get
            {
                if (_sourceStreamSyncLock == null)
                {
                    System.Threading.Interlocked.CompareExchange(ref _sourceStreamSyncLock, new object(), null);
                }

                return _sourceStreamSyncLock;
            }
        }

        /// <summary>
        /// The content of the file: the stream set on it, else the remote server's stream (through
        /// GetRemoteFileStream), else the local file when it exists.
        /// </summary>
        public Stream FileStream
        {
            get
            {
                if (_fileStream == null)
                {
                    if (this.GetRemoteFileStream != null)
                    {
                        _fileStream = this.GetRemoteFileStream(this);
                    }
                    else if (!string.IsNullOrEmpty(this.AbsoluteSourceFilePath) && File.Exists(this.AbsoluteSourceFilePath))
                    {
                        _fileStream = FileStreamCreator.Create(this.AbsoluteSourceFilePath);
                    }
                }

                return _fileStream;
            }

            set
            {
                _fileStream = value;
            }
        }

        public abstract bool IsDirectory { get; }

        /// <summary>Works out what the other side needs besides the metadata (the hash, in hash mode).</summary>
        public abstract void ComputeEssentialSyncData();

        protected abstract void InitializeFileData(string relativePath, DateTime creationTime, DateTime lastAccessTime, DateTime lastWriteTime, long size);

        /// <summary>Writes the file's metadata and where it is, for the deserialization constructor.</summary>
        protected void GetObjectData(SerializationInfo info, StreamingContext context, int attributes, DateTime creationTime, bool isDirectory,
            DateTime lastAccessTime, DateTime lastWriteTime, string name, string relativePath, long size, string sourceServerName)
        {
            info.AddValue("Attributes", attributes);
            info.AddValue("CreationTime", creationTime);
            info.AddValue("IsDirectory", isDirectory);
            info.AddValue("LastAccessTime", lastAccessTime);
            info.AddValue("LastWriteTime", lastWriteTime);
            info.AddValue("Name", name);
            info.AddValue("RelativePath", relativePath);
            info.AddValue("Size", size);
            info.AddValue("SourceServerName", sourceServerName);
            info.AddValue("AbsoluteSourceFilePath", this.AbsoluteSourceFilePath);
            info.AddValue("RelativeDirectoryPath", this.RelativeDirectoryPath);
        }

        public void Dispose()
        {
            lock (this.FileStreamSyncLock)
            {
                if (_fileStream != null)
                {
                    _fileStream.Dispose();
                    _fileStream = null;
                }
            }
        }
    }
}
