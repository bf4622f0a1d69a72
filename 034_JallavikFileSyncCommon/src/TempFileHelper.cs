/*
 * Maps real file names to generated temp file names and keeps hash codes and attributes for each
 * temp file in PersistentEwsState.TempFileDataState. The static constructor picks the temp folder
 * once. GetTempFileFullName then makes a random .tmp name there, records the name mapping both
 * ways, and registers the name in the persistent state. The set methods store data by temp name,
 * and the methods that look up by real file go from real name to temp name to stored data.
 * QueueDeleteTempFile drops the mappings and queues the file. RunQueuedFileDeletes later deletes
 * queued files and their persistent entries. All dictionary keys are lowercased, so lookups ignore
 * case.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace Jallavik.FileSync.Common {
    /// <summary>
    /// Helps applications instantiate temp files and set & get their hashcodes.
    /// </summary>
    public static class TempFileHelper {
        /// <summary>
        /// Lowercased and ending in a backslash, so a file name can be appended directly.
        /// </summary>
        private static string _tempFilePath = null;

        public static string TempFilePath { get { return _tempFilePath; } }

        static TempFileHelper() {
            try {
                // GetTempFileName creates an empty file as a side effect, and only its folder is
                // used. If both this and the fallback throw, the type fails to initialize and
                // every later use of the class throws.
                string tempFileName = System.IO.Path.GetTempFileName();
                _tempFilePath = (System.IO.Path.GetDirectoryName(tempFileName) + "\\").ToLower();
            } catch (Exception ex) {
                ConsoleWriter.WriteLine(ex);
                _tempFilePath = (System.Environment.GetFolderPath(System.Environment.SpecialFolder.Windows) + "\\temp\\").ToLower();
                if (!Directory.Exists(_tempFilePath)) {
                    Directory.CreateDirectory(_tempFilePath);
                }
            }
        }

        public static string GetTempFileFullName(string realFileName) {
            // The name is the folder, then a GUID's 32 hex digits with dashes removed, then
            // ".tmp", all lowercase.
            string tempFile = (TempFileHelper._tempFilePath + System.Guid.NewGuid().ToString().Replace("-", "") + ".tmp").ToLower();
            DebugWriter.WriteLine("filesync",
                string.Format("Created temp file name: {0} for real file: {1}", tempFile, realFileName));
            // The mapping is recorded before the empty persistent entry, so the real name resolves
            // to this temp name straight away.
            TempFileHelper.SetRealNameForTempFile(realFileName, tempFile);
            PersistentEwsState.TempFileDataState.AddHash(tempFile, null);
            return tempFile;
        }

        private static void SetRealNameForTempFile(string realFileName, string tempFileName) {
            // A real name of "<unavailable>" is never mapped, so the lookups by real file return
            // null for it. A later call with the same real name overwrites its entry, so the
            // forward map holds the newest temp name. The reverse map keeps older temp names
            // pointing at the same real file.
            if ("<unavailable>" != realFileName) {
                lock (_tempFileLookUpByRealFileNameSyncLock) {
                    if (!_tempFileLookUpByRealFileName.ContainsKey(realFileName.ToLower())) {
                        _tempFileLookUpByRealFileName.Add(realFileName.ToLower(), tempFileName.ToLower());
                    } else {
                        _tempFileLookUpByRealFileName[realFileName.ToLower()] = tempFileName.ToLower();
                    }
                }

                lock (_realFileLookUpByTempFileNameSyncLock) {
                    if (!_realFileLookUpByTempFileName.ContainsKey(tempFileName.ToLower())) {
                        _realFileLookUpByTempFileName.Add(tempFileName.ToLower(), realFileName.ToLower());
                    } else {
                        _realFileLookUpByTempFileName[tempFileName.ToLower()] = realFileName.ToLower();
                    }
                }
            }
        }

        /// <summary>
        /// Nothing is stored for a null hash or one with no hash available. The name mapping is
        /// refreshed only when a real name is given.
        /// </summary>
        public static void SetTempFileHashCode(string tempFileFullName, FileHashCode hashCode, string realFileFullName) {
            if (null == hashCode || !hashCode.IsFileHashAvailable()) {
                return;
            }

            PersistentEwsState.TempFileDataState.AddOrUpdate(tempFileFullName.ToLower(), hashCode);
            if (!string.IsNullOrEmpty(realFileFullName)) {
                TempFileHelper.SetRealNameForTempFile(realFileFullName, tempFileFullName);
            }
        }

        public static void SetTempFileAttribute(string tempFileFullName, SyncedFileAttributes fileAttribute, string realFileFullName) {
            if (null == fileAttribute) {
                return;
            }

            // Attributes share the same persistent entry key as the hash, which is the lowercased
            // temp name.
            PersistentEwsState.TempFileDataState.AddOrUpdate(tempFileFullName.ToLower(), fileAttribute);
            if (!string.IsNullOrEmpty(realFileFullName)) {
                TempFileHelper.SetRealNameForTempFile(realFileFullName, tempFileFullName);
            }
        }

        /// <summary>
        /// Returns null when the real name has no mapping. Otherwise the result comes from the
        /// persistent state, using the newest temp name mapped to it.
        /// </summary>
        public static FileHashCode GetHashCodeCorrespondingToRealFile(string realFileFullName) {
            string tempFileName = null;
            lock (TempFileHelper._tempFileLookUpByRealFileNameSyncLock) {
                if (TempFileHelper._tempFileLookUpByRealFileName.ContainsKey(realFileFullName.ToLower())) {
                    tempFileName = TempFileHelper._tempFileLookUpByRealFileName[realFileFullName.ToLower()].ToLower();
                }
            }

            if (null == tempFileName) {
                return null;
            }

            return PersistentEwsState.TempFileDataState.GetHash(tempFileName);
        }

        public static SyncedFileAttributes GetAttributeCorrespondingToRealFile(string realFileFullName) {
            string tempFileName = null;
            lock (TempFileHelper._tempFileLookUpByRealFileNameSyncLock) {
                if (TempFileHelper._tempFileLookUpByRealFileName.ContainsKey(realFileFullName.ToLower())) {
                    tempFileName = TempFileHelper._tempFileLookUpByRealFileName[realFileFullName.ToLower()].ToLower();
                }
            }

            if (null == tempFileName) {
                return null;
            }

            return PersistentEwsState.TempFileDataState.GetAttribute(tempFileName);
        }

        public static FileHashCode GetTempFileHashCode(string tempFileFullName) {
            return PersistentEwsState.TempFileDataState.GetHash(tempFileFullName.ToLower());
        }

        /// <summary>
        /// Paths waiting for deletion. QueueDeleteTempFile and RunQueuedFileDeletes share this
        /// queue under one lock.
        /// </summary>
        private static Queue<string> _queuedFileDeletes = new Queue<string>();
        private static object _queuedFileDeletesSyncLock = new object();

        /// <summary>
        /// Blocks the calling thread. It polls every 500 ms until FileTimestampFixer is idle, then
        /// fixes timestamps in the whole folder tree, waits 300,000 ms, and only then drains the
        /// queue.
        /// </summary>
        public static void RunQueuedFileDeletes(string localFolderPath) {
            DebugWriter.MarkMethodEntry("filesync");

            // First let all files with creation timestamps to be fixed.
            while (FileTimestampFixer.HasPendingWorkOrIsCurrentlyWorking()) {
                Thread.Sleep(500);
            }

            // Fix files with invalid time stamps. We do not want to be deleting temp files too soon.
            TempFileHelper.FixFilesWithInvalidTimeStamp(localFolderPath);

            // Sleep for five minutes so that we can show visible files to users in the UI.
            Thread.Sleep(1000 * 60 * 5);

            // Files could be added to the queue during the 5 minutes delay.
            string tempFile;
            try {
                // The whole drain holds the queue lock, so QueueDeleteTempFile callers wait until
                // it ends. A failure on one file is logged and the loop moves on. That file is
                // already dequeued, and if Delete threw, its persistent entry stays.
                lock (_queuedFileDeletesSyncLock) {
                    while (_queuedFileDeletes.Count > 0) {
                        try {
                            tempFile = _queuedFileDeletes.Dequeue();
                            if (File.Exists(tempFile)) {
                                File.Delete(tempFile);
                                JallavikWinServicePerfCounters.Default.IncrementTotalTempFilesDeleted();
                                DebugWriter.WriteLine("filesync", string.Format("Deleted temp file: {0}", tempFile));
                            }

                            // Runs even when the file was already gone, so stale persistent
                            // entries are still cleared.
                            PersistentEwsState.TempFileDataState.Remove(tempFile.ToLower());
                        }
                        catch (Exception ex) {
                            // Not a big deal. Will show up next time EWS runs.
                            ConsoleWriter.WriteLine(ex.ToString());
                        }
                    }
                }
            }
            catch (Exception ex) {
                ConsoleWriter.WriteLine(ex.ToString());
            }
        }

        /// <summary>
        /// Scans every file under the folder recursively. The two counters are shared by ref across
        /// all calls and logged at the end. A missing folder makes GetFiles throw, which skips the
        /// whole scan.
        /// </summary>
        private static void FixFilesWithInvalidTimeStamp(string localFolderPath) {
            try {
                ConsoleWriter.WriteLine("startup", string.Format("Analyzing files within folder: '{0}'", localFolderPath));
                FileInfo[] scopedFileList = (new DirectoryInfo(localFolderPath)).GetFiles("*.*", SearchOption.AllDirectories);
                int filesWithInvalidCreationTimeFixed = 0;
                int filesWithInvalidLastWriteTimeFixed = 0;

                for (int i = 0; i < scopedFileList.Length; i++) {
                    FileTimestampFixer.FixFileWithInvalidTimeStamp(
                        scopedFileList[i],
                        System.Net.Dns.GetHostName(),
                        ref filesWithInvalidCreationTimeFixed,
                        ref filesWithInvalidLastWriteTimeFixed);
                }

                ConsoleWriter.WriteLine("startup", string.Format(@"Fixed Creation Time for '{0}' files and Last Write Time for '{1}' files.",
                    filesWithInvalidCreationTimeFixed, filesWithInvalidLastWriteTimeFixed));
            }
            catch (System.Exception ex) {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// The forward map goes from real name to newest temp name, and the reverse map from temp
        /// name to real name. Each has its own lock.
        /// </summary>
        private static Dictionary<string, string> _tempFileLookUpByRealFileName = new Dictionary<string, string>();
        private static object _tempFileLookUpByRealFileNameSyncLock = new object();

        private static Dictionary<string, string> _realFileLookUpByTempFileName = new Dictionary<string, string>();
        private static object _realFileLookUpByTempFileNameSyncLock = new object();

        /// <summary>
        /// Queues the file first, then removes its mappings. For example, if real file A was mapped
        /// to t1 and then to t2, queuing t1 removes only t1's reverse entry, and A still resolves
        /// to t2.
        /// </summary>
        public static void QueueDeleteTempFile(string fullFileName) {
            lock (_queuedFileDeletesSyncLock) {
                TempFileHelper._queuedFileDeletes.Enqueue(fullFileName);
            }

            // Remove from file lookups.
            lock (_realFileLookUpByTempFileNameSyncLock) {
                if (TempFileHelper._realFileLookUpByTempFileName.ContainsKey(fullFileName.ToLower())) {
                    string realFileName = TempFileHelper._realFileLookUpByTempFileName[fullFileName.ToLower()];
                    lock (_tempFileLookUpByRealFileNameSyncLock) {
                        // The reverse entry is removed only when the forward entry still exists, and the
                        // forward entry only when it points to this temp file. Otherwise the reverse entry stays in place.
                        if (TempFileHelper._tempFileLookUpByRealFileName.ContainsKey(realFileName.ToLower())) {
                            if (TempFileHelper._tempFileLookUpByRealFileName[realFileName.ToLower()] == fullFileName.ToLower()) {
                                TempFileHelper._tempFileLookUpByRealFileName.Remove(realFileName.ToLower());
                            }
                            TempFileHelper._realFileLookUpByTempFileName.Remove(fullFileName.ToLower());
                        }
                    }
                }
            }
        }
    }
}
