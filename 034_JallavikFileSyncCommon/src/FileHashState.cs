using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Json;
using Jallavik.Sync.Framework;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Hash state collection with rows stored/accessed by 
    /// a pair of file hash and their access time.
    /// </summary>
    [Serializable()]
    public class FileHashState
    {
        /// <summary>
        /// These locks are static, so every FileHashState instance shares them and they are not
        /// serialized.
        /// </summary>
        [NonSerialized()]
        private static object _fileNameHashMatchingCodeLookUpSyncLock = new object();

        [NonSerialized()]
        private static object _hashMatchingCodeFileHashLookUpSyncLock = new object();

        /// <summary>
        /// Dictionary of file name and a list of their matching hashcode entries - multiple key value pairs of filename/hash
        /// </summary>
        private Dictionary<string, List<string>> _fileNameHashMatchingCodeLookUp = new Dictionary<string, List<string>>();

        /// <summary>
        /// Dictionary of file hashcode and corresponding hashcode objects
        /// </summary>
        private Dictionary<string, FileHashCode> _hashMatchingCodeFileHashLookUp = new Dictionary<string, FileHashCode>();

        /// <summary>
        /// Returns true if local cache has file hash info in it
        /// </summary>
        /// <returns>True if the cache has hash info</returns>
        public bool HashInfoExists()
        {
            bool fileNameLookUpHasEntries = false;
            bool hashLookUpHasEntries = false;

            lock (_fileNameHashMatchingCodeLookUpSyncLock)
            {
                fileNameLookUpHasEntries = _fileNameHashMatchingCodeLookUp.Count > 0;
            }

            lock (_hashMatchingCodeFileHashLookUpSyncLock)
            {
                hashLookUpHasEntries = _hashMatchingCodeFileHashLookUp.Count > 0;
            }

            // Both lookups must hold entries for cached info to count as present.
            if (fileNameLookUpHasEntries)
            {
                return hashLookUpHasEntries;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns number of hashCode/filename matching key/value pairs in memory
        /// </summary>
        /// <returns>Count of matching filename/hashcodes objects</returns>
        public int GetFileNameHashMatchingCodeLookUpCount()
        {
            lock (_fileNameHashMatchingCodeLookUpSyncLock)
            {
                return _fileNameHashMatchingCodeLookUp.Count;
            }
        }

        /// <summary>
        /// Returns number of hashCode/filename matching key/value pairs in memory
        /// </summary>
        /// <returns>Count of matching filename/hashcodes objects</returns>
        public int GetHashMatchingCodeFileHashLookUpCount()
        {
            lock (_hashMatchingCodeFileHashLookUpSyncLock)
            {
                return _hashMatchingCodeFileHashLookUp.Count;
            }
        }

        /// <summary>
        /// Check if local cache has the given file path
        /// </summary>
        /// <param name="fullFileName">File path</param>
        /// <returns>True if contains file path</returns>
        public bool ContainsFileName(string fullFileName)
        {
            if (string.IsNullOrEmpty(fullFileName))
            {
                return false;
            }

            lock (_fileNameHashMatchingCodeLookUpSyncLock)
            {
                return _fileNameHashMatchingCodeLookUp.ContainsKey(fullFileName.ToLower());
            }
        }

        /// <summary>
        /// Check if local cache has the given hash matchign code
        /// </summary>
        /// <param name="hashMatchingCode">string</param>
        /// <returns>True if the given hash is in cache</returns>
        public bool ContainsHashMatchingCode(string hashMatchingCode)
        {
            if (string.IsNullOrEmpty(hashMatchingCode))
            {
                return false;
            }

            lock (_hashMatchingCodeFileHashLookUpSyncLock)
            {
                return _hashMatchingCodeFileHashLookUp.ContainsKey(hashMatchingCode);
            }
        }

        /// <summary>
        /// Get the element with the given file path from cache
        /// </summary>
        /// <param name="fullFileName">File path</param>
        /// <returns>An hash called list of FileHashCode of the element with the given file path.</returns>
        public List<FileHashCode> GetWithFileName(string fullFileName)
        {
            List<FileHashCode> row = new List<FileHashCode>();
            List<string> hashCodeStringList = new List<string>();

            if (string.IsNullOrEmpty(fullFileName))
            {
                return row;
            }

            if (ContainsFileName(fullFileName))
            {
                lock (_fileNameHashMatchingCodeLookUpSyncLock)
                {
                    // A copy is taken inside the lock, so a concurrent Add cannot change the list
                    // being read during the loop. A concurrent Remove may have dropped the key.
                    List<string> hashCodes;
                    if (_fileNameHashMatchingCodeLookUp.TryGetValue(fullFileName.ToLower(), out hashCodes))
                    {
                        hashCodeStringList = new List<string>(hashCodes);
                    }
                }

                foreach (var hashCodeString in hashCodeStringList)
                {
                    if (ContainsHashMatchingCode(hashCodeString))
                    {
                        lock (_hashMatchingCodeFileHashLookUpSyncLock)
                        {
                            row.Add(_hashMatchingCodeFileHashLookUp[hashCodeString]);
                        }
                    }
                }
            }

            return row;
        }

        /// <summary>
        /// Get the element with the given hash from cache
        /// </summary>
        /// <param name="hashMatchingCode">The given hash code</param>
        /// <returns>An element with the given hash.</returns>
        public FileHashCode GetWithHashCode(string hashMatchingCode)
        {
            if (string.IsNullOrEmpty(hashMatchingCode))
            {
                return null;
            }

            FileHashCode row = null;
            if (ContainsHashMatchingCode(hashMatchingCode))
            {
                lock (_hashMatchingCodeFileHashLookUpSyncLock)
                {
                    row = _hashMatchingCodeFileHashLookUp[hashMatchingCode];
                }
            }
            else
            {
                return null;
            }

            return row;
        }    

        /// <summary>
        /// Remove the element with the given file path from cache
        /// </summary>
        /// <param name="fullFileName">the file path</param>
        public void Remove(string fullFileName)
        {
            if (string.IsNullOrEmpty(fullFileName))
            {
                return;
            }

            if (ContainsFileName(fullFileName))
            {
                InternalRemove(fullFileName);
            }
        }

        /// <summary>
        /// Removes the file's codes from the hash dictionary and the file name key from the name
        /// lookup, so ContainsFileName is false after removal.
        /// </summary>
        private void InternalRemove(string fullFileName)
        {
            List<string> oldHashMatchingCodeList = null;

            lock (_fileNameHashMatchingCodeLookUpSyncLock)
            {
                if (!_fileNameHashMatchingCodeLookUp.TryGetValue(fullFileName.ToLower(), out oldHashMatchingCodeList))
                {
                    return;
                }
                _fileNameHashMatchingCodeLookUp.Remove(fullFileName.ToLower());
            }

            foreach (string hashMatchingCode in oldHashMatchingCodeList)
            {
                if (ContainsHashMatchingCode(hashMatchingCode))
                {
                    lock (_hashMatchingCodeFileHashLookUpSyncLock)
                    {
                        _hashMatchingCodeFileHashLookUp.Remove(hashMatchingCode);
                    }
                }
            }
        }

        /// <summary>Adds the hash code, keeping an entry already there for its file.</summary>
        public void Add(FileHashCode hashCode)
        {
            Add(hashCode, false);
        }

        /// <summary>
        /// Add a file hash code list into the cache
        /// </summary>
        /// <param name="hashCode">An hash called list of FileHashCode.</param>
        /// <param name="replace">Replace HashCode if it already exists.</param>
        public void Add(FileHashCode hashCode, bool replace)
        {
            if (hashCode == null)
            {
                return;
            }

            // Files under the temp folder are never cached, because the temp path is matched as a
            // case-insensitive substring of the full path.
            if (hashCode.FullFileName.ToLower().IndexOf(TempFileHelper.TempFilePath.ToLower()) > -1)
            {
                DebugWriter.WriteLine(WriterCategories.Join("warning", "filesync"), string.Format("Will not cache temp file's hash for path: {0}.", hashCode.FullFileName));
                return;
            }

            DebugWriter.WriteLine(WriterCategories.Join("filesync"), string.Format("File is safe for storing in cache: {0}.", hashCode.FullFileName), 3);

            string matchingHashCode = hashCode.GenerateMatchingHashCode();

            if (!ContainsFileName(hashCode.FullFileName))
            {
                lock (_fileNameHashMatchingCodeLookUpSyncLock)
                {
                    _fileNameHashMatchingCodeLookUp.Add(hashCode.FullFileName.ToLower(), new List<string>() { matchingHashCode });
                }
            }
            else
            {
                // This holds the file-name lock and then takes the hash lock inside it; code that
                // takes the locks in the other order could deadlock against it.
                lock (_fileNameHashMatchingCodeLookUpSyncLock)
                {
                    List<string> hashStringsByte;
                    _fileNameHashMatchingCodeLookUp.TryGetValue(hashCode.FullFileName.ToLower(), out hashStringsByte);
                    if (hashStringsByte == null)
                    {
                        hashStringsByte = new List<string>();
                    }
                    else if (hashStringsByte.Count > 0)
                    {
                        // With replace set, older codes for this file are dropped from both maps,
                        // so only the newest entry stays; without replace, codes build up.
                        if (replace)
                        {
                            for (var i = 0; i < hashStringsByte.Count; i++)
                            {
                                if (ContainsHashMatchingCode(hashStringsByte[i]))
                                {
                                    // remove the old hash code entries of this file
                                    lock (_hashMatchingCodeFileHashLookUpSyncLock)
                                    {
                                        _hashMatchingCodeFileHashLookUp.Remove(hashStringsByte[i]);
                                    }
                                }
                            }

                            // clean the old list
                            hashStringsByte.Clear();
                        }
                    }

                    // append the new hash code.
                    hashStringsByte.Add(matchingHashCode);

                    // replace the old with new
                    _fileNameHashMatchingCodeLookUp[hashCode.FullFileName.ToLower()] = hashStringsByte;

                }                
            }

            lock (_hashMatchingCodeFileHashLookUpSyncLock)
            {
                // ContainsHashMatchingCode takes this same lock again, which works because a
                // monitor lock can be taken again by the thread that holds it.
                if (ContainsHashMatchingCode(matchingHashCode))
                {
                    _hashMatchingCodeFileHashLookUp[matchingHashCode] = hashCode;
                }
                else
                {
                    _hashMatchingCodeFileHashLookUp.Add(matchingHashCode, hashCode);
                }
            }
        }

        /// <summary>
        /// If this is an old collection, there could be no lookup table with it.
        /// we need to initialize lookup table.       
        /// </summary>
        internal void Initialize()
        {
            // A deserialized instance can have null dictionaries, since field initializers do not
            // run during deserialization.
            if (_fileNameHashMatchingCodeLookUp == null)
            {
                _fileNameHashMatchingCodeLookUp = new Dictionary<string, List<string>>();
            }

            if (_hashMatchingCodeFileHashLookUp == null)
            {
                _hashMatchingCodeFileHashLookUp = new Dictionary<string, FileHashCode>();
            }
        }

        /// <summary>
        /// Remove files that don't exist any more from the cache.
        /// </summary>
        /// <returns>true if the call succeeds; otherwise false</returns>
        public bool Compact()
        {
            try
            {
                // initialize
                this.Initialize();

                // find any hashcode that is not valid & remove it
                List<string> nonExistentFiles = new List<string>();

                lock (_fileNameHashMatchingCodeLookUpSyncLock)
                {
                    // Existence checks run in parallel while the file-name lock is held.
                    nonExistentFiles = _fileNameHashMatchingCodeLookUp.Keys.AsParallel().Where(p => !File.Exists(p)).ToList();
                }

                if (nonExistentFiles == null || nonExistentFiles.Count == 0)
                {
                    // Returns false both when nothing was stale and when an error occurred.
                    return false;
                }

                DebugWriter.WriteLine("filesync", string.Format("{0} non-existent files in cache.", nonExistentFiles.Count), 5);
                foreach (var entry in nonExistentFiles)
                {
                    // if we dont't find the corresponding file, then get rid of it
                    this.InternalRemove(entry);
                }

                DebugWriter.WriteLine("filesync", string.Format("Deleted {0} non-existent file rows from cache.", nonExistentFiles.Count), 5);

                return true;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                return false;
            }
        }

        /// <summary>
        /// These properties expose the shared static locks so outside code can take them.
        /// </summary>
        public object FileNameHashMatchingCodeLookUpSyncLock
        {
            get
            {
                return _fileNameHashMatchingCodeLookUpSyncLock;
            }
        }

        public object HashMatchingCodeFileHashLookUpSyncLock
        {
            get
            {
                return _hashMatchingCodeFileHashLookUpSyncLock;
            }
        }
    }
}
