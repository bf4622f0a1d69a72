/*
 * Keeps a persisted queue of synced files whose timestamps must be re-applied, then writes the
 * queued creation, last-write and last-access times onto the files on disk.
 * QueueTimeStampFixProcessing adds an entry stamped with the current UTC time and saves the queue
 * at once. FixTimeStampsForSyncedFiles takes up to five entries per call, leaves any queued less
 * than five seconds ago, applies times through the three Set...TimeUtc helpers, then removes the
 * handled entries and saves again. The folder of each file seen is remembered in a static list.
 * Once the queue is empty, those folders and all their subfolders are scanned, and files whose
 * creation or last-write time falls on or before the 1947 cutoff get a best-known replacement.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Jallavik.Sync.Framework;
using System.Net;

namespace Jallavik.FileSync.Common
{
    public static class FileTimestampFixer
    {
        /// <summary>
        /// Set for the duration of FixTimeStampsForSyncedFiles and cleared in its finally block; a
        /// call that finds it set returns at once without touching the queue.
        /// </summary>
        private static bool _currentlyRunningFixTimeStampsForSyncedFiles = false;
        /// <summary>
        /// Lower-cased paths of existing folders that held queued files; filled by
        /// FixTimeStampsForSyncedFiles and consumed, then cleared, by FixFilesWithInvalidTimeStamp.
        /// </summary>
        private static List<string> _processedFileFolderPaths = new List<string>(); 

        /// <summary>
        /// A null attribute set, or a file not on disk, is ignored. Any exception while adding or
        /// saving is written to the console rather than thrown, so callers never see a failure.
        /// </summary>
        public static void QueueTimeStampFixProcessing(IFileAttributes attribute)
        {
            try
            {
                if (attribute == null ||
                    !File.Exists(attribute.FullFileName))
                {
                    return;
                }

                // The UTC time stored here is what the five-second hold in
                // FixTimeStampsForSyncedFiles measures from.
                PersistentEwsState.TimeStampFixState.Add(attribute, DateTime.UtcNow);
                PersistentEwsState.SaveFileSyncTimeStampFixState();
            }
            catch (Exception ex)
            { 
                ConsoleWriter.WriteLine(ex);
            }
        }

        public static bool HasPendingWorkOrIsCurrentlyWorking()
        {
            return (HasPendingWork() || CurrentlyRunningFixTimeStampsForSyncedFiles());
        }

        public static bool HasPendingWork()
        {
            return (PersistentEwsState.TimeStampFixState.Count() > 0);
        }
        
        public static bool CurrentlyRunningFixTimeStampsForSyncedFiles()
        {
            return _currentlyRunningFixTimeStampsForSyncedFiles;
        }

        /// <summary>
        /// Processes one batch: handled entries and entries whose file is gone are collected in
        /// processed and removed together after the loop. Entries still inside the five-second hold
        /// stay queued for a later call. An exception from one file is logged and leaves that entry
        /// queued.
        /// </summary>
        public static void FixTimeStampsForSyncedFiles()
        {
            if (_currentlyRunningFixTimeStampsForSyncedFiles)
            {
                return;
            }

            try
            {
                if (PersistentEwsState.TimeStampFixState.Count() < 1)
                {
                    DebugWriter.WriteLine(Categories.FileSync, "No files to process.");
                    return;
                }

                _currentlyRunningFixTimeStampsForSyncedFiles = true;

                // At most five entries per call, so a larger queue is drained over several calls.
                List<KeyValuePair<IFileAttributes, DateTime>> states = PersistentEwsState.TimeStampFixState.Get(5);

                DebugWriter.WriteLine(Categories.FileSync, String.Format("{0} files to process.", states.Count));

                string fullPath;

                List<IFileAttributes> processed = new List<IFileAttributes>();

                foreach (KeyValuePair<IFileAttributes, DateTime> state in states)
                {
                    fullPath = Path.GetDirectoryName(state.Key.FullFileName);

                    // Stored lower-cased so the same folder seen in different letter case is
                    // recorded once. The folder is recorded even if the file is skipped below.
                    if (Directory.Exists(fullPath) && !_processedFileFolderPaths.Contains(fullPath.ToLower()))
                    {
                        _processedFileFolderPaths.Add(fullPath.ToLower());    
                    }

                    // A missing file is skipped and removed from the queue, since there is no
                    // file left to fix.
                    if (!File.Exists(state.Key.FullFileName))
                    {
                        DebugWriter.WriteLine(Categories.FileSync, String.Format("Skipping non-existent file: {0}", state.Key.FullFileName));
                        processed.Add(state.Key);
                        continue;
                    }

                    // Example: an entry queued at 10:00:00 UTC and reached at 10:00:03 has 3
                    // seconds elapsed, so it stays in the queue; reached at 10:00:06 it is
                    // processed.
                    TimeSpan elapsedTime = DateTime.UtcNow - state.Value;

                    if (elapsedTime.TotalSeconds < 5)
                    {
                        DebugWriter.WriteLine(Categories.FileSync, String.Format("Skipping file (within 5 second boundary): {0}", state.Key.FullFileName));
                        continue;
                    }
                    
                    try
                    {
                        FileInfo fileInfo = new FileInfo(state.Key.FullFileName);
                        
                        // On failure each helper sleeps 10 seconds and retries, up to six attempts
                        // and 50 seconds of sleeping per timestamp, so one locked file can hold
                        // this loop for minutes.
                        SetCreationTimeUtc(state.Key, fileInfo);
                        SetLastWriteTimeUtc(state.Key, fileInfo);
                        SetLastAccessTimeUtc(state.Key, fileInfo);

                        // Added even when a helper gave up after its retries, because the helpers
                        // log instead of throwing, so such an entry is not retried.
                        processed.Add(state.Key);
                    }
                    catch (Exception ex)
                    { 
                        ConsoleWriter.WriteLine(ex);
                    }
                }

                if (processed.Count > 0)
                {
                    DebugWriter.WriteLine(Categories.FileSync, String.Format("{0} total rows originally.", PersistentEwsState.TimeStampFixState.Count()));

                    // Each removal has its own try so one failure does not keep the rest in the
                    // queue.
                    try
                    {
                        foreach (IFileAttributes attribute in processed)
                        {
                            try
                            {
                                PersistentEwsState.TimeStampFixState.Remove(attribute);
                            }
                            catch (Exception ex)
                            { 
                                ConsoleWriter.WriteLine(ex);
                            }
                        }
                    }
                    finally
                    {
                        // Saving in finally persists whichever removals succeeded even if the loop
                        // throws.
                        PersistentEwsState.SaveFileSyncTimeStampFixState();    
                    }
                    
                    DebugWriter.WriteLine(Categories.FileSync, String.Format("{0} total rows after processing.", PersistentEwsState.TimeStampFixState.Count()));
                }

                // Called after every batch, but it returns early until the queue has been emptied.
                FixFilesWithInvalidTimeStamp();
            }
            finally
            {
                _currentlyRunningFixTimeStampsForSyncedFiles = false;
            }
        }

        /// <summary>
        /// Runs only when the queue is empty and Safe.List accepts the folder list. The search is
        /// recursive, so subfolders of each recorded folder are included. The finally clears the
        /// folder list whether or not the scan throws, so the folders are not scanned again until
        /// new files are processed there.
        /// </summary>
        private static void FixFilesWithInvalidTimeStamp()
        {
            if (HasPendingWork())
            {
                return;
            }

            if (!Safe.List(_processedFileFolderPaths))
            {
                return;
            }

            try
            {
                DebugWriter.WriteLine(Categories.FileSync, String.Format("Going to process files in same folders ({0}) as processed files which have no valid timestamp.", _processedFileFolderPaths.Count), OutputLevel.L1_Critical);
                // Removes repeated paths before scanning.
                _processedFileFolderPaths = _processedFileFolderPaths.Select(p => p).Distinct().ToList();
                List<FileInfo> filesWithInvalidTimeStamp = new List<FileInfo>();

                for (int i = 0; i < _processedFileFolderPaths.Count; i++)
                {
                    if (!System.IO.Directory.Exists(_processedFileFolderPaths[i]))
                    {
                        continue;
                    }

                    DirectoryInfo directoryInfo = new DirectoryInfo(_processedFileFolderPaths[i]);

                    FileInfo[] allFiles = directoryInfo.GetFiles("*.*", SearchOption.AllDirectories);

                    if (!Safe.List(allFiles))
                    {
                        continue;
                    }

                    filesWithInvalidTimeStamp.AddRange(allFiles);
                }

                filesWithInvalidTimeStamp = filesWithInvalidTimeStamp.Select(p => p).Distinct().ToList();

                DebugWriter.WriteLine(Categories.FileSync, String.Format("{0} files to process.", filesWithInvalidTimeStamp.Count));

                int creationTimeFixedFilesCount = 0;
                int lastWriteTimeFixedFilesCount = 0;
                
                for (int i = 0; i < filesWithInvalidTimeStamp.Count; i++)
                {
                    // This machine's host name is passed as the source server name for the
                    // hash-cache lookup.
                    FixFileWithInvalidTimeStamp(filesWithInvalidTimeStamp[i], Dns.GetHostName(), ref creationTimeFixedFilesCount, ref lastWriteTimeFixedFilesCount);
                }

                ConsoleWriter.WriteLine(Categories.StartUp, String.Format("Fixed Creation Time for '{0}' files and Last Write Time for '{1}' files.", creationTimeFixedFilesCount, lastWriteTimeFixedFilesCount));
            }
            finally
            {
                _processedFileFolderPaths.Clear();
                DebugWriter.WriteLine(Categories.FileSync, "Cleared _processedFileFolderPaths.", OutputLevel.L1_Critical);
            }
        }

        /// <summary>
        /// Example: 31 Dec 1946 counts as invalid and 2 Jan 1947 does not; DateTime.MinValue is
        /// also invalid.
        /// </summary>
        public static bool IsInvalidDate(DateTime time)
        {
            return (time == DateTime.MinValue || (time <= DateTime.Parse("1/1/1947")));
        }

        /// <summary>
        /// Acts only when the creation or last-write time is invalid. A FileHashCode is sought from
        /// TempFileHelper, then from the hash cache. The candidate time starts at now (UTC), is
        /// replaced by the file's own last-access time if valid, then by the hash code's
        /// last-access time if valid. Each invalid field may instead take the matching hash time.
        /// Each field set bumps its counter; errors are logged and not thrown.
        /// </summary>
        public static void FixFileWithInvalidTimeStamp(FileInfo file, string sourceServerName, ref int creationTimeFixedFilesCount, ref int lastWriteTimeFixedFilesCount)
        {
            try
            {
                if (!(IsInvalidDate(file.CreationTime) ||
                    IsInvalidDate(file.LastWriteTime)))
                {
                    return;
                }

                DebugWriter.WriteLine(Categories.FileSync, String.Format("Invalid CreationTime or LastWriteTime detected for: '{0}'", file.FullName), OutputLevel.L1_Critical);

                FileHashCode hashCode = TempFileHelper.GetHashCodeCorrespondingToRealFile(file.FullName);

                if (hashCode == null)
                {
                    DebugWriter.WriteLine(Categories.FileSync, String.Format("hashCode from TempFileHelper is NULL for: '{0}'", file.FullName), OutputLevel.L1_Critical);

                    // fileHash and the version are passed by reference only to make the call; only
                    // hashCode is read afterwards.
                    byte[] fileHash = null;

                    uint cachedFileLowerBoundaryVersion = 0;

                    if (FileHashHelper.GetFileHashFromCache(file.FullName, ref fileHash, ref cachedFileLowerBoundaryVersion, ref hashCode, sourceServerName))
                    {
                        if (hashCode == null)
                        {
                            DebugWriter.WriteLine(new[] { Categories.Warning, Categories.FileSync }, String.Format("hashCode from Cache is NULL for: '{0}'", file.FullName), OutputLevel.L1_Critical);
                        }
                    }
                }

                DateTime setToDate = DateTime.UtcNow;

                DebugWriter.WriteLine(Categories.FileSync, String.Format("Default set time is from current time (least accurate) for: '{0}'", file.FullName), OutputLevel.L1_Critical);

                if (!IsInvalidDate(file.LastAccessTimeUtc))
                {
                    setToDate = file.LastAccessTimeUtc;
                    DebugWriter.WriteLine(Categories.FileSync, String.Format("set time is from file's LastAccessTimeUtc (3rd most accurate) for: '{0}'", file.FullName), OutputLevel.L1_Critical);
                }
                
                if (hashCode != null && !IsInvalidDate(hashCode.LastAccessTimeUtc))
                {
                    setToDate = hashCode.LastAccessTimeUtc;
                    DebugWriter.WriteLine(Categories.FileSync, String.Format("set time is from hash code LastAccessTimeUtc (2nd most accurate) for: '{0}'", file.FullName), OutputLevel.L1_Critical);
                }

                // setToDate is shared, so if the hash creation time replaces it here and the hash
                // has no valid last-write time, that creation time is also written as the
                // last-write time below.
                if (IsInvalidDate(file.CreationTime))
                {
                    if (hashCode != null && !IsInvalidDate(hashCode.CreationTimeUtc))
                    {
                        setToDate = hashCode.CreationTimeUtc;
                        DebugWriter.WriteLine(Categories.FileSync, String.Format("set time is from hash code CreationTimeUtc (most accurate) for: '{0}'", file.FullName), OutputLevel.L1_Critical);
                    }
                    
                    File.SetCreationTimeUtc(file.FullName, setToDate);
                    
                    creationTimeFixedFilesCount++;
                }

                if (IsInvalidDate(file.LastWriteTime))
                {
                    if (hashCode != null && !IsInvalidDate(hashCode.LastWriteTimeUtc))
                    {
                        setToDate = hashCode.LastWriteTimeUtc;
                        DebugWriter.WriteLine(Categories.FileSync, String.Format("set time is from hash code LastWriteTimeUtc (most accurate) for: '{0}'", file.FullName), OutputLevel.L1_Critical);
                    }

                    File.SetLastWriteTimeUtc(file.FullName, setToDate);
                    
                    lastWriteTimeFixedFilesCount++;
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(Categories.Error, String.Format("Error processing file: {0}", file.FullName));
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Writes the queued last-access time only when the conditions above hold; otherwise the
        /// file is left unchanged and no error is raised.
        /// </summary>
        private static void SetLastAccessTimeUtc(IFileAttributes attribute, FileInfo info, int retryCount = 0)
        {
              // A MinValue source time means there is nothing to apply. The file's time is
              // overwritten only when it is MinValue or more than 15 minutes old, with both
              // sides of the comparison in UTC.
              if (attribute.LastAccessTimeUtc != DateTime.MinValue)
                {
                    // Example: at 10:00 UTC a file last accessed at 09:50 is left alone, while one
                    // last accessed at 09:40 is overwritten.
                    if (
                        info.LastAccessTimeUtc == DateTime.MinValue
                        ||
                        info.LastAccessTimeUtc < DateTime.UtcNow.AddMinutes(-15)
                        )
                    {
                      try
                    {
                        // When the config option is on, the ReadOnly flag is cleared before the
                        // write and put back afterwards only if it was set.
                        bool fileWasReadOnly = false;

                        if (CommonConfig.MakeReadOnlyFileWriteableBeforeApplyingTimeStamp())
                        {
                            fileWasReadOnly = EnsureFileWriteable(info);
                        }

                        File.SetLastAccessTimeUtc(attribute.FullFileName, attribute.LastAccessTimeUtc);

                        DebugWriter.WriteLine(Categories.FileSync, String.Format("SetLastAccessTimeUtc to '{0}' for file '{1}'", attribute.LastAccessTimeUtc, attribute.FullFileName), OutputLevel.L2_Low);

                        if (CommonConfig.MakeReadOnlyFileWriteableBeforeApplyingTimeStamp())
                        {
                            ResetFileAttributeIfNecessary(info, fileWasReadOnly);    
                        }
                    }
                    catch (Exception ex)
                    {
                        // Retries recurse with retryCount + 1, so attempts run for counts 0 to 5
                        // with a 10-second sleep after each of the first five failures; the sixth
                        // failure is logged.
                        if (retryCount >= 5)
                        {
                            ConsoleWriter.WriteLine(ex);
                        }
                        else
                        {
                            Thread.Sleep(10000);
                            SetLastAccessTimeUtc(attribute, info, (retryCount+1));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same rules as SetLastAccessTimeUtc, applied to the last-write time: a MinValue source is
        /// ignored, the 15-minute check, read-only handling and up to six attempts.
        /// </summary>
        private static void SetLastWriteTimeUtc(IFileAttributes attribute, FileInfo info, int retryCount = 0)
        {
            if (attribute.LastWriteTimeUtc != DateTime.MinValue)
            {
                if (info.LastWriteTimeUtc == DateTime.MinValue
                    ||
                    info.LastWriteTimeUtc < DateTime.UtcNow.AddMinutes(-15)
                    )
                {
                    try
                    {
                        bool fileWasReadOnly = false;

                        if (CommonConfig.MakeReadOnlyFileWriteableBeforeApplyingTimeStamp())
                        {
                            fileWasReadOnly = EnsureFileWriteable(info);
                        }

                        File.SetLastWriteTimeUtc(attribute.FullFileName, attribute.LastWriteTimeUtc);

                        DebugWriter.WriteLine(Categories.FileSync, String.Format("SetLastWriteTimeUtc to '{0}' for file '{1}'", attribute.LastWriteTimeUtc, attribute.FullFileName), OutputLevel.L2_Low);

                        if (CommonConfig.MakeReadOnlyFileWriteableBeforeApplyingTimeStamp())
                        {
                            ResetFileAttributeIfNecessary(info, fileWasReadOnly);    
                        }
                    }
                    catch (Exception ex)
                    {
                        if (retryCount >= 5)
                        {
                            ConsoleWriter.WriteLine(ex);
                        }
                        else
                        {
                            Thread.Sleep(10000);
                            SetLastWriteTimeUtc(attribute, info, (retryCount + 1));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same rules as SetLastAccessTimeUtc, applied to the creation time.
        /// </summary>
        private static void SetCreationTimeUtc(IFileAttributes attribute, FileInfo info, int retryCount = 0)
        {
            if (attribute.CreationTimeUtc != DateTime.MinValue)
            {
                if (info.CreationTimeUtc == DateTime.MinValue
                    ||
                    info.CreationTimeUtc < DateTime.UtcNow.AddMinutes(-15)
                    )
                {
                    try
                    {
                        bool fileWasReadOnly = false;

                        if (CommonConfig.MakeReadOnlyFileWriteableBeforeApplyingTimeStamp())
                        {
                            fileWasReadOnly = EnsureFileWriteable(info);
                        }

                        File.SetCreationTimeUtc(attribute.FullFileName, attribute.CreationTimeUtc);

                        DebugWriter.WriteLine(Categories.FileSync, String.Format("SetCreationTimeUtc to '{0}' for file '{1}'", attribute.CreationTimeUtc, attribute.FullFileName), OutputLevel.L2_Low);

                        if (CommonConfig.MakeReadOnlyFileWriteableBeforeApplyingTimeStamp())
                        {
                            ResetFileAttributeIfNecessary(info, fileWasReadOnly);    
                        }
                    }
                    catch (Exception ex)
                    {
                        if (retryCount >= 5)
                        {
                            ConsoleWriter.WriteLine(ex);
                        }
                        else
                        {
                            Thread.Sleep(10000);
                            SetCreationTimeUtc(attribute, info, (retryCount + 1));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Restores ReadOnly only when EnsureFileWriteable reported it was set, keeping the other
        /// attribute flags.
        /// </summary>
        private static void ResetFileAttributeIfNecessary(FileInfo info, bool fileWasReadOnly)
        {
            if (fileWasReadOnly)
            {
                File.SetAttributes(info.FullName, info.Attributes | FileAttributes.ReadOnly);
            }
        }

        /// <summary>
        /// Returns whether ReadOnly was set so the caller can restore it after writing the
        /// timestamp.
        /// </summary>
        private static bool EnsureFileWriteable(FileInfo info)
        {
            bool fileWasInitiallyReadOnly = false;

            // This tests the ReadOnly flag alone, so a file with ReadOnly plus other flags is
            // also made writable.
            if ((info.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
            {
                fileWasInitiallyReadOnly = true;
                File.SetAttributes(info.FullName, info.Attributes & ~FileAttributes.ReadOnly);
            }

            return fileWasInitiallyReadOnly;
        }
    }
}
