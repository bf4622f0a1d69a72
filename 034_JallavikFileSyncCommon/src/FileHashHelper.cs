using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Threading;
using Jallavik.Sync.Framework;




namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Helper class for FileHashStateProvider.
    /// </summary>
    public static class FileHashHelper
    {   
        private static object _generateFileHashSyncLock = new object();

        /// <summary>
        /// Creates a FileHashCode object for the given file.
        /// </summary>
        /// <param name="absoluteSourceFilePath">File name/path.</param>
        /// <param name="sourceServerName">Source server (url) name.</param>
        /// <param name="info">File info corresponding to absoluteSourceFilePath.</param>
        /// <returns>Returns a FileHashCode object for the given file.</returns>
        public static FileHashCode CreateFileHashCode(string absoluteSourceFilePath, string sourceServerName, System.IO.FileInfo info = null)
        {
            DateTime? creationTimeUtc = null;
            DateTime? lastWriteTimeUtc = null;
            DateTime? lastAccessTimeUtc = null;
            long? fileSize = null;
            FileHashCode tmp = new FileHashCode();

            // Returns null for any missing path; a missing directory path is logged as a warning,
            // but an existing directory path is not.
            if (File.Exists(absoluteSourceFilePath))
            {
                if (info == null)
                {
                    info = new FileInfo(absoluteSourceFilePath);
                }

                creationTimeUtc = info.CreationTimeUtc;
                fileSize = info.Length;
                lastWriteTimeUtc = info.LastWriteTimeUtc;
                lastAccessTimeUtc = info.LastAccessTimeUtc;
            }
            else
            {
                if (!Directory.Exists(absoluteSourceFilePath))
                {
                    DebugWriter.WriteLine(WriterCategories.Join("warning", "filesync"), string.Format("hash code cannot be created as file '{0}' does not exist on disk.", absoluteSourceFilePath));
                }

                return null;
            }

            tmp = new FileHashCode
            {
                FullFileName = absoluteSourceFilePath.ToLower(),
                CreationTimeUtc = creationTimeUtc.Value,
                LastAccessTimeUtc = lastAccessTimeUtc.Value,
                FileSize = fileSize.Value,
                LastWriteTimeUtc = lastWriteTimeUtc.Value,
                SourceServerName = sourceServerName
            };

            return tmp;
        }


        /// <summary>
        /// Return's file's hash from local cache, if exists; else calculates and returns all such information which can be used later to generate hash.
        /// </summary>
        /// <param name="absoluteSourceFilePath">File name/path</param>
        /// <param name="fileHash">Byte array holding an existing file hash or an empty array.</param>
        /// <param name="fileHashLength">Hash length.</param>
        /// <param name="hashCode">File hash to be generated or retrieved from cache.</param>
        /// <param name="sourceServerName">Source server name (url).</param>
        /// <returns>True if hash was found in cache, otherwise False.</returns>
        public static bool GetFileHashFromCache(string absoluteSourceFilePath, ref byte[] fileHash, ref uint fileHashLength, ref FileHashCode hashCode, string sourceServerName)
        {
            if (!string.IsNullOrEmpty(absoluteSourceFilePath))
            {
                hashCode = CreateFileHashCode(absoluteSourceFilePath, sourceServerName);
                if (hashCode == null)
                {
                    return false;
                }

                // hashCode is set from the file on disk, so the caller can pass it on to
                // GenerateFileHash after a miss.
                return GetFileHashFromCache(ref fileHash, ref fileHashLength, ref hashCode);
            }
            else
            {
                hashCode = null;
                return false;
            }            
        }

        /// <summary>
        /// Return's file's hash from local cache, if exists; else calculates and returns all such information which can be used later to generate hash.
        /// </summary>
        /// <param name="fileHash">Byte array holding an existing file hash or an empty array.</param>
        /// <param name="fileHashLength">Hash length.</param>
        /// <param name="hashCode">File hash to be generated or retrieved from cache.</param>
        /// <returns>True if hash was found in cache, otherwise False.</returns>
        public static bool GetFileHashFromCache(ref byte[] fileHash, ref uint fileHashLength, ref FileHashCode hashCode)
        {
            if (hashCode == null)
            {
                return false;
            }

            string matchingCode = hashCode.GenerateMatchingHashCode();
            FileHashCode tmpHashCode = null;

            // The cache is keyed by path, size and timestamps, so a file changed since it was
            // stored gives a different matching code and a cache miss.
            if (PersistentFileHashStorage.GetState(hashCode.FullFileName) != null)
            {
                tmpHashCode = PersistentFileHashStorage.GetState(hashCode.FullFileName).GetWithHashCode(matchingCode);
            }

            if (tmpHashCode != null)
            {
                // When the matching codes agree but the file names differ, this is only logged and
                // the cached hash is used anyway.
                if (String.Compare(tmpHashCode.FullFileName, hashCode.FullFileName, true) != 0)
                {
                    DebugWriter.WriteLine("filesync", string.Format("matchingHashCode is the same, but file names '{0}' and '{1}' do not match.", tmpHashCode.FullFileName
                        , hashCode.FullFileName));
                }

                hashCode.FileHash = tmpHashCode.FileHash;
                hashCode.FileHashLength = tmpHashCode.FileHashLength;
            }

            if (hashCode == null || !hashCode.IsFileHashAvailable())
            {
                // hash if missing
                return false;
            }
            else
            {
                // copy the hash
                fileHash = hashCode.GetFileHashCopy();
                fileHashLength = hashCode.FileHashLength;

                return true;
            }
        }


        /// <summary>
        /// Generate file hash.
        /// </summary>
        /// <param name="filePath">File path.</param>
        /// <param name="fileHash">Byte array holding an existing file hash or an empty array.</param>
        /// <param name="fileHashLength">Hash length.</param>
        /// <param name="hashCode">File info with file path.</param>
        /// <returns>True if the function is able to generate file hash; otherwise false.</returns>
        public static bool GenerateFileHash(string filePath, ref byte[] fileHash, ref uint fileHashLength, FileHashCode hashCode, bool replaceHashCode, int retryCount = 0)
        {
            if (string.IsNullOrEmpty(filePath))
            {
                return false;
            }

            if (!File.Exists(filePath))
            {
                return false;
            }

            try
            {
                using (FileStream cStream = FileStreamCreator.Create(filePath, 0))
                {
                    cStream.Seek(0, SeekOrigin.Begin);
                    HashAlgorithm stateHash = new Crc32();
                    // The whole file is read from the start to compute a CRC32 checksum, which is
                    // short and only meant to detect changes.
                    fileHash = stateHash.ComputeHash(cStream);

                    if (fileHash != null)
                    {
                        fileHashLength = (uint)fileHash.Length;
                        hashCode.SetFileHash(fileHash);
                        hashCode.FileHashLength = fileHashLength;

                        // The checksum is only stored if a state already exists for this path, so
                        // it is not cached otherwise.
                        if (PersistentFileHashStorage.GetState(hashCode.FullFileName) != null)
                        {
                            PersistentFileHashStorage.GetState(hashCode.FullFileName).Add(hashCode, replaceHashCode);
                        }
                    }
                    else
                    {
                        fileHashLength = 0;
                        return false;
                    }
                }
            }
            catch (UnauthorizedAccessException ex)
            {
                // Before the last retry the error is logged at a lower level; after that the full
                // exception is logged.
                if (retryCount > 4)
                {
                    ConsoleWriter.WriteLine(ex, filePath);
                }
                else
                {
                   ConsoleWriter.WriteLine(ex.ToString(), 1, 0, filePath);
                }

                if (retryCount < 5)
                {
                    // retry after 10 seconds
                    System.Threading.Thread.Sleep(10000);
                    // Access denied is retried up to five times, ten seconds apart, so one file
                    // can block the calling thread for about fifty seconds.
                    return GenerateFileHash(filePath, ref fileHash, ref fileHashLength, hashCode, replaceHashCode, retryCount + 1);
                }

                return false;
            }

            DebugWriter.WriteLine("filesync", string.Format("Generated file hash for '{0}'", filePath), 3);

            // update perf counters
            JallavikWinServicePerfCounters.Default.IncrementTotalFilesIndexedForHashCode();

            return true;
        }        
    }
}
