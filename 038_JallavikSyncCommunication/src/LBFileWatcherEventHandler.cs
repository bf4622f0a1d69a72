/*
 * Turns file system watcher notifications from four load-balanced folder kinds (asset, private
 * asset, uploaded file, uploaded image) into entries queued on SyncStorage.ServiceState. Each of
 * the twelve handlers follows the same path: it casts the sender to FileSystemWatcher and checks
 * the change type. It then skips thumbnail-prefixed names, names containing the metaconfig name
 * and paths that LoadBalanceOperationController says to ignore, and builds a LoadBalanceQueuedFile
 * tagged with its folder kind. Only when AddToLoadBalancerQueueData returns true does it save
 * state and raise the count event, then the handled event. Any exception is logged with the source
 * and arguments, then rethrown.
 */
using System;
using System.IO;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Class containing file watcher event logic for load balance queues
    /// </summary>
    public static class LBFileWatcherEventHandler
    {
        /// <summary>
        /// StartsWith is case-sensitive and looks only at the bare file name, so "thumb_a.jpg" is
        /// skipped but "Thumb_a.jpg" is queued.
        /// </summary>
        private const string THUMB_FILE = "thumb_";
        /// <summary>
        /// Matched anywhere in the lowered file name, so "MetaConfig.DOC" and
        /// "old_metaconfig.doc.bak" are both skipped.
        /// </summary>
        private const string META_CONFIG_FILE = "metaconfig.doc";

        #region events

        /// <summary> Load balancer queue count event </summary>
        public static event Action<int, DateTime> LoadBalancerQueueDataCountChangedEvent;

        /// <summary> Load balancer queue count event </summary>
        private static void RaiseLoadBalancerQueueDataCountChangedEvent(int loadBalancerQueueDataCount, DateTime time)
        {
            // With no subscribers the count is dropped and nothing else happens.
            if (LoadBalancerQueueDataCountChangedEvent != null)
            {
                // A throw from one subscriber stops the later subscribers in the invocation list.
                // It is only written to the console and never reaches the watcher handler that
                // raised the event.
                try
                {
                    // Receives the queue count read right after SaveState, plus a UTC timestamp
                    // taken by the caller.
                    LoadBalancerQueueDataCountChangedEvent.Invoke(loadBalancerQueueDataCount, time);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }

        /// <summary> File watcher event handled</summary>
        public static event Action<FileSystemEventArgs, DateTime> FileWatcherEventHandledEvent;

        /// <summary> File watcher event handled</summary>
        private static void RaiseFileWatcherEventHandledEvent(FileSystemEventArgs e, DateTime time)
        {
            // Same shape as the count raiser: it is skipped without subscribers, and subscriber
            // exceptions are logged and swallowed.
            if (FileWatcherEventHandledEvent != null)
            {
                try
                {
                    // Passes the watcher's own arguments through unchanged; for an accepted change
                    // it always runs after the count event.
                    FileWatcherEventHandledEvent.Invoke(e, time);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }

        #endregion

        #region methods

        /// <summary>Determines what load balanced asset folder file change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnAssetFileChanged(Object source, System.IO.FileSystemEventArgs e)
        {
            // Wraps the whole handler, so a failed cast, an ignore check, the queue add or the
            // save is logged with its inputs and rethrown.
            try
            {
                // Throws InvalidCastException if the handler is attached to anything but a
                // FileSystemWatcher. sender.Path becomes the entry's WatchedFolderFullName.
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // Changed is accepted only for paths with an extension, and Created only for paths
                // without one. "a.pdf" Changed passes, "a.pdf" Created is dropped, "folder"
                // Created passes, "folder" Changed is dropped. Any other change type falls through
                // silently.
                if ((e.ChangeType == WatcherChangeTypes.Changed && Path.HasExtension(e.FullPath))
                    || (e.ChangeType == WatcherChangeTypes.Created && !Path.HasExtension(e.FullPath)))
                {
                    string fileName = e.FullPath;
                    // The three ignore tests run left to right, so the controller is asked only
                    // about names that pass both name tests.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // The add call's boolean decides whether anything else happens.
                        // eventRaisedTime records when this handler ran, not when the disk
                        // changed.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                            {
                                WatchedFolderFullName = sender.Path,
                                FullFileName = e.FullPath,
                                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedAssetFoldersPath,
                                FileSystemEventArgsName = e.Name,
                                FileWatcherChangeType = e.ChangeType,
                                eventRaisedTime = DateTime.UtcNow
                            }))
                        
                        {
                            // The save finishes before either event fires.
                            SyncStorage.SaveState();
                            // The count is read from the state at this moment. Each event call
                            // takes its own UtcNow, so the two timestamps can differ slightly.
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        }                         
                    }
                }
            }
            catch (Exception ex)
            {
                // Logs the exception together with the watcher and the event arguments.
                ConsoleWriter.WriteLine(ex, source, e);
                // A bare throw keeps the original stack trace for whatever invoked the handler.
                throw;
            }

        }
        /// <summary>Determines what load balanced private asset folder file change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnPrivateAssetFileChanged(Object source, System.IO.FileSystemEventArgs e)
        {
            // Same filter and queue path as the asset Changed handler; only the
            // WatchedPrivateAssetFoldersPath tag differs.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // A new file with an extension is not queued on Created. It is queued here only if
                // a Changed notification for it also arrives.
                if ((e.ChangeType == WatcherChangeTypes.Changed && Path.HasExtension(e.FullPath))
                    || (e.ChangeType == WatcherChangeTypes.Created && !Path.HasExtension(e.FullPath)))
                {
                    string fileName = e.FullPath;
                    // A name such as "thumb_cover.png" stops here, before the controller is asked
                    // about the path.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // The entry keeps both the full path and e.Name, the name the watcher
                        // reports for the affected file or folder.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                        {
                            WatchedFolderFullName = sender.Path,
                            FullFileName = e.FullPath,
                            WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedPrivateAssetFoldersPath,
                            FileSystemEventArgsName = e.Name,
                            FileWatcherChangeType = e.ChangeType,
                            eventRaisedTime = DateTime.UtcNow
                        }))
                        {
                            // Nothing is saved or raised when the add call returns false.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        } 
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged with the watcher and arguments, then rethrown.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }

        }
        /// <summary>Determines what load balanced uploaded file file folder change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnUploadedFileChanged(Object source, System.IO.FileSystemEventArgs e)
        {
            // Handles Changed and Created for uploaded-file folders, tagged
            // WatchedUploadedFilePath.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // An extensionless folder "batch1" is ignored on Changed but queued with change
                // type Created when it is created.
                if ((e.ChangeType == WatcherChangeTypes.Changed && Path.HasExtension(e.FullPath))
                    || (e.ChangeType == WatcherChangeTypes.Created && !Path.HasExtension(e.FullPath)))
                {
                    string fileName = e.FullPath;
                    // Both name tests use only the last path segment, so a parent folder named
                    // "thumb_x" does not exclude files inside it.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // Apart from the folder-kind tag, the entry is built exactly as in the
                        // other handlers.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                        {
                            WatchedFolderFullName = sender.Path,
                            FullFileName = e.FullPath,
                            WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedUploadedFilePath,
                            FileSystemEventArgsName = e.Name,
                            FileWatcherChangeType = e.ChangeType,
                            eventRaisedTime = DateTime.UtcNow
                        }))
                        {
                            // For an accepted entry the order is always save, count event, then
                            // handled event.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        } 
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is rethrown after logging, so it surfaces to the handler's
                // invoker.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }

        }
        /// <summary>Determines what load balanced uploaded image folder change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnUploadedImageChanged(Object source, System.IO.FileSystemEventArgs e)
        {
            // Handles Changed and Created for uploaded-image folders, tagged
            // WatchedUploadedImagePath.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // Deleted and Renamed notifications fall through this test without any logging,
                // even if routed here.
                if ((e.ChangeType == WatcherChangeTypes.Changed && Path.HasExtension(e.FullPath))
                    || (e.ChangeType == WatcherChangeTypes.Created && !Path.HasExtension(e.FullPath)))
                {
                    string fileName = e.FullPath;
                    // The lowered metaconfig test catches any casing, while the thumbnail prefix
                    // must be lowercase.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // Only the UTC handler time is stored; the file's own timestamps are not
                        // read.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                            {
                                WatchedFolderFullName = sender.Path,
                                FullFileName = e.FullPath,
                                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedUploadedImagePath,
                                FileSystemEventArgsName = e.Name,
                                FileWatcherChangeType = e.ChangeType,
                                eventRaisedTime = DateTime.UtcNow
                            }))
                            
                        {
                            // Reached only when the add reported true.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        } 
                    }
                }
            }
            catch (Exception ex)
            {
                // Logs and rethrows, as in every handler in this class.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }

        }

        /// <summary>Determines what load balanced asset folder file change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnAssetFileRenamed(Object source, System.IO.FileSystemEventArgs e)
        {
            // Queues renames in asset folders. No extension test is applied, so files and folders
            // alike pass.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // Only Renamed passes. The parameter is the base FileSystemEventArgs, so just the
                // new path and name are read and the old name is not stored.
                if (e.ChangeType == WatcherChangeTypes.Renamed)
                {
                    string fileName = e.FullPath;
                    // The ignore tests see the new name: renaming "thumb_a.jpg" to "a.jpg" is
                    // queued, while renaming "a.jpg" to "thumb_a.jpg" is not.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // FileWatcherChangeType is stored as Renamed, which lets the queue entry
                        // tell renames from edits.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                            {
                                WatchedFolderFullName = sender.Path,
                                FullFileName = e.FullPath,
                                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedAssetFoldersPath,
                                FileSystemEventArgsName = e.Name,
                                FileWatcherChangeType = e.ChangeType,
                                eventRaisedTime = DateTime.UtcNow
                            }))
                            
                        {
                            // Save and both events follow only an accepted add.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        } 
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged with the inputs and rethrown.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }
        }
        /// <summary>Determines what load balanced private asset folder file change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnPrivateAssetFileRenamed(Object source, System.IO.FileSystemEventArgs e)
        {
            // Rename handling for private asset folders; it mirrors the asset rename handler
            // except for the folder-kind tag.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // Any change type other than Renamed is ignored silently.
                if (e.ChangeType == WatcherChangeTypes.Renamed)
                {
                    string fileName = e.FullPath;
                    // Renaming a file to a name containing "metaconfig.doc" in any case keeps it
                    // out of the queue.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // Tagged WatchedPrivateAssetFoldersPath with the new full path.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                            {
                                WatchedFolderFullName = sender.Path,
                                FullFileName = e.FullPath,
                                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedPrivateAssetFoldersPath,
                                FileSystemEventArgsName = e.Name,
                                FileWatcherChangeType = e.ChangeType,
                                eventRaisedTime = DateTime.UtcNow
                            }))

                        {
                            // Reached only when the add returns true.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        } 
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged, then rethrown to the invoker.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }
        }
        /// <summary>Determines what load balanced uploaded file folder change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnUploadedFileRenamed(Object source, System.IO.FileSystemEventArgs e)
        {
            // Rename handling for uploaded-file folders.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // Extensionless and extension-bearing names are both accepted for renames.
                if (e.ChangeType == WatcherChangeTypes.Renamed)
                {
                    string fileName = e.FullPath;
                    // The controller is consulted with the new full path after both name tests
                    // pass.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // Tagged WatchedUploadedFilePath.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                            {
                                WatchedFolderFullName = sender.Path,
                                FullFileName = e.FullPath,
                                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedUploadedFilePath,
                                FileSystemEventArgsName = e.Name,
                                FileWatcherChangeType = e.ChangeType,
                                eventRaisedTime = DateTime.UtcNow
                            }))
                            
                        {
                            // The queue count passed on is taken after the save.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        } 
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged with the source and arguments before rethrowing.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }

        }
        /// <summary>Determines what load balanced uploaded image folder change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnUploadedImageRenamed(Object source, System.IO.FileSystemEventArgs e)
        {
            // Rename handling for uploaded-image folders.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // Only Renamed passes this test.
                if (e.ChangeType == WatcherChangeTypes.Renamed)
                {
                    string fileName = e.FullPath;
                    // Renaming "photo.jpg" to "thumb_photo.jpg" is filtered out here.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // Tagged WatchedUploadedImagePath with the new path and name.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                            {
                                WatchedFolderFullName = sender.Path,
                                FullFileName = e.FullPath,
                                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedUploadedImagePath,
                                FileSystemEventArgsName = e.Name,
                                FileWatcherChangeType = e.ChangeType,
                                eventRaisedTime = DateTime.UtcNow
                            }))
                        {
                            // Skipped entirely when the add call returns false.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        } 
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged, then rethrown.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }

        }

        /// <summary>Determines what load balanced asset folder file change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnAssetFileDeleted(Object source, System.IO.FileSystemEventArgs e)
        {
            // Queues deletions in asset folders. Deleted passes regardless of extension, so
            // removed folders queue as well as files.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // Only Deleted passes; other change types fall through silently.
                if (e.ChangeType == WatcherChangeTypes.Deleted)
                {
                    string fileName = e.FullPath;
                    // The ignore tests still run on the deleted path, so a deleted "thumb_a.jpg"
                    // is never queued.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // The queued entry is built only from the event data, with change type
                        // Deleted.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                            {
                                WatchedFolderFullName = sender.Path,
                                FullFileName = e.FullPath,
                                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedAssetFoldersPath,
                                FileSystemEventArgsName = e.Name,
                                FileWatcherChangeType = e.ChangeType,
                                eventRaisedTime = DateTime.UtcNow
                            }))
                        {
                            // Save, count event and handled event run in that order.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        } 
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged with its inputs and rethrown.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }
        }
        /// <summary>Determines what load balanced asset folder file change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnPrivateAssetFileDeleted(Object source, System.IO.FileSystemEventArgs e)
        {
            // Deletion handling for private asset folders; only the folder-kind tag differs from
            // the asset version.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // Only Deleted passes; no extension test applies.
                if (e.ChangeType == WatcherChangeTypes.Deleted)
                {
                    string fileName = e.FullPath;
                    // A path the controller reports as ignorable is dropped without saving or
                    // raising anything.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // Tagged WatchedPrivateAssetFoldersPath.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                            {
                                WatchedFolderFullName = sender.Path,
                                FullFileName = e.FullPath,
                                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedPrivateAssetFoldersPath,
                                FileSystemEventArgsName = e.Name,
                                FileWatcherChangeType = e.ChangeType,
                                eventRaisedTime = DateTime.UtcNow
                            }))
                        {
                            // Runs only after a true result from the add.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        }                        
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged, then rethrown.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }
        }
        /// <summary>Determines what load balanced uploaded file folder change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnUploadedFileDeleted(Object source, System.IO.FileSystemEventArgs e)
        {
            // Deletion handling for uploaded-file folders.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // Files and extensionless folders both pass on Deleted.
                if (e.ChangeType == WatcherChangeTypes.Deleted)
                {
                    string fileName = e.FullPath;
                    // The lowered name is searched, so "MetaConfig.doc" is skipped even when
                    // deleted.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // Tagged WatchedUploadedFilePath.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(
                            new LoadBalanceQueuedFile()
                            {
                                WatchedFolderFullName = sender.Path,
                                FullFileName = e.FullPath,
                                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedUploadedFilePath,
                                FileSystemEventArgsName = e.Name,
                                FileWatcherChangeType = e.ChangeType,
                                eventRaisedTime = DateTime.UtcNow
                            }))
                        {
                            // Reached only when the add call accepts the entry.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        }                         
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged with the watcher and arguments, then rethrown.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }

        }
        /// <summary>Determines what load balanced uploaded image folder change caused the alert, and updates the corresponding data structure</summary>
        /// <param name="source">Filewatcher that alerted</param>
        /// <param name="e">Filesystem args that triggered the alert</param>
        internal static void OnUploadedImageDeleted(Object source, System.IO.FileSystemEventArgs e)
        {
            // Deletion handling for uploaded-image folders, the last of the four folder kinds.
            try
            {
                FileSystemWatcher sender = (FileSystemWatcher)source;
                // Only Deleted passes this test.
                if (e.ChangeType == WatcherChangeTypes.Deleted)
                {
                    string fileName = e.FullPath;
                    // The same three ignore tests apply here as in every other handler.
                    if (Path.GetFileName(fileName).StartsWith(THUMB_FILE) == false
                        && Path.GetFileName(fileName).ToLower().Contains(META_CONFIG_FILE) == false
                        && LoadBalanceOperationController.FileCanBeIgnoredByFileWatcher(e.FullPath) == false)
                    {
                        // Tagged WatchedUploadedImagePath with change type Deleted.
                        if (SyncStorage.ServiceState.AddToLoadBalancerQueueData(                        
                            new LoadBalanceQueuedFile()
                            {
                                WatchedFolderFullName = sender.Path,
                                FullFileName = e.FullPath,
                                WatchedFolderType = FileWatchedLoadBalancerFolder.WatchedUploadedImagePath,
                                FileSystemEventArgsName = e.Name,
                                FileWatcherChangeType = e.ChangeType,
                                eventRaisedTime = DateTime.UtcNow
                            }))
                        {
                            // Subscribers see the count and then the handled event only for an
                            // accepted entry.
                            SyncStorage.SaveState();
                            RaiseLoadBalancerQueueDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueueData.Count, DateTime.UtcNow);
                            RaiseFileWatcherEventHandledEvent(e, DateTime.UtcNow);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged with its inputs and rethrown.
                ConsoleWriter.WriteLine(ex, source, e);
                throw;
            }

        }
        #endregion
    }
}
