/*
 * Supplies file metadata and a content hash for hash-based sync, and serializes both so the hash
 * travels with the file description. GetFileHash tries sources in order: cached values for a
 * remote source, then a name-based hash for empty local files, then the temp-file cache. Next come
 * the local hash caches, by path and then by FileHashCode. With no usable FileStream it falls back
 * to a remote call or to hashing the file on disk; otherwise it hashes the open stream under
 * _sourceStreamSyncLock. Whenever a hash is found it goes into CachedFileHash and
 * CachedFileHashLength, which GetObjectData writes and the deserializing constructor reads back.
 * GetRemoteFileStreamInfo opens temp files locally and asks delegates for everything else.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Runtime.Serialization;
using System.Security.Cryptography;

using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.Unity.InterceptionExtension;
using Microsoft.Synchronization.Files.Extended;

using Jallavik.Sync.Framework;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    public class HashModeFileDataRetriever : BaseFileDataRetriever, IFileDataRetriever, ISerializable
    {
        private FileData _fileData;

        /// <summary>
        /// Reads the two keys GetObjectData adds; names and types must stay in step with it.
        /// GetUInt32 throws if its key is missing.
        /// </summary>
        public HashModeFileDataRetriever(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            this.CachedFileHash = info.GetValue("CachedFileHash", typeof(byte[])) as byte[];
            this.CachedFileHashLength = info.GetUInt32("CachedFileHashLength");
        }

        public HashModeFileDataRetriever() : base()
        {
        }

        protected override void InitializeFileData(string relativePath, DateTime creationTime, DateTime lastAccessTime, DateTime lastWriteTime, long size)
        {
            // On failure the exception is printed, handed to "Log Policy" and not rethrown here,
            // so _fileData keeps its earlier value (null on a new object).
            try
            {
                this._fileData = new FileData(relativePath, this._attributes, creationTime, lastAccessTime, lastWriteTime, size);
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
                ExceptionPolicy.HandleException(e, "Log Policy");
            }
        }

        /// <summary>
        /// FileData does not have a valid FileHash when it is created
        /// This method should be called to compute the initial hash value
        /// </summary>
        override public void ComputeEssentialSyncData()
        {
            // The hash, length and status are discarded. The call is made for its side effect of
            // filling CachedFileHash and CachedFileHashLength, which stay unset for folders and
            // failures.
            byte[] fileHash = null;
            uint fileHashLength = 0;
            this.GetFileHash(ref fileHash, out fileHashLength);
        }


        /// <summary>
        /// Builds the FileHashCode used for cache lookups and remote requests. The lower-cased path
        /// matches the lower-cased key used in GenerateMatchingHashCode. FixInvalidTimestamps
        /// replaces invalid times from disk for local files. FileData and AbsoluteSourceFilePath
        /// must both be set.
        /// </summary>
        public FileHashCode CreateFileHashCode()
        {
            FileHashCode hashCode = new FileHashCode() {
                FullFileName = this.AbsoluteSourceFilePath.ToLower(),
                CreationTimeUtc = this.FileData.CreationTime,
                LastAccessTimeUtc = this.FileData.LastAccessTime,
                FileSize = this.FileData.Size,
                LastWriteTimeUtc = this.FileData.LastWriteTime,
                SourceServerName = this.SourceServerName
            };
            hashCode.FixInvalidTimestamps();

            return hashCode;
        }

        /// <summary>
        /// Returns a ReturnStatus cast to uint, either OK or INVALID_ARG. fileHash is ref, so on
        /// paths that find nothing it keeps whatever the caller passed in, while fileHashLength
        /// always starts at 0.
        /// </summary>
        public uint GetFileHash(ref byte[] fileHash, out uint fileHashLength)
        {
            fileHashLength = 0;

            DebugWriter.WriteLine("filesync", string.Format("Entered for File='{0}', SourceServerName='{1}'", ReadSafe.GetString(this.AbsoluteSourceFilePath), ReadSafe.GetString(this.SourceServerName)), 3);
            // Folders have no content hash: the result is OK with length 0 and nothing cached, so
            // OK alone does not prove a hash exists.
            if (System.IO.Directory.Exists(this.AbsoluteSourceFilePath))
            {
                DebugWriter.WriteLine("filesync", string.Format("Cannot get file hash for a folder '{0}'. This message can be ignored - Returning OK.", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 1);
                return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
            }

            // A SourceServerName other than this host means the file lives elsewhere. A hash that
            // arrived through deserialization is then used without touching the path.
            if (this.SourceServerName != Dns.GetHostName() && this.CachedFileHash != null && this.CachedFileHashLength > 0)
            {
                fileHash = this.CachedFileHash;
                fileHashLength = this.CachedFileHashLength;
                DebugWriter.WriteLine("filesync", "Hash is from source server cached values. Returning OK", 1);

                return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
            }

            System.IO.FileInfo fi;
            // For a zero-length local file, the hash is Crc32 over the bare file name and "0". For
            // example, C:\in\a.txt gives the list {a.txt, 0}, so empty files that share a name get
            // equal hashes whatever their folder.
            if (!String.IsNullOrEmpty(this.AbsoluteSourceFilePath) && this.SourceServerName == Dns.GetHostName() && System.IO.File.Exists(this.AbsoluteSourceFilePath))
            {
                fi = new System.IO.FileInfo(this.AbsoluteSourceFilePath);
                if (fi.Length == 0)
                {
                    DebugWriter.WriteLine("filesync", string.Format("File hash for an empty file '{0}' will be generated using its file name.", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 1);

                    fileHash = HashGenerator.GenerateCrc32Hash(new List<string>() {System.IO.Path.GetFileName(this.AbsoluteSourceFilePath), "0"});
                    if (fileHash != null)
                    {
                        fileHashLength = (uint)fileHash.Length;
                    }

                    this.CachedFileHash = fileHash;
                    this.CachedFileHashLength = fileHashLength;
                    DebugWriter.WriteLine("filesync", "Hash is generated locally from file name, as file is empty. Returning OK", 1);

                    return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
                }
            }

            FileHashCode hashCode = null;
                // A path counts as a temp file when TempFileHelper.TempFilePath appears anywhere
                // in it, compared case-insensitively. AbsoluteSourceFilePath must be non-null from
                // here on.
                if (this.AbsoluteSourceFilePath.ToLower().IndexOf(TempFileHelper.TempFilePath.ToLower()) > -1)
                {
                    hashCode = TempFileHelper.GetTempFileHashCode(this.AbsoluteSourceFilePath.ToLower());
                    // Both the object and its FileHash must be present; otherwise the search
                    // continues with the caches below.
                    if (hashCode != null && hashCode.FileHash != null)
                    {
                        fileHash = hashCode.FileHash;
                        fileHashLength = hashCode.FileHashLength;
                        this.CachedFileHash = fileHash;
                        this.CachedFileHashLength = fileHashLength;
                        DebugWriter.WriteLine("filesync", string.Format("Got hash code from cache for temp file: {0}. Returning OK", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 3);
                        return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
                    }
                    else
                    {
                        DebugWriter.WriteLine("filesync", string.Format("Could not get cached hash code for temp file: {0}", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 3);
                    }
                }

                // First local cache lookup is by path and only for files on this host. hashCode is
                // passed by ref, so the helper may replace it.
                if (this.SourceServerName == Dns.GetHostName() && FileHashHelper.GetFileHashFromCache(this.AbsoluteSourceFilePath, ref fileHash, ref fileHashLength, ref hashCode, this.SourceServerName))
                {
                    this.CachedFileHash = fileHash;
                    this.CachedFileHashLength = fileHashLength;
                    DebugWriter.WriteLine("filesync", "Hash is from local EWS hash cache. Returning OK", 1);

                    return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
                }

                // Second lookup uses a FileHashCode built from the current metadata. This same
                // object is later sent to the remote side or filled by hashing.
                hashCode = this.CreateFileHashCode();
                if (hashCode != null && this.SourceServerName == Dns.GetHostName() && FileHashHelper.GetFileHashFromCache(ref fileHash, ref fileHashLength, ref hashCode))
                {
                    this.CachedFileHash = fileHash;
                    this.CachedFileHashLength = fileHashLength;
                    DebugWriter.WriteLine("filesync", "Hash is from local EWS hash cache. Returning OK", 1);

                    return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
                }

                if (hashCode == null)
                {
                    DebugWriter.WriteLine(WriterCategories.Join("warning", "filesync"), "hashCode object is NULL. Matching Hash for Hash Code cannot be generated - Returning INVALID_ARG", 1);
                    return (uint)ActionResult<FileHashCode>.ReturnStatus.INVALID_ARG;
                }

                System.IO.Stream fileStream = this.FileStream;
                // Falls back when there is no stream, or it cannot seek or read, because
                // ComputeHash rewinds the stream before reading it.
                if (fileStream == null || (fileStream != null && (!fileStream.CanSeek || !fileStream.CanRead)))
                {
                    DebugWriter.WriteLine("filesync", "fileStream is NULL or can't be seeked or read.", 1);

                    // An empty path, or a remote file that already has cached values, leaves only
                    // the cached hash to return; without one the result is INVALID_ARG.
                    if (String.IsNullOrEmpty(this.AbsoluteSourceFilePath) || (this.SourceServerName != Dns.GetHostName() && this.CachedFileHash != null && this.CachedFileHashLength > 0))
                    {
                        DebugWriter.WriteLine("filesync", "AbsoluteSourceFilePath is BLANK or NULL OR SourceServer is not this server.", 1);

                        if (this.CachedFileHash != null && this.CachedFileHashLength > 0)
                        {
                            fileHash = this.CachedFileHash;
                            fileHashLength = this.CachedFileHashLength;
                            DebugWriter.WriteLine("filesync", "Hash is from source server cached values. Returning OK", 1);
                            return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
                        }

                        return (uint)ActionResult<FileHashCode>.ReturnStatus.INVALID_ARG;
                    }
                    else if (!System.IO.File.Exists(this.AbsoluteSourceFilePath) && this.SourceServerName != Dns.GetHostName() && this.AbsoluteSourceFilePath.ToLower().IndexOf(TempFileHelper.TempFilePath.ToLower()) == -1)
                    {
                        // A non-temp file that is missing here and belongs to another host is
                        // requested from its source with a one-item list. Without the delegate the
                        // result is INVALID_ARG.
                        if (this.RemoteHashCodeRetrieverFunction == null)
                        {
                            DebugWriter.WriteLine("filesync", string.Format("Cannot get file hash for a file which does not exist on this server as RemoteHashCodeRetrieverFunction is NULL: '{0}'.", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 1);
                        }
                        else
                        {
                            DebugWriter.WriteLine("filesync", string.Format("Going to get file hash for '{0}' from remote server.", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 1);

                            var hashResult = this.RemoteHashCodeRetrieverFunction(new List<FileHashCode>() { hashCode });

                            // Accepts only an explicit Success of true with a non-null first
                            // result, which supplies the hash and length.
                            if (hashResult != null && hashResult.Success != null && hashResult.Success.Value && hashResult.Results != null && hashResult.Results.Count > 0 && hashResult.Results[0] != null)
                            {
                                hashCode = hashResult.Results[0];
                                fileHash = hashResult.Results[0].FileHash;
                                fileHashLength = hashResult.Results[0].FileHashLength;
                                this.CachedFileHash = fileHash;
                                this.CachedFileHashLength = fileHashLength;
                                DebugWriter.WriteLine("filesync", "Hash is from source server using remote WCF call. Returning OK", 1);

                                return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
                            }
                            else
                            {
                                DebugWriter.WriteLine("filesync", string.Format("File hash for '{0}' could not be retrieved from remote server.", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 1);
                            }
                        }
                        return (uint)ActionResult<FileHashCode>.ReturnStatus.INVALID_ARG;
                    }
                    else if (this.AbsoluteSourceFilePath.ToLower().IndexOf(TempFileHelper.TempFilePath.ToLower()) > -1 && !System.IO.File.Exists(this.AbsoluteSourceFilePath))
                    {
                        // The temp cache was already tried above, so a missing temp file ends
                        // here.
                        DebugWriter.WriteLine("filesync", string.Format("Cannot get file hash for a temp file which does not exist on this server: '{0}'. Returning INVALID_ARG", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 1);
                        return (uint)ActionResult<FileHashCode>.ReturnStatus.INVALID_ARG;
                    }
                    else if (FileHashHelper.GenerateFileHash(this.AbsoluteSourceFilePath, ref fileHash, ref fileHashLength, hashCode, false))
                    {
                        // Reached in every remaining case, such as an existing local or temp file,
                        // where FileHashHelper hashes the file by its path.
                        this.CachedFileHash = fileHash;
                        this.CachedFileHashLength = fileHashLength;                    
                        DebugWriter.WriteLine("filesync", "Hash is generated locally. Returning OK", 1);
                        return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
                    }
                    else
                    {
                        // Falls through to the final INVALID_ARG below.
                        DebugWriter.WriteLine("filesync", string.Format("Could not generate file hash for: '{0}'.", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 1);
                    }
                }
                else
                {
                    DebugWriter.WriteLine("filesync", "fileStream is NOT NULL", 3);
                    try
                    {
                        // The stream is shared, and _sourceStreamSyncLock keeps the rewind and
                        // read in ComputeHash from interleaving with another reader moving its
                        // position.
                        lock (this._sourceStreamSyncLock)
                        {
                            return this.ComputeHash(ref fileHash, ref fileHashLength, fileStream, hashCode);
                        }
                    }
                    catch (ObjectDisposedException ode)
                    {
                        // If the stream was closed meanwhile, the file is hashed again from its
                        // path instead.
                        DebugWriter.WriteLine(WriterCategories.Join("warning", "filesync"), string.Format("This error occurs normally (file: '{0}'). It can be ignored: {1}", ReadSafe.GetString(this.AbsoluteSourceFilePath), ode), 1);
                        if (FileHashHelper.GenerateFileHash(this.AbsoluteSourceFilePath, ref fileHash, ref fileHashLength, hashCode, false))
                        {
                            this.CachedFileHash = fileHash;
                            this.CachedFileHashLength = fileHashLength;                        
                            DebugWriter.WriteLine("filesync", "Hash is generated locally. Returning OK", 1);
                            return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
                        }
                        else
                        {
                            DebugWriter.WriteLine("filesync", string.Format("Could not generate file hash for '{0}' after trying with file path.", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 1);
                        }
                    }
                }

                // Only adds a log line; the result is INVALID_ARG either way.
                if (!System.IO.File.Exists(this.AbsoluteSourceFilePath))
                {
                    DebugWriter.WriteLine("filesync", string.Format("Cannot get file hash for a file which does not exist on this server: '{0}'.", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 1);
                }

                DebugWriter.WriteLine(WriterCategories.Join("warning", "filesync"), string.Format("Returning invalid argument for file '{0}'.", ReadSafe.GetString(this.AbsoluteSourceFilePath)), 1);

                return (uint)ActionResult<FileHashCode>.ReturnStatus.INVALID_ARG;
        }


        private uint ComputeHash(ref byte[] fileHash, ref uint fileHashLength, System.IO.Stream fileStream, FileHashCode hashCode)
        {
            //Make sure the pointer is at the beginning of the file
            fileStream.Seek(0, System.IO.SeekOrigin.Begin);

            Crc32 crc32 = new Crc32();

            // Hashes the whole stream from the start. The bytes and their length are then copied
            // into hashCode so that hashCode can be stored with them.
            fileHash = crc32.ComputeHash(fileStream);
            if (fileHash != null)
            {
                fileHashLength = (uint)fileHash.Length;
                hashCode.SetFileHash(fileHash);
                hashCode.FileHashLength = fileHashLength;
                // GetState returns null when no store exists for the path, and the add is skipped.
                if (PersistentFileHashStorage.GetState(hashCode.FullFileName) != null)
                {
                  PersistentFileHashStorage.GetState(hashCode.FullFileName).Add(hashCode, false);
                }
                this.CachedFileHash = fileHash;
                this.CachedFileHashLength = fileHashLength;
                DebugWriter.WriteLine("filesync", "Hash computed locally. Returning OK", 1);

                return (uint)ActionResult<FileHashCode>.ReturnStatus.OK;
            }

            // Reached when the hasher returned null, so fileHash is null and the length is reset
            // to match.
            fileHashLength = 0;
            DebugWriter.WriteLine("filesync", "Hash could not be computed locally. Returning INVALID ARG", 1);
            return (uint)ActionResult<FileHashCode>.ReturnStatus.INVALID_ARG;
        }

        public FileStreamInfo GetRemoteFileStreamInfo()
        {
            DebugWriter.WriteLine("filesync", string.Format("Entered for path: '{0}'", this.AbsoluteSourceFilePath), 2);
            FileStreamInfo fsInfo = new FileStreamInfo();
            // Temp paths are served from local disk. IsTempFile is set even when the file is
            // missing, in which case Stream stays null.
            if (this.AbsoluteSourceFilePath.ToLower().IndexOf(TempFileHelper.TempFilePath.ToLower()) > -1)
            {
                fsInfo.IsTempFile = true;
                if (System.IO.File.Exists(this.AbsoluteSourceFilePath))
                {
                  fsInfo.Stream = FileStreamCreator.Create(AbsoluteSourceFilePath);
                }
                return fsInfo;
            }

            DebugWriter.WriteLine("filesync", "Path is not in temp folder.", 2);
            // The folder check needs the IsRemotePathFolder delegate, and a null ReturnValue
            // counts as not a folder. Without the delegate the check is skipped and a stream is
            // still requested.
            if (this.IsRemotePathFolder != null)
            {
                ActionResultBoolean isFolderResult = this.IsRemotePathFolder(this.AbsoluteSourceFilePath);
                if (isFolderResult.ReturnValue != null && isFolderResult.ReturnValue.Value)
                {
                    DebugWriter.WriteLine("filesync", string.Format("Path: '{0}' is a remote folder.", this.AbsoluteSourceFilePath), 2);
                    fsInfo.IsFolder = true;
                    return fsInfo;
                }
            }
            else
            {
                DebugWriter.WriteLine("filesync", "IsRemotePathFolder is NULL. Unable to check whether path is remote folder or not.", 2);    
            }

            if (this.GetRemoteFileStream != null)
            {
                // The delegate receives this retriever. If the delegate or its result is null, the
                // returned info has no Stream, which callers must handle.
                fsInfo.Stream = this.GetRemoteFileStream(this);
                if (fsInfo.Stream != null)
                {
                    DebugWriter.WriteLine("filesync", string.Format("Retrieved remote file stream for: '{0}'.", this.AbsoluteSourceFilePath), 2);
                }
            }
            else
            {
                DebugWriter.WriteLine("filesync", "GetRemoteFileStream is NULL. Unable to retrieve remote file stream info.", 2);   
            }

            return fsInfo;
        }


        #region Property Overrides

        /// <summary>
        /// Null until InitializeFileData succeeds or a caller assigns it; IsDirectory,
        /// CreateFileHashCode and GetObjectData all dereference it.
        /// </summary>
        public FileData FileData
        {
            get { return this._fileData; }
            set { this._fileData = value; }
        }

        public override bool IsDirectory
        {
            get { return this.FileData.IsDirectory; }
        }

        /// <summary>
        /// Last known content hash, filled by GetFileHash and ComputeHash. It is carried across
        /// serialization so a peer on another host can use it without reading the file.
        /// </summary>
        public byte[] CachedFileHash
        {
            set;
            get;
        }
        public uint CachedFileHashLength
        {
            set;
            get;
        }


        #endregion Property Overrides


        // ** serialization code **

        #region ISerializable Members

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Base fields go first, with this machine's host name as the source server, followed
            // by the cached hash under the keys the deserializing constructor reads.
            GetObjectData(info, context, (int)this.FileData.Attributes, this.FileData.CreationTime, this.FileData.IsDirectory, this.FileData.LastAccessTime, this.FileData.LastWriteTime, this.FileData.Name, this.FileData.RelativePath, this.FileData.Size, Dns.GetHostName());
            // A failure here is logged and swallowed, leaving info without the hash keys; the
            // deserializing constructor's GetUInt32 then throws for the missing key.
            try
            {
                info.AddValue("CachedFileHash", this.CachedFileHash);
                info.AddValue("CachedFileHashLength", this.CachedFileHashLength);
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
                ExceptionPolicy.HandleException(e, "Log Policy");
            }
        }

        #endregion ISerializable Members
    }
}
