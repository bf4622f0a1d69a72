namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Concurrent;
    using System.IO;
    using System.Linq;

    public delegate void TempFileStateRowRemovalHandler(string fullFileName);

    /// <summary>
    /// The temp files a file sync writes, keyed by lower-case temp file name, with the hash code and
    /// the attributes of the real file each stands for. Persisted by PersistentEwsState.
    /// </summary>
    [Serializable]
    public class TempFileState
    {
        private ConcurrentDictionary<string, FileHashCode> _hashLookUp = new ConcurrentDictionary<string, FileHashCode>();
        private ConcurrentDictionary<string, SyncedFileAttributes> _attributeLookUp = new ConcurrentDictionary<string, SyncedFileAttributes>();

        /// <summary>Raised with the file name of a hash row that was removed.</summary>
        public static event TempFileStateRowRemovalHandler AfterTempFileHashStateRowRemovalEvent;

        /// <summary>Raised with the file name of an attribute row that was removed.</summary>
        public static event TempFileStateRowRemovalHandler AfterTempFileAttributeStateRowRemovalEvent;

        internal void Initialize()
        {
            if (_hashLookUp == null) _hashLookUp = new ConcurrentDictionary<string, FileHashCode>();
            if (_attributeLookUp == null) _attributeLookUp = new ConcurrentDictionary<string, SyncedFileAttributes>();
        }

        /// <summary>Records a temp file, with its hash code when there is one yet.</summary>
        public void AddHash(string tempFileFullName, FileHashCode hashCode)
        {
            _hashLookUp[Key(tempFileFullName)] = hashCode;
        }

        public void AddOrUpdate(string tempFileFullName, FileHashCode hashCode)
        {
            _hashLookUp[Key(tempFileFullName)] = hashCode;
        }

        public void AddOrUpdate(string tempFileFullName, SyncedFileAttributes attribute)
        {
            _attributeLookUp[Key(tempFileFullName)] = attribute;
        }

        public FileHashCode GetHash(string tempFileFullName)
        {
            FileHashCode hashCode;
            return _hashLookUp.TryGetValue(Key(tempFileFullName), out hashCode) ? hashCode : null;
        }

        public SyncedFileAttributes GetAttribute(string tempFileFullName)
        {
            SyncedFileAttributes attribute;
            return _attributeLookUp.TryGetValue(Key(tempFileFullName), out attribute) ? attribute : null;
        }

        /// <summary>Forgets a temp file; the removal events name the real file it stood for.</summary>
        public void Remove(string tempFileFullName)
        {
            string key = Key(tempFileFullName);
            FileHashCode hashCode;
            if (_hashLookUp.TryRemove(key, out hashCode))
            {
                var handler = AfterTempFileHashStateRowRemovalEvent;
                if (handler != null) handler(hashCode != null ? hashCode.FullFileName : null);
            }

            SyncedFileAttributes attribute;
            if (_attributeLookUp.TryRemove(key, out attribute))
            {
                var handler = AfterTempFileAttributeStateRowRemovalEvent;
                if (handler != null) handler(attribute != null ? attribute.FullFileName : null);
            }
        }

        /// <summary>Deletes every recorded temp file that is still on disk and forgets them all.</summary>
        public void RemoveAndDeleteAll(bool timerInitiated)
        {
            foreach (string tempFile in _hashLookUp.Keys.Union(_attributeLookUp.Keys).ToList())
            {
                try
                {
                    if (File.Exists(tempFile))
                    {
                        File.Delete(tempFile);
                    }
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                }

                Remove(tempFile);
            }
        }

        private static string Key(string fileName)
        {
            return (fileName ?? string.Empty).ToLower();
        }
    }
}
