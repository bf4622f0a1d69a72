/*
 * Abstract base that holds the per-session state of one folder sync. That state covers the
 * profile, the local, remote and meta folder paths, the knowledge-file name with the Guid it was
 * locked under, and lists of detecting, detected, applying, applied and skipped changes. Static
 * events report detection, start, finish and abort by remote server name, and each raiser logs
 * handler exceptions instead of passing them to its caller. CloseSession and InternalDispose both
 * release the knowledge-file lock through EwsMemoryState with the stored name and Guid, then call
 * the subclass's DisposeProvider. InternalDispose also saves the applying and skipped lists and
 * saves file hashes under a static lock shared by every instance.
 */
using System;
using System.Collections.Generic;
using System.Security.Principal;
using System.Threading;
using Jallavik.FileSync.Common;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;

namespace Jallavik.Sync.SyncServices
{
    public abstract class BaseDrareZa
    {
        /// <summary>
        /// Static, so one object is shared by every instance; it is exposed through
        /// FileSyncKnowledgeUsageSyncLock so code outside the class can lock on the same object.
        /// </summary>
        private static object _fileSyncKnowledgeUsageSyncLock = new object();
        /// <summary>
        /// Shared by every instance; InternalDispose holds it around
        /// PersistentFileHashStorage.Save, so other code that saves the hash storage must lock this
        /// same object, obtained through PersistentFileHashStorageSaveSyncLock, to be serialized
        /// with it.
        /// </summary>
        private static object _persistentFileHashStorageSaveSyncLock = new object();
        public static object PersistentFileHashStorageSaveSyncLock
        {
            get { return _persistentFileHashStorageSaveSyncLock; }
        }
        public static object FileSyncKnowledgeUsageSyncLock
        {
            get { return _fileSyncKnowledgeUsageSyncLock; }
        }

        /// <summary>
        /// Created once when the type is first used and shared by every instance and subclass.
        /// </summary>
        protected static NonVerboseWriter _setupWaitLogWriter = NonVerboseWriter.GetNewInstance(5, WriterType.FileSync);

        #region Protected Members

        protected BasicSyncProfile _basicSyncProfile;
        protected string _metaFolderPath;

        #endregion

        #region Private Members

        private Thread _syncThread = null;
        private Exception _syncException = null;
        private FolderToSync _folderToSync;
        protected FileSyncStatusInfoList _applyingChangeList;
        private FileSyncStatusInfoList _appliedChangeList;
        protected FileSyncStatusInfoList _detectingChangeList;
        private FileSyncStatusInfoList _detectedChangeList;
        protected FileSyncStatusInfoList _skippedChangeList;
        private bool _syncSessionProviderCreated = false;
        private bool _syncActuallyCompleted = false;
        private bool _internalProcessChangeBatchCompleted = false;
        private string _knowledgeFileName = "";
        private string _localFolderPath;
        protected string _remoteFolderPath;
        /// <summary>
        /// Stays Guid.Empty until set through KnowledgeFileNameLockGuid; it is passed together with
        /// _knowledgeFileName to identify the lock entry that CloseSession and InternalDispose
        /// release.
        /// </summary>
        private Guid _knowledgeFileNameLockGuid = Guid.Empty;
        /// <summary>
        /// Per instance, but the property setter can replace it, so threads locking through
        /// InternalProcessChangeBatchSyncLock only exclude each other while they read the same
        /// object.
        /// </summary>
        private object _internalProcessChangeBatchSyncLock = new object();

        #endregion

        #region Events

        /// <summary>
        /// Static event: one subscription receives notifications from every instance, told apart
        /// only by the server name argument.
        /// </summary>
        public static event Action<string, DateTime> DetectingChangesEvent;

        /// <summary>
        /// The delegate is invoked as a whole, so if one handler throws, the handlers after it in
        /// the invocation list are not called; the exception is logged and the caller carries on.
        /// </summary>
        internal void RaiseDetectingChangesEvent(string remoteServerName, DateTime time)
        {
            if (DetectingChangesEvent != null)
            {
                try
                {
                    DetectingChangesEvent(remoteServerName, time);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine("Error in DetectingChangesEvent().", ex);
                }
            }
        }

        public static event Action<string, DateTime> SyncStartedEvent;

        /// <summary>
        /// Same null-check, invoke and log-on-exception pattern as RaiseDetectingChangesEvent.
        /// </summary>
        internal void RaiseSyncStartedEvent(string remoteServerName, DateTime time)
        {
            if (SyncStartedEvent != null)
            {
                try
                {
                    SyncStartedEvent(remoteServerName, time);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine("Error in RaiseSyncStartedEvent().", ex);
                }
            }
        }

        public static event Action<string, DateTime> SyncFinishedEvent;

        /// <summary>
        /// Same pattern as RaiseDetectingChangesEvent; a throwing handler does not stop the caller.
        /// </summary>
        internal void RaiseSyncFinishedEvent(string remoteServerName, DateTime time)
        {
            if (SyncFinishedEvent != null)
            {
                try
                {
                    SyncFinishedEvent(remoteServerName, time);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine("Error in RaiseSyncFinishedEvent().", ex);
                }
            }
        }

        public static event Action<string> SyncAbortCalledEvent;

        /// <summary>
        /// Same pattern as the other raisers, but passes only the server name, with no time.
        /// </summary>
        internal void RaiseSyncAbortCalledEvent(string remoteServerName)
        {
            if (SyncAbortCalledEvent != null)
            {
                try
                {
                    SyncAbortCalledEvent(remoteServerName);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine("Error in SyncAbortCalledEvent().", ex);
                }
            }
        }

        #endregion

        #region Abstract Methods

        /// <summary>
        /// Called from CloseSession's finally block and from InternalDispose, so it runs whenever
        /// either one is called, including after a failed lock release in CloseSession.
        /// </summary>
        protected abstract void DisposeProvider();

        #endregion

        #region Methods

        /// <summary>
        /// Ignores syncParams and returns the flag set through SyncSessionProviderCreated.
        /// </summary>
        public bool CreateProviderForSyncSessionCallCompleted(BasicSyncProfile syncParams)
        {
            return _syncSessionProviderCreated;
        }

        /// <summary>
        /// Filled by AddChanges, which keeps the first value stored for a key.
        /// </summary>
        protected Dictionary<string, string> _applyingChanges = new Dictionary<string, string>(); // contains a list of the files that are going to be updated

        /// <summary>
        /// Gets data for showing change preview
        /// </summary>
        public Dictionary<string, string> GetPreview()
        {
            // Returns the live dictionary, not a copy: later AddChanges calls show up in it, and
            // changes the caller makes affect this instance.
            return _applyingChanges;
        }

        public void CloseSession()
        {
            try
            {
                // Releases the knowledge-file lock. On failure the exception is logged to the
                // console and through "Log Policy", then rethrown, but the finally block still
                // disposes the provider and marks the session ended.
                EwsMemoryState.RemoveFromLockedFileSyncKnowledgeFileNames(_knowledgeFileName, _knowledgeFileNameLockGuid);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, this);
                
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                DisposeProvider();

                // Set even when the lock release threw, so the status reports the session as ended
                // in both cases.
                ServiceSyncStatus.ServerSessionEnded = true;
                ServiceSyncStatus.ServerSessionStarted = false;
            }
        }

        internal void AddChanges(string key, string value)
        {
            // A duplicate key is ignored. For example, AddChanges("a.txt", "x") followed by
            // AddChanges("a.txt", "y") leaves "x" stored.
            if (!_applyingChanges.ContainsKey(key))
            {
                _applyingChanges.Add(key, value);
            }
        }

        /// <summary>
        /// Returns "" for a missing profile or for a null or empty SourceServerName, so the value
        /// handed to the event raisers is never null.
        /// </summary>
        internal string GetRemoteServerName()
        {
            if (_basicSyncProfile == null)
            {
                return "";
            }
            if (string.IsNullOrEmpty(_basicSyncProfile.SourceServerName))
            {
                return "";
            }
            return _basicSyncProfile.SourceServerName;
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Returns a two-element list, with the local path at index 0 and the remote path at index
        /// 1. The parameter hides the _folderToSync field, so the argument decides the case, not
        /// the FolderToSync property. Every named case except Assets_Other reads _basicSyncProfile,
        /// which must therefore be set. Content and RootFolder yield the same pair. Assets_Other
        /// and any unlisted value put RemoteFolderPath in both entries without touching the
        /// profile.
        /// </summary>
        protected List<string> GetLocalAndRemoteFolderPaths(FolderToSync _folderToSync)
        {
            List<string> returnValue = new List<string>();

            switch (_folderToSync)
            {
                case FolderToSync.AssetLibrary:
                    returnValue.Add(_basicSyncProfile.AssetLibraryPath);
                    returnValue.Add(_basicSyncProfile.RemoteAssetLibraryPath);
                    break;

                case FolderToSync.Assets:
                    returnValue.Add(_basicSyncProfile.AssetsPath);
                    returnValue.Add(_basicSyncProfile.RemoteAssetsPath);
                    break;

                case FolderToSync.Content:
                    returnValue.Add(_basicSyncProfile.SitePath);
                    returnValue.Add(_basicSyncProfile.RemoteSitePath);
                    break;

                case FolderToSync.PrivateAssets:
                    returnValue.Add(_basicSyncProfile.PrivateAssetsPath);
                    returnValue.Add(_basicSyncProfile.RemotePrivateAssetsPath);
                    break;
                case FolderToSync.RootFolder:
                    returnValue.Add(_basicSyncProfile.SitePath);
                    returnValue.Add(_basicSyncProfile.RemoteSitePath);
                    break;
                case FolderToSync.UploadedFiles:
                    returnValue.Add(_basicSyncProfile.UploadedFilesPath);
                    returnValue.Add(_basicSyncProfile.RemoteUploadedFilesPath);
                    break;

                case FolderToSync.UploadedImages:
                    returnValue.Add(_basicSyncProfile.UploadedImagesPath);
                    returnValue.Add(_basicSyncProfile.RemoteUploadedImagesPath);
                    break;

                case FolderToSync.WorkArea:
                    returnValue.Add(_basicSyncProfile.WorkareaPath);
                    returnValue.Add(_basicSyncProfile.RemoteWorkareaPath);
                    break;

                case FolderToSync.Assets_Other:
                default:
                    returnValue.Add(RemoteFolderPath);
                    returnValue.Add(RemoteFolderPath);
                    break;
            }
            return returnValue;
        }



        /// <summary>
        /// Acts only when the thread principal is in neither admin role name. It then builds a
        /// WindowsPrincipal from the current Windows identity, and if that identity is an
        /// Administrator, installs it as Thread.CurrentPrincipal. Replacing the principal changes
        /// only role checks made through Thread.CurrentPrincipal on this thread, not the process
        /// token's rights. Any exception is logged and swallowed.
        /// </summary>
        protected static void ElevateSyncThreadPermissions()
        {
            try
            {
                if (!System.Threading.Thread.CurrentPrincipal.IsInRole("Administrator") && !System.Threading.Thread.CurrentPrincipal.IsInRole(@"Builtin\Administrators"))
                {
                    DebugWriter.WriteLine("remfilesync", "Thread.CurrentPrincipal is not running as Administrator Role");
                    
                    var wp = new WindowsPrincipal(WindowsIdentity.GetCurrent());
                    
                    if (wp.IsInRole(WindowsBuiltInRole.Administrator))
                    {
                        DebugWriter.WriteLine("remfilesync", "The current windows identity is running as Administrator Role");
                        
                        System.Threading.Thread.CurrentPrincipal = (IPrincipal)wp;
                        DebugWriter.WriteLine("remfilesync", "Set Thread.CurrentPrincipal to current windows identity principal");

                        // The recheck only logs; nothing else is done if the principal is still
                        // not an administrator.
                        if (!System.Threading.Thread.CurrentPrincipal.IsInRole("Administrator") && !System.Threading.Thread.CurrentPrincipal.IsInRole(@"Builtin\Administrators"))
                        {
                            DebugWriter.WriteLine("remfilesync", "Thread.CurrentPrincipal is still NOT running as Administrator Role");
                        }
                    }
                }
                else
                {
                    DebugWriter.WriteLine("remfilesync", "Thread.CurrentPrincipal is already running as Administrator Role");
                }
            }
            catch (Exception ex) { ConsoleWriter.WriteLine(ex); }
        }
        #region Properties

        /// <summary>
        /// Holds an exception for callers to read; nothing in this class sets it.
        /// </summary>
        public Exception SyncException
        {
            get { return _syncException; }
            set { _syncException = value; }
        }



        public bool InternalProcessChangeBatchCompleted
        {
            get { return _internalProcessChangeBatchCompleted; }
            set { _internalProcessChangeBatchCompleted = value; }
        }

        public bool SyncActuallyCompleted
        {
            get { return _syncActuallyCompleted; }
            set { _syncActuallyCompleted = value; }
        }

        /// <summary>
        /// Settable, so code that locks on this object should read it once and lock that reference,
        /// since a swap between two reads would give two different locks.
        /// </summary>
        public object InternalProcessChangeBatchSyncLock
        {
            get { return _internalProcessChangeBatchSyncLock; }
            set { _internalProcessChangeBatchSyncLock = value; }
        }

        public Thread SyncThread
        {
            get { return _syncThread; }
            set { _syncThread = value; }
        }
        public string KnowledgeFileName
        {
            get { return _knowledgeFileName; }
            set { _knowledgeFileName = value; }
        }

        public Guid KnowledgeFileNameLockGuid
        {
            get { return _knowledgeFileNameLockGuid; }
            set { _knowledgeFileNameLockGuid = value; }
        }

        public FolderToSync FolderToSync
        {
            get { return _folderToSync; }
            set { _folderToSync = value; }
        }

        public string LocalFolderPath
        {
            get { return _localFolderPath; }
            set { _localFolderPath = value; }
        }

        public bool SyncSessionProviderCreated
        {
            get { return _syncSessionProviderCreated; }
            set { _syncSessionProviderCreated = value; }
        }

        public string RemoteFolderPath
        {
            get { return _remoteFolderPath; }
            set { _remoteFolderPath = value; }
        }

        public string MetaFolderPath
        {
            get { return _metaFolderPath; }
            set { _metaFolderPath = value; }
        }
        #endregion

        #region Internals
        
        internal BasicSyncProfile SyncProfile
        {
            get { return _basicSyncProfile; }
            set { _basicSyncProfile = value;  }
        }
        internal FileSyncStatusInfoList SkippedChangeList
        {
            get { return _skippedChangeList; }
            set { _skippedChangeList = value; }
        }
        internal FileSyncStatusInfoList ApplyingChangeList
        {
            get { return _applyingChangeList; }
            set { _applyingChangeList = value; }
        }

        internal FileSyncStatusInfoList DetectingChangeList
        {
            get { return _detectingChangeList; }
            set { _detectingChangeList = value; }
        }
        internal FileSyncStatusInfoList AppliedChangeList
        {
            get { return _appliedChangeList; }
            set { _appliedChangeList = value; }
        }
        internal FileSyncStatusInfoList DetectedChangeList
        {
            get { return _detectedChangeList; }
            set { _detectedChangeList = value; }
        }
        #endregion

        /// <summary>
        /// Runs in order: release the knowledge-file lock, save the applying and skipped lists
        /// under the profile's SyncID, dispose the provider, then save the hash storage. Unlike
        /// CloseSession there is no finally block, so an exception logs, rethrows and skips every
        /// later step, including DisposeProvider.
        /// </summary>
        protected void InternalDispose()
        {
            try
            {
                EwsMemoryState.RemoveFromLockedFileSyncKnowledgeFileNames(_knowledgeFileName, _knowledgeFileNameLockGuid);

                // Saving needs the SyncID from the profile, so a missing list or a missing profile
                // skips that save silently.
                if (_applyingChangeList != null && _basicSyncProfile != null)
                {
                    _applyingChangeList.Save(_basicSyncProfile.SyncID);
                }

                if (_skippedChangeList != null && _basicSyncProfile != null)
                {
                    _skippedChangeList.Save(_basicSyncProfile.SyncID);
                }

                DisposeProvider();

                // The static lock serializes this save with saves made by every other instance.
                lock (BaseDrareZa._persistentFileHashStorageSaveSyncLock)
                {
                    PersistentFileHashStorage.Save();
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        #endregion
    }
}
