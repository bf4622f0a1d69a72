/*
 * Watches each configured site folder, and its asset library folder when one exists, for created,
 * changed and renamed files, and carries over hash codes or attributes that TempFileHelper matches
 * to the event path. CreateSiteIndexingFileWatchers builds the watchers, subscribes to
 * TempFileState removal events, and starts a long-running task that waits for FileTimestampFixer
 * to go idle and then runs every file under each site through it. Each matched hash code or
 * attribute is renamed to the event path in lower case, queued for timestamp fixing and recorded
 * in SiteFileWatcherManagerState so it is applied only once. TempFileState removal events clear
 * those records again. When configuration enables it, created files with ".1." or ".2." in their
 * path are deleted after a delay if the same path without those markers has a match.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Jallavik.FileSync.Common;
using DataConfiguration = Jallavik.FileSync.Common.DataConfiguration;

/*
    Summary:
        This class is used to watch file change event for websites.
        It is used for timestamp indexing and for removal of .1. files.
*/
namespace Jallavik.WindowsServices.Core
{
    internal class SiteFileWatcherManager
    {
        /// <summary>
        /// Holds every watcher made by CreateFileSystemWatcher so Dispose can stop and release
        /// them; its count also decides whether the removal handlers get attached and detached.
        /// </summary>
        private static List<FileSystemWatcher> _siteFileIndexingWatchers = new List<FileSystemWatcher>();

        internal static void Dispose()
        {
            // An empty list means CreateSiteIndexingFileWatchers attached no handlers, so there is
            // nothing to detach or release.
            if (_siteFileIndexingWatchers.Count == 0) return;
            TempFileState.AfterTempFileHashStateRowRemovalEvent -= TempFileState_AfterTempFileHashStateRowRemovalEvent;
            TempFileState.AfterTempFileAttributeStateRowRemovalEvent -= TempFileState_AfterTempFileAttributeStateRowRemovalEvent;
            foreach (FileSystemWatcher watcher in _siteFileIndexingWatchers)
            {
                // Raising is turned off before disposal so no new handler call starts on a watcher
                // being released.
                watcher.EnableRaisingEvents = false;
                watcher.Dispose();
            }
        }

        /// <summary>
        /// A site whose path is empty or missing on disk gets only a startup log line and no
        /// watcher; the timestamp pass still receives the full list and filters those sites out
        /// again itself.
        /// </summary>
        internal static void CreateSiteIndexingFileWatchers(List<DataConfiguration.SiteInformation> siteInfos)
        {
            for (int i = 0; i < siteInfos.Count; i++)
            {
                var siteInfo = siteInfos[i];
                if (!String.IsNullOrEmpty(siteInfo.SitePhysicalPath) && Directory.Exists(siteInfo.SitePhysicalPath))
                {
                    CreateIndexingFileWatcher(siteInfo);
                }
                else
                {
                    ConsoleWriter.WriteLine("startup", "CreateIndexingFileWatcher> SitePhysicalPath is NULL or EMPTY or does NOT exist on disk.");
                }
            }
            // Handlers are attached only when at least one watcher exists, which matches the count
            // check in Dispose.
            if (_siteFileIndexingWatchers.Count > 0)
            {
                TempFileState.AfterTempFileHashStateRowRemovalEvent += TempFileState_AfterTempFileHashStateRowRemovalEvent;
                TempFileState.AfterTempFileAttributeStateRowRemovalEvent += TempFileState_AfterTempFileAttributeStateRowRemovalEvent;
            }
            // The scan runs on a LongRunning task, so this method returns without waiting for it,
            // and the scan can overlap with events the new watchers are already raising.
            Task.Factory.StartNew(() => EnsureAllFilesHaveTimeStamp(siteInfos), TaskCreationOptions.LongRunning);
        }

        /// <summary>
        /// Runs every file under each valid site folder, including subfolders, through
        /// FixFileWithInvalidTimeStamp with this machine's host name, then logs two per-site counts
        /// that the fixer updates through ref.
        /// </summary>
        private static void EnsureAllFilesHaveTimeStamp(List<DataConfiguration.SiteInformation> siteInfos)
        {
            DebugWriter.MarkMethodEntry("filesync");

            // wait till the time stamp fixer has completed any ongoing processing
            if (FileTimestampFixer.HasPendingWorkOrIsCurrentlyWorking())
            {
                DebugWriter.WriteLine("filesync", "Will wait for FileTimestampFixer to finish work...");
                // Polls once per second until the fixer has no queued or running work; there is no
                // timeout, so this task waits as long as the fixer stays busy.
                while (FileTimestampFixer.HasPendingWorkOrIsCurrentlyWorking())
                {
                    Thread.Sleep(1000);
                }
            }

            // A single try covers all sites, so an exception from GetFiles or from the fixer is
            // logged and ends the scan for that site and every site after it.
            try
            {
                // fix all file timestamps within site folder
                for (int i = 0; i < siteInfos.Count; i++)
                {
                    var siteInfo = siteInfos[i];
                    if (!String.IsNullOrEmpty(siteInfo.SitePhysicalPath) && Directory.Exists(siteInfo.SitePhysicalPath))
                    {
                        ConsoleWriter.WriteLine("startup", String.Format("Analyzing files within site: '{0}'", siteInfo.SitePhysicalPath));
                        // GetFiles builds the whole file list for the tree in memory before the
                        // first file is processed.
                        FileInfo[] files = new DirectoryInfo(siteInfo.SitePhysicalPath).GetFiles("*.*", SearchOption.AllDirectories);
                        // The counters restart at zero for each site; if the fixer reports 3
                        // creation fixes and 1 last-write fix, the log line shows 3 and 1.
                        int actualFixedContentCreationTimesNeeded = 0;
                        int actualFixedContentLastWriteTimesNeeded = 0;
                        for (int j = 0; j < files.Length; j++)
                        {
                            // The host name is looked up again for each file.
                            FileTimestampFixer.FixFileWithInvalidTimeStamp(files[j]
                                , System.Net.Dns.GetHostName()
                                , ref actualFixedContentCreationTimesNeeded
                                , ref actualFixedContentLastWriteTimesNeeded);
                        }
                        ConsoleWriter.WriteLine("startup", String.Format("Fixed Creation Time for '{0}' files and Last Write Time for '{1}' files in site: '{2}'"
                            , actualFixedContentCreationTimesNeeded
                            , actualFixedContentLastWriteTimesNeeded
                            , siteInfo.SitePhysicalPath));
                    }
                    else
                    {
                        ConsoleWriter.WriteLine("startup", "SitePhysicalPath is NULL or EMPTY or does NOT exist on disk.");
                    }
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Called after TempFileState removes an attribute row; usage records whose FullFileName
        /// matches the path, ignoring case, are dropped so they no longer count as already set.
        /// </summary>
        static void TempFileState_AfterTempFileAttributeStateRowRemovalEvent(string fullFileName)
        {
            if (String.IsNullOrEmpty(fullFileName)) return;
            SiteFileWatcherManagerState.RemoveMatchingFileAttributes(fullFileName);
        }

        /// <summary>
        /// The hash-code counterpart of the handler above: it drops the hash usage records whose
        /// FullFileName matches the removed row's path.
        /// </summary>
        static void TempFileState_AfterTempFileHashStateRowRemovalEvent(string fullFileName)
        {
            if (String.IsNullOrEmpty(fullFileName)) return;
            SiteFileWatcherManagerState.RemoveMatchingHashCodes(fullFileName);
        }

        /// <summary>
        /// Paths are lower-cased and stripped of trailing backslashes before watching. The asset
        /// library folder gets its own watcher only when it is set and exists, and the startup log
        /// line is written either way.
        /// </summary>
        private static void CreateIndexingFileWatcher(DataConfiguration.SiteInformation siteInfo)
        {
            // create a file watcher for site folder
            CreateFileSystemWatcher(siteInfo.SitePhysicalPath.ToLower().TrimEnd('\\'));
            // create a file watcher for asset library path
            if (!String.IsNullOrEmpty(siteInfo.AssetLibraryPath) && Directory.Exists(siteInfo.AssetLibraryPath))
            {
                CreateFileSystemWatcher(siteInfo.AssetLibraryPath.ToLower().TrimEnd('\\'));
            }
            ConsoleWriter.WriteLine("startup", String.Format("Started File Hash Indexing File Watcher for site: {0}", siteInfo.SitePhysicalPath));
        }

        /// <summary>
        /// Watches name, directory name, size and last-write changes in all subfolders. Only
        /// Created, Changed and Renamed are wired, so deletions raise nothing here. Handlers can
        /// run on thread-pool threads at the same time, and the usage state they share is
        /// lock-guarded.
        /// </summary>
        private static void CreateFileSystemWatcher(string folderPath)
        {
            var fileWatcher = new FileSystemWatcher(folderPath);
            fileWatcher.NotifyFilter = NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.Size | NotifyFilters.LastWrite;
            fileWatcher.Filter = "*.*";
            fileWatcher.IncludeSubdirectories = true;
            fileWatcher.Created += watcher_Created;
            fileWatcher.Changed += watcher_Changed;
            fileWatcher.Renamed += watcher_Renamed;
            // Raising starts before the watcher is added to the list, so events can arrive right
            // away.
            fileWatcher.EnableRaisingEvents = true;
            _siteFileIndexingWatchers.Add(fileWatcher);
        }

        /// <summary>
        /// Looks up the record by the old path and, on a match, rewrites it to the new path in
        /// lower case, so a hash code or attribute recorded for the previous name follows the file
        /// to its new name.
        /// </summary>
        private static void watcher_Renamed(object sender, RenamedEventArgs e)
        {
            if (String.IsNullOrEmpty(e.OldFullPath)) return;
            var correspondingFile = TempFileHelper.GetHashCodeCorrespondingToRealFile(e.OldFullPath);
            if (correspondingFile != null)
            {
                // A record that was already applied once is skipped before any change, so it is
                // neither renamed nor queued again.
                if (SiteFileWatcherManagerState.AlreadySetOnce(correspondingFile))
                {
                    DebugWriter.WriteLine("filesync", "HashCode already set once. Skipping...");
                    return;
                }
                // The path is rewritten before queueing and before the storage lookup, so both use
                // the new lower-cased name even if the method returns at the null state check
                // below.
                correspondingFile.FullFileName = e.FullPath.ToLower();
                FileTimestampFixer.QueueTimeStampFixProcessing(correspondingFile);
                // When the new path has no persistent hash state, the record is queued for
                // timestamps but not stored or noted as used, so a later event can process it
                // again.
                if (PersistentFileHashStorage.GetState(correspondingFile.FullFileName) == null) return;
                // GetState is called a second time with the same path, and the record is added to
                // that result with the flag true.
                PersistentFileHashStorage.GetState(correspondingFile.FullFileName).Add(correspondingFile, true);
                SiteFileWatcherManagerState.NoteHashUsage(correspondingFile);
                DebugWriter.WriteLine("filesync", String.Format("Set hash code for '{0}' from that of temp file's corresponding file '{1}' using file watcher"
                    , correspondingFile.FullFileName
                    , e.OldFullPath));
            }
            else
            {
                // Attributes are checked only when no hash code matched the old path.
                var correspondingAttribute = TempFileHelper.GetAttributeCorrespondingToRealFile(e.OldFullPath);
                if (correspondingAttribute != null)
                {
                    if (SiteFileWatcherManagerState.AlreadySetOnce(correspondingAttribute))
                    {
                        DebugWriter.WriteLine("filesync", "Attribute already set once. Skipping...");
                        return;
                    }
                    correspondingAttribute.FullFileName = e.FullPath.ToLower();
                    FileTimestampFixer.QueueTimeStampFixProcessing(correspondingAttribute);
                    // Attributes are noted as used without any storage step, unlike hash codes.
                    SiteFileWatcherManagerState.NoteAttributeUsage(correspondingAttribute);
                    DebugWriter.WriteLine("filesync", String.Format("Set attributes for '{0}' from that of temp file's corresponding file '{1}' using file watcher"
                        , correspondingAttribute.FullFileName
                        , e.OldFullPath));
                }
            }
        }

        /// <summary>
        /// Uses the same steps as the rename handler but keys on the changed path itself. One write
        /// can raise several Changed events; once a record is noted as used, the later events stop
        /// at AlreadySetOnce.
        /// </summary>
        private static void watcher_Changed(object sender, FileSystemEventArgs e)
        {
            var correspondingFile = TempFileHelper.GetHashCodeCorrespondingToRealFile(e.FullPath);
            if (correspondingFile != null)
            {
                if (SiteFileWatcherManagerState.AlreadySetOnce(correspondingFile))
                {
                    DebugWriter.WriteLine("filesync", "HashCode already set once. Skipping...");
                    return;
                }
                correspondingFile.FullFileName = e.FullPath.ToLower();
                FileTimestampFixer.QueueTimeStampFixProcessing(correspondingFile);
                if (PersistentFileHashStorage.GetState(correspondingFile.FullFileName) == null) return;
                PersistentFileHashStorage.GetState(correspondingFile.FullFileName).Add(correspondingFile, true);
                SiteFileWatcherManagerState.NoteHashUsage(correspondingFile);
                DebugWriter.WriteLine("filesync", String.Format("Set hash code for '{0}' from that of temp file's corresponding file '{1}' using file watcher"
                    , correspondingFile.FullFileName
                    , e.FullPath));
            }
            else
            {
                var correspondingAttribute = TempFileHelper.GetAttributeCorrespondingToRealFile(e.FullPath);
                if (correspondingAttribute != null)
                {
                    if (SiteFileWatcherManagerState.AlreadySetOnce(correspondingAttribute))
                    {
                        DebugWriter.WriteLine("filesync", "Attribute already set once. Skipping...");
                        return;
                    }
                    correspondingAttribute.FullFileName = e.FullPath.ToLower();
                    FileTimestampFixer.QueueTimeStampFixProcessing(correspondingAttribute);
                    SiteFileWatcherManagerState.NoteAttributeUsage(correspondingAttribute);
                    DebugWriter.WriteLine("filesync", String.Format("Set attribute for '{0}' from that of temp file's corresponding file '{1}' using file watcher"
                        , correspondingAttribute.FullFileName
                        , e.FullPath));
                }
            }
        }

        /// <summary>
        /// Unlike the other handlers, creation checks hash codes and attributes separately, so one
        /// path can have both applied, and either branch can start the dot-one deletion check.
        /// </summary>
        private static void watcher_Created(object sender, FileSystemEventArgs e)
        {
            var correspondingFile = TempFileHelper.GetHashCodeCorrespondingToRealFile(e.FullPath);
            if (correspondingFile != null)
            {
                // Returning here also skips the attribute check further down for this file.
                if (SiteFileWatcherManagerState.AlreadySetOnce(correspondingFile))
                {
                    DebugWriter.WriteLine("filesync", "HashCode already set once. Skipping...");
                    return;
                }
                correspondingFile.FullFileName = e.FullPath.ToLower();
                FileTimestampFixer.QueueTimeStampFixProcessing(correspondingFile);
                // Without persistent state, the record is queued but not noted as used, as in the
                // other handlers.
                if (PersistentFileHashStorage.GetState(correspondingFile.FullFileName) != null)
                {
                    PersistentFileHashStorage.GetState(correspondingFile.FullFileName).Add(correspondingFile, true);
                    SiteFileWatcherManagerState.NoteHashUsage(correspondingFile);
                    DebugWriter.WriteLine("filesync", String.Format("Set hash code for '{0}' from that of temp file's corresponding file '{1}' using file watcher"
                        , correspondingFile.FullFileName
                        , e.FullPath));
                }
            }
            else if (e.FullPath.IndexOf(".1.") > -1 || e.FullPath.IndexOf(".2.") > -1)
            {
                // A created path that has no hash match and contains ".1." or ".2." anywhere,
                // folder names included, goes to a background check when deletion is enabled; for
                // example "a.1.txt" is tested against "a.txt".
                if (CommonConfig.DeleteDotOneFilesOnCreationBySync())
                {
                    Task.Factory.StartNew(() => DeleteSyncCreatedDotOneFilesUsingHash(e.FullPath), TaskCreationOptions.PreferFairness);
                }
            }
            // The attribute lookup runs whatever the hash branch did, unless that branch returned
            // because the hash was already used.
            var correspondingAttr = TempFileHelper.GetAttributeCorrespondingToRealFile(e.FullPath);
            if (correspondingAttr != null)
            {
                if (SiteFileWatcherManagerState.AlreadySetOnce(correspondingAttr))
                {
                    DebugWriter.WriteLine("filesync", "Attribute already set once. Skipping...");
                    return;
                }
                correspondingAttr.FullFileName = e.FullPath.ToLower();
                FileTimestampFixer.QueueTimeStampFixProcessing(correspondingAttr);
                SiteFileWatcherManagerState.NoteAttributeUsage(correspondingAttr);
                DebugWriter.WriteLine("filesync", String.Format("Set attribute for '{0}' from that of temp file's corresponding file '{1}' using file watcher"
                    , correspondingAttr.FullFileName
                    , e.FullPath));
            }
            else if (e.FullPath.IndexOf(".1.") > -1 || e.FullPath.IndexOf(".2.") > -1)
            {
                // The attribute-based check starts only when hash mode is off, while the
                // hash-based one above has no such condition, so in hash mode only the hash-based
                // check can delete.
                if (CommonConfig.DeleteDotOneFilesOnCreationBySync()
                    && !CommonConfig.EnableFileSyncHashMode())
                {
                    Task.Factory.StartNew(() => DeleteSyncCreatedDotOneFilesUsingAttribute(e.FullPath), TaskCreationOptions.PreferFairness);
                }
            }
        }

        /// <summary>
        /// Deletes the created file only when it has no hash code of its own and its path with
        /// every ".1." and ".2." removed does have one; for example "site\page.1.aspx" is checked
        /// as "site\page.aspx". Errors are logged, not thrown.
        /// </summary>
        private static void DeleteSyncCreatedDotOneFilesUsingHash(string fullFileName)
        {
            try
            {
                FileHashCode correspondingHashCode = TempFileHelper.GetHashCodeCorrespondingToRealFile(fullFileName);
                if (correspondingHashCode != null) return;
                // Name without .1. 
                var fileNameWith1Removed = fullFileName;
                // Replace removes each non-overlapping match, and the loop repeats for overlapping
                // runs: "a.1.1.txt" becomes "a.1.txt" after one pass and "a.txt" after the second.
                while (fileNameWith1Removed.IndexOf(".1.") > -1)
                {
                    fileNameWith1Removed = fileNameWith1Removed.Replace(".1.", ".");
                }
                // ".2." is stripped only after every ".1.", so "a.1.2.txt" goes to "a.2.txt" and
                // then to "a.txt".
                while (fileNameWith1Removed.IndexOf(".2.") > -1)
                {
                    fileNameWith1Removed = fileNameWith1Removed.Replace(".2.", ".");
                }
                var correspondingNonDotOneFile = fileNameWith1Removed;
                var correspondingRealHashCode = TempFileHelper.GetHashCodeCorrespondingToRealFile(correspondingNonDotOneFile);
                if (correspondingRealHashCode == null) return;
                // Delete file, actual work
                ActuallyDeleteFile(fullFileName);
            }
            catch (Exception exception)
            {
                ConsoleWriter.WriteLine(exception);
            }
        }

        /// <summary>
        /// Applies the same test as the hash version, but with recorded attributes in place of hash
        /// codes.
        /// </summary>
        private static void DeleteSyncCreatedDotOneFilesUsingAttribute(string fullFileName)
        {
            try
            {
                var correspondingFileAttribute = TempFileHelper.GetAttributeCorrespondingToRealFile(fullFileName);
                if (correspondingFileAttribute != null) return;
                // Name without .1. 
                var fileNameWith1Removed = fullFileName;
                while (fileNameWith1Removed.IndexOf(".1.") > -1)
                {
                    fileNameWith1Removed = fileNameWith1Removed.Replace(".1.", ".");
                }
                while (fileNameWith1Removed.IndexOf(".2.") > -1)
                {
                    fileNameWith1Removed = fileNameWith1Removed.Replace(".2.", ".");
                }
                var correspondingNonDotOneFile = fileNameWith1Removed;
                var correspondingRealFileAttribute = TempFileHelper.GetAttributeCorrespondingToRealFile(correspondingNonDotOneFile);
                if (correspondingRealFileAttribute == null) return;
                // Delete file, actual work
                ActuallyDeleteFile(fullFileName);
            }
            catch (Exception exception)
            {
                ConsoleWriter.WriteLine(exception);
            }
        }

        /// <summary>
        /// Sleeps 10 seconds before each attempt and retries recursively up to 5 more times. A file
        /// that stays locked is therefore tried 6 times over about a minute before the last
        /// exception is logged, and the calling task is blocked the whole time.
        /// </summary>
        private static void ActuallyDeleteFile(string fullFileName, int retryCount = 0)
        {
            try
            {
                // wait a bit before deleting, as another may need it
                Thread.Sleep(10000);
                // delete the physical file
                File.Delete(fullFileName);
                DebugWriter.WriteLine(WriterCategories.Join("filesync", "warning"), String.Format("{0} is a dot one file which was created by eSync, hence it is being deleted.", fullFileName));
            }
            catch (Exception exception)
            {
                if (retryCount < 5)
                {
                    ActuallyDeleteFile(fullFileName, retryCount + 1);
                }
                else
                {
                    ConsoleWriter.WriteLine(exception);
                }
            }
        }
    }
}
