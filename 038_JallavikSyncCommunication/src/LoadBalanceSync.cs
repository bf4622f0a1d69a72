/*
 * Watches each load-balanced site's asset, private-asset, uploaded-file and uploaded-image folders
 * with FileSystemWatcher instances held in four static dictionaries, and drives the sync of queued
 * folder changes to peer servers. StartFileSystemWatchers fills the dictionaries, keyed by each
 * path lower-cased with trailing backslashes removed. EnableFileWatcherEventHandling switches
 * matching watchers on or off and records each switch in a history list and a per-profile state
 * list. An hourly-configured timer turns back on any watcher left disabled for over 60 minutes.
 * GetValidatedRemoteServerList maps queued folders to sites and probes their load-balancer
 * machines; SyncLoadBalancerWorkQueue then stops library load balancing on one peer, syncs files
 * to it and restarts it.
 */
namespace Jallavik.Sync.Communication
{
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
    using Microsoft.Practices.Unity.InterceptionExtension;
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;
    using Jallavik.Sync.Communication.SyncLoadBalanceServiceReference;
    using Jallavik.Sync.Entities;
    using Jallavik.WindowsServices.Common;
    using ServiceConfiguration = Jallavik.WindowsServices.Common.ServiceConfiguration;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.ServiceModel;
    using System.Threading;

    /// <summary>
    /// Policy-injection attributes: the tag and the named exception-handling policy are matched by
    /// interception configuration, which decides whether calls on this class are logged and how
    /// their exceptions are handled.
    /// </summary>
    [Tag("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public class LoadBalanceSync : ILoadBalanceSync, IDisposable
    {
        #region Member

        /// <summary>
        /// Shared shutdown switch. GetValidatedRemoteServerList returns an unfilled response when
        /// it is set, and SyncLoadBalancerWorkQueue returns CancelledAsStopLoadBalancingFlagSet
        /// before contacting any peer.
        /// </summary>
        public static bool StopLoadBalancing = false;

        /// <summary>
        /// Watchers for site asset folders. Keys are the folder path lower-cased with trailing
        /// backslashes trimmed, so two sites pointing at "D:\Web\Assets\" and "d:\web\assets" share
        /// one watcher.
        /// </summary>
        private static System.Collections.Generic.Dictionary<string, FileSystemWatcher> _currentAssetWatchers;

        private static System.Collections.Generic.Dictionary<string, FileSystemWatcher> _currentPrivateAssetWatchers;

        private static System.Collections.Generic.Dictionary<string, FileSystemWatcher> _currentUploadedFileWatchers;

        private static System.Collections.Generic.Dictionary<string, FileSystemWatcher> _currentUploadedImageWatchers;

        /// <summary>
        /// Maps a server name to the UTC time of its last successful connection test.
        /// GetLiveRespondingLBServers skips probing a server whose entry is under 5 minutes old and
        /// removes older entries before probing again. Keys use the default case-sensitive
        /// comparer, so "WEB1" and "web1" are cached separately.
        /// </summary>
        private static Dictionary<string, DateTime> _serverValidationSuccessCache = new Dictionary<string, DateTime>();

        /// <summary>
        /// Filled by Initialize from SiteDBCommonData.GetInstance() when still null.
        /// GetValidatedRemoteServerList reads its SiteDbConfigList for every queued folder.
        /// </summary>
        public static ISiteDBCommonData _siteDbCommonData = null;

        /// <summary>
        /// Exposes the live list, not a copy. Callers that enumerate it should hold
        /// EnableFileWatcherEventHandlingStateSyncLock, because EnableFileWatcherEventHandling adds
        /// to and updates it under that lock.
        /// </summary>
        public static List<EnableFileWatcherEventHandlingState> EnableFileWatcherEventHandlingState
        {
            get { return _enableFileWatcherEventHandlingState; }
        }

        /// <summary>
        /// The same lock object this class uses around the per-profile state list. Sharing it lets
        /// outside code read the list consistently.
        /// </summary>
        public static object EnableFileWatcherEventHandlingStateSyncLock
        {
            get { return _enableFileWatcherEventHandlingStateSyncLock; }
        }

        #endregion Member

        #region Properties

        /// <summary>
        /// These four instance properties return the static dictionaries. Every LoadBalanceSync
        /// instance therefore sees and changes the same set of watchers.
        /// </summary>
        public Dictionary<string, FileSystemWatcher> UploadedImagesWatchers
        {
            get { return _currentUploadedImageWatchers; }
        }

        public Dictionary<string, FileSystemWatcher> UploadedFilesWatchers
        {
            get { return _currentUploadedFileWatchers; }
        }

        public Dictionary<string, FileSystemWatcher> AssetWatchers
        {
            get { return _currentAssetWatchers; }
        }

        public Dictionary<string, FileSystemWatcher> PrivateAssetWatchers
        {
            get { return _currentPrivateAssetWatchers; }
        }

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Runs once, before the first use of the class. Static field initializers have already run
        /// by this point whatever their textual position, so the history list and lock objects the
        /// timer callback needs exist before Initialize starts the timer.
        /// </summary>
        static LoadBalanceSync()
        {
            _currentAssetWatchers = null;
            _currentPrivateAssetWatchers = null;
            _currentUploadedFileWatchers = null;
            _currentUploadedImageWatchers = null;
            Initialize();
        }

        #endregion Constructors

        #region Static method to initialize WorkManager
        /// <summary>
        /// Creates empty watcher dictionaries, resolves the site data object and starts the
        /// re-enable timer. Because it is only called from the static constructor, it runs once per
        /// application domain.
        /// </summary>
        private static void Initialize()
        {
            _currentAssetWatchers =
                new Dictionary<string, FileSystemWatcher>();

            _currentPrivateAssetWatchers =
                new Dictionary<string, FileSystemWatcher>();

            _currentUploadedFileWatchers =
                new Dictionary<string, FileSystemWatcher>();

            _currentUploadedImageWatchers =
                new Dictionary<string, FileSystemWatcher>();

            if (_siteDbCommonData == null)
                _siteDbCommonData = SiteDBCommonData.GetInstance();

            // The null check keeps a single timer. Its callback is the only code that turns
            // watchers back on without a call to EnableFileWatcherEventHandling.
            if (_fileWatcherEnableTimer == null)
            {
                _fileWatcherEnableTimer = new ReliableTimer(0);
                _fileWatcherEnableTimer.Interval = 3600000;
                _fileWatcherEnableTimer.CallBack = _fileWatcherEnableTimer_Elapsed;
                _fileWatcherEnableTimer.Start(null);

                ConsoleWriter.WriteLine("info", "Started _fileWatcherEnableTimer");
            }
        }

        /// <summary>
        /// Timer callback that re-enables watchers disabled for more than 60 minutes. The flag is
        /// read before taking the lock so an overlapping tick returns at once instead of queuing
        /// behind a running one. The flag is cleared in finally so a failed tick does not block
        /// later ones.
        /// </summary>
        private static void _fileWatcherEnableTimer_Elapsed(object state)
        {
            if(_fileWatcherEnableTimerElapsing)
                return;

            lock (_fileWatcherEnableTimer_ElapsedSyncLock)
            {
                try
                {
                    DebugWriter.MarkMethodEntry();

                    _fileWatcherEnableTimerElapsing = true;

                    List<FileWatcherControlDetail> disabledWatchers = null;

                    // The history lock is held while the entries are read and changed, so
                    // AddToFileWatcherHistory cannot stamp a new DisableTime midway through this
                    // pass.
                    lock (_fileWatcherHistorySyncLock)
                    {
                        // Example: a watcher disabled at 10:00 UTC is picked by a tick after 11:00
                        // UTC. A watcher disabled at 10:30 waits for a later tick, so the longest
                        // time one stays off is about 60 minutes plus one timer interval.
                        disabledWatchers = _fileWatcherHistory.Where(p => p.DisableTime.HasValue && (DateTime.UtcNow - p.DisableTime.Value).TotalMinutes > 60).ToList();

                        if( disabledWatchers.Count > 0)
                        {
                            DebugWriter.WriteLine(WriterCategories.Join("loadbalance", "warning"),
                                string.Format("{0} file watchers have been disabled for too long.", disabledWatchers.Count));

                            for (int i = 0; i < disabledWatchers.Count; i++)
                            {
                                // Clearing DisableTime keeps the next tick from picking the same
                                // entry again. Only the history entry changes here; the
                                // per-profile state list read by AllFileWatchersEnabled keeps its
                                // last value.
                                disabledWatchers[i].Watcher.EnableRaisingEvents = true;
                                disabledWatchers[i].DisableTime = null;
                                DebugWriter.WriteLine("loadbalance", string.Format("Set File Watcher enable=True for folder={0}",
                                    disabledWatchers[i].Watcher.Path));
                            }

                            DebugWriter.WriteLine(WriterCategories.Join("loadbalance", "warning"),
                               string.Format("Enabled {0} file watchers.", disabledWatchers.Count));
                        }
                    }
                }
                finally
                {
                    _fileWatcherEnableTimerElapsing = false;
                }
            }
        }

        /// <summary>
        /// Returns false only when some recorded profile state last set watchers to false. Entries
        /// whose LastSetValue is null are ignored, and an empty list gives true.
        /// </summary>
        public static bool AllFileWatchersEnabled()
        {
            lock (_enableFileWatcherEventHandlingStateSyncLock)
            {
                if (_enableFileWatcherEventHandlingState.Exists(p => p.LastSetValue == false && p.LastSetValue.HasValue))
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Keeps one history entry per watcher instance, matched by reference. Enabling clears
        /// DisableTime and disabling stamps the current UTC time, so the timer counts from the
        /// latest disable. Example: disabled at 10:00 and again at 10:50, the watcher is not
        /// re-enabled before 11:50.
        /// </summary>
        private static void AddToFileWatcherHistory(FileSystemWatcher watcher, bool enable)
        {
            lock (_fileWatcherHistorySyncLock)
            {
                bool exists = false;
                FileWatcherControlDetail detail = null;

                if (_fileWatcherHistory.Exists(p => p.Watcher == watcher))
                {
                    exists = true;
                    detail = _fileWatcherHistory.Where(p => p.Watcher == watcher).FirstOrDefault();
                }
                else
                {
                    detail = new FileWatcherControlDetail();
                    detail.Watcher = watcher;
                }

                if (enable)
                {
                    detail.DisableTime = null;
                }
                else
                {
                    detail.DisableTime = DateTime.UtcNow;
                }

                if( !exists ) 
                    _fileWatcherHistory.Add(detail);
            }
        }

        /// <summary>
        /// Serializes GetValidatedRemoteServerList. This also covers that method's reads and writes
        /// of the validation cache through GetLiveRespondingLBServers.
        /// </summary>
        static object _getValidatedRemoteServerListSyncLock = new object();

        /// <summary>
        /// Replaced on each StartFileSystemWatchers call. GetDatabaseForGivenPath returns null
        /// until it has been filled.
        /// </summary>
        static List<SiteConfigurationData> _allValidSitesConfigData = null;

        /// <summary>
        /// One entry per profile and enable value combination, found with MatchesProfile and
        /// holding the last value set for that profile.
        /// </summary>
        static List<EnableFileWatcherEventHandlingState> _enableFileWatcherEventHandlingState =
                                        new List<EnableFileWatcherEventHandlingState>();

        static object _enableFileWatcherEventHandlingStateSyncLock = new object();

        static ReliableTimer _fileWatcherEnableTimer = null;

        /// <summary>
        /// Read outside the timer lock to drop overlapping ticks early.
        /// </summary>
        static bool _fileWatcherEnableTimerElapsing = false;
        static object _fileWatcherEnableTimer_ElapsedSyncLock = new object();

        /// <summary>
        /// Entries recording when each watcher was last disabled. Entries are never removed, only
        /// updated.
        /// </summary>
        static List<FileWatcherControlDetail> _fileWatcherHistory = new List<FileWatcherControlDetail>();
        static object _fileWatcherHistorySyncLock = new object();

        /// <summary>
        /// Enables or disables file watchers
        /// </summary>
        /// <param name="enable">Enables or disables file watchers</param>
        public static void EnableFileWatcherEventHandling(Boolean enable, ILoadBalancingProfile detail)
        {
            // When either skip switch applies, the method returns before touching any watcher, the
            // history list or the state list. The state that AllFileWatchersEnabled reports then
            // stays as it was.
            if (CommonConfig.DoNotModifyFileWatchersDuringESync() && detail.IsFromESyncCall())
            {
                DebugWriter.WriteLine("loadbalance", "Skipping as per Configuration: 'DoNotModifyFileWatchersDuringESync'");
                return;
            }

            if (CommonConfig.DoNotModifyFileWatchersDuringLoadBalancerSync() && detail.IsFromRemoteLoadBalancer())
            {
                DebugWriter.WriteLine("loadbalance", "Skipping as per Configuration: 'DoNotModifyFileWatchersDuringLoadBalancerSync'");
                return;
            }

            DebugWriter.MarkMethodEntry();
            string hostName = Dns.GetHostName();
            // The four dictionaries are walked the same way. Only non-null watchers that
            // FileWatcherFolderMatcher.Matches for this profile are switched, and each switch is
            // logged to the history so a disable left in place is undone by the timer.
            if (_currentAssetWatchers != null)
            {
                foreach (FileSystemWatcher watcher in _currentAssetWatchers.Values)
                {
                    if (watcher != null && FileWatcherFolderMatcher.Matches(watcher, detail))
                    {
                        watcher.EnableRaisingEvents = enable;
                        AddToFileWatcherHistory(watcher, enable);
                        DebugWriter.WriteLine("loadbalance", string.Format("File watcher enable={0} for folder={1}", enable, watcher.Path));
                    }
                }
            }

            if (_currentPrivateAssetWatchers != null)
            {
                foreach (FileSystemWatcher watcher in _currentPrivateAssetWatchers.Values)
                {
                    if (watcher != null && FileWatcherFolderMatcher.Matches(watcher, detail))
                    {
                        watcher.EnableRaisingEvents = enable;
                        AddToFileWatcherHistory(watcher, enable);
                        DebugWriter.WriteLine("loadbalance", string.Format("File watcher enable={0} for folder={1}", enable, watcher.Path));
                    }
                }
            }

            if (_currentUploadedFileWatchers != null)
            {
                foreach (FileSystemWatcher watcher in _currentUploadedFileWatchers.Values)
                {
                    if (watcher != null && FileWatcherFolderMatcher.Matches(watcher, detail))
                    {
                        watcher.EnableRaisingEvents = enable;
                        AddToFileWatcherHistory(watcher, enable);
                        DebugWriter.WriteLine("loadbalance", string.Format("File watcher enable={0} for folder={1}", enable, watcher.Path));
                    }
                }
            }

            if (_currentUploadedImageWatchers != null)
            {
                foreach (FileSystemWatcher watcher in _currentUploadedImageWatchers.Values)
                {
                    if (watcher != null && FileWatcherFolderMatcher.Matches(watcher, detail))
                    {
                        watcher.EnableRaisingEvents = enable;
                        AddToFileWatcherHistory(watcher, enable);
                        DebugWriter.WriteLine("loadbalance", string.Format("File watcher enable={0} for folder={1}", enable, watcher.Path));
                    }
                }
            }

            // Records the call per profile. The lookup and the add take the lock separately, and a
            // matching state is updated in place with the new value.
            EnableFileWatcherEventHandlingState state = null;

            lock (_enableFileWatcherEventHandlingStateSyncLock)
            {
                state = _enableFileWatcherEventHandlingState.Find(p => p.MatchesProfile(enable, detail));
            }

            // No state matches yet, so a new one is added carrying this value and profile.
            // ProfileIsNull keeps a separate record for calls made without a profile.
            if (state == null)
            {
                state = new EnableFileWatcherEventHandlingState();
                state.LastSetValue = enable;
                state.ProfileIsNull = (detail == null);
                state.Profile = detail;

                lock (_enableFileWatcherEventHandlingStateSyncLock)
                {
                    _enableFileWatcherEventHandlingState.Add(state);
                }
            }
            else
            {
                lock (_enableFileWatcherEventHandlingStateSyncLock)
                {
                    state.LastSetValue = enable;
                    state.ProfileIsNull = (detail == null);
                    state.Profile = detail;
                }
            }

            DebugWriter.MarkMethodCompletion();
        }

        /// <summary>
        /// Delegates to LoadBalanceQueue, passing the same profile used to choose watchers.
        /// </summary>
        public static void EmptyQueue(ILoadBalancingProfile detail)
        {
            LoadBalanceQueue.EmptyQueue(detail);
        }

        /// <summary>
        /// Adds watchers through which user is able to monitor asset file changes (created/deleted/renamed)
        /// </summary>
        public void StartFileSystemWatchers()
        {
            // Builds watchers for every load-balanced site. It can be called again: ContainsKey
            // checks keep existing watchers and add only folders not yet watched. The master flag
            // stops all watcher creation, while the assets and library flags each gate one pair of
            // watcher kinds.
            DebugWriter.MarkMethodEntry();
           
            try
            {
                if ( CommonConfig.GetLoadBalancingEnabledFlag() == false)
           
                {
                    ConsoleWriter.WriteLine("loadbalance", "Configuration 'LoadBalanced' = false, will not start ANY file system watchers");
                    return;
                }

                if (CommonConfig.GetLibraryLoadBalancingEnabledFlag() == false)
                    ConsoleWriter.WriteLine("loadbalance", "Configuration 'LibraryLoadBlanced' = 0, will not start library folders file system watchers");

                if( CommonConfig.GetAssetsLoadBalancingEnabledFlag() == false)
                    ConsoleWriter.WriteLine("loadbalance", "Configuration 'AssetsLoadBalanced' = 0, will not start assets folders file system watchers");

                // Size and LastWrite are included so content edits raise Changed, not only
                // creates, deletes and renames. The "*.*" filter together with
                // IncludeSubdirectories covers every file below each root.
                NotifyFilters notifyFilters = NotifyFilters.FileName
                                | NotifyFilters.DirectoryName
                                | NotifyFilters.Size
                                | NotifyFilters.LastWrite;

                const string filter = "*.*";

                // Refreshing this list also changes which folders GetDatabaseForGivenPath can
                // resolve for queued items.
                _allValidSitesConfigData = LBSiteHelper.GetAllValidCMSSiteConfigData();

                DebugWriter.WriteLine("loadbalance",
                    string.Format("Retrieved {0} sites for load balancing.", _allValidSitesConfigData.Count));

                foreach (var site in _allValidSitesConfigData)
                {
                    // A site that is not load balanced gets no watchers of any kind, whatever the
                    // asset and library flags say.
                    if (!site.IsSiteLoadBalanced)
                    {
                        ConsoleWriter.WriteLine("loadbalance", "Skipped adding ANY file watchers for: " + site.SitePath);
                        continue;
                    }

                    if (CommonConfig.GetAssetsLoadBalancingEnabledFlag())
                    {
                        // The same normalized string is used for the lookup, the watcher path and
                        // the key. Example: "D:\Site\Assets\" becomes "d:\site\assets", so a later
                        // site with "d:\SITE\assets\" finds the key and no second watcher is
                        // created.
                        if (!_currentAssetWatchers.ContainsKey(site.AssetsPath.ToLower().TrimEnd(new[] { '\\' })))
                        {
                            // FileSystemWatcher throws when the directory does not exist. That
                            // exception reaches the catch below and ends the loop, while watchers
                            // already added for earlier sites stay in the dictionaries.
                            FileSystemWatcher assetsDirectoryWatcher = new FileSystemWatcher(site.AssetsPath.ToLower().TrimEnd(new[] { '\\' }));
                            assetsDirectoryWatcher.NotifyFilter = notifyFilters;
                            assetsDirectoryWatcher.Filter = filter;
                            assetsDirectoryWatcher.IncludeSubdirectories = true;

                            // Created and Changed share one handler, while Deleted and Renamed
                            // each have their own. Events are enabled only after all handlers are
                            // attached, so no early event is missed by a handler.
                            assetsDirectoryWatcher.Created += LBFileWatcherEventHandler.OnAssetFileChanged;
                            assetsDirectoryWatcher.Changed += LBFileWatcherEventHandler.OnAssetFileChanged;
                            assetsDirectoryWatcher.Deleted += LBFileWatcherEventHandler.OnAssetFileDeleted;
                            assetsDirectoryWatcher.Renamed += LBFileWatcherEventHandler.OnAssetFileRenamed;

                            assetsDirectoryWatcher.EnableRaisingEvents = true;

                            _currentAssetWatchers.Add(site.AssetsPath.ToLower().TrimEnd(new[] { '\\' }), assetsDirectoryWatcher);

                            ConsoleWriter.WriteLine("loadbalance", "Added AssetsPath file watcher for: " + site.AssetsPath.ToLower().TrimEnd(new[] { '\\' }));
                        }

                        if (!_currentPrivateAssetWatchers.ContainsKey(site.PrivateAssetsPath.ToLower().TrimEnd(new[] { '\\' })))
                        {
                            FileSystemWatcher privateAssetsDirectoryWatcher = new FileSystemWatcher(site.PrivateAssetsPath.ToLower().TrimEnd(new[] { '\\' }));
                            privateAssetsDirectoryWatcher.NotifyFilter = notifyFilters;
                            privateAssetsDirectoryWatcher.Filter = filter;
                            privateAssetsDirectoryWatcher.IncludeSubdirectories = true;

                            // Private-asset watchers are wired the same way but to the
                            // private-asset handlers, so events from the two asset roots stay
                            // apart.
                            privateAssetsDirectoryWatcher.Created += LBFileWatcherEventHandler.OnPrivateAssetFileChanged;
                            privateAssetsDirectoryWatcher.Changed += LBFileWatcherEventHandler.OnPrivateAssetFileChanged;
                            privateAssetsDirectoryWatcher.Deleted += LBFileWatcherEventHandler.OnPrivateAssetFileDeleted;
                            privateAssetsDirectoryWatcher.Renamed += LBFileWatcherEventHandler.OnPrivateAssetFileRenamed;

                            privateAssetsDirectoryWatcher.EnableRaisingEvents = true;

                            _currentPrivateAssetWatchers.Add(site.PrivateAssetsPath.ToLower().TrimEnd(new[] { '\\' }), privateAssetsDirectoryWatcher);

                            ConsoleWriter.WriteLine("loadbalance", "Added PrivateAssetsPath file watcher for: " + site.PrivateAssetsPath.ToLower().TrimEnd(new[] { '\\' }));
                        }
                    }
                    else
                        ConsoleWriter.WriteLine("loadbalance", "Skipped adding AssetsPath & PrivateAssetsPath file watcher for: " + site.SitePath);


                    if (CommonConfig.GetLibraryLoadBalancingEnabledFlag())
                    {
                        // Uploaded-file watchers are gated by the library flag rather than the
                        // assets flag. The key is normalized, and the watcher is constructed with
                        // the path as the site gives it.
                        if (!_currentUploadedFileWatchers.ContainsKey(site.UploadedFilesPath.ToLower().TrimEnd(new[] { '\\' })))
                        {
                            FileSystemWatcher uploadedFilesDirectoryWatcher = new FileSystemWatcher(site.UploadedFilesPath);
                            uploadedFilesDirectoryWatcher.NotifyFilter = notifyFilters;
                            uploadedFilesDirectoryWatcher.Filter = filter;
                            uploadedFilesDirectoryWatcher.IncludeSubdirectories = true;

                            uploadedFilesDirectoryWatcher.Created += LBFileWatcherEventHandler.OnUploadedFileChanged;
                            uploadedFilesDirectoryWatcher.Changed += LBFileWatcherEventHandler.OnUploadedFileChanged;
                            uploadedFilesDirectoryWatcher.Deleted += LBFileWatcherEventHandler.OnUploadedFileDeleted;
                            uploadedFilesDirectoryWatcher.Renamed += LBFileWatcherEventHandler.OnUploadedFileRenamed;

                            uploadedFilesDirectoryWatcher.EnableRaisingEvents = true;

                            _currentUploadedFileWatchers.Add(site.UploadedFilesPath.ToLower().TrimEnd(new[] { '\\' }), uploadedFilesDirectoryWatcher);

                            ConsoleWriter.WriteLine("loadbalance", "Added UploadedFilesPath file watcher for: " + site.UploadedFilesPath.ToLower().TrimEnd(new[] { '\\' }));
                        }

                        // Uploaded-image watchers follow the same steps as the asset watchers,
                        // with the path normalized for the lookup, the watcher and the key.
                        if (!_currentUploadedImageWatchers.ContainsKey(site.UploadedImagesPath.ToLower().TrimEnd(new[] { '\\' })))
                        {
                            FileSystemWatcher uploadedImagesDirectoryWatcher = new FileSystemWatcher(site.UploadedImagesPath.ToLower().TrimEnd(new[] { '\\' }));
                            uploadedImagesDirectoryWatcher.NotifyFilter = notifyFilters;
                            uploadedImagesDirectoryWatcher.Filter = filter;
                            uploadedImagesDirectoryWatcher.IncludeSubdirectories = true;

                            uploadedImagesDirectoryWatcher.Created += LBFileWatcherEventHandler.OnUploadedImageChanged;
                            uploadedImagesDirectoryWatcher.Changed += LBFileWatcherEventHandler.OnUploadedImageChanged;
                            uploadedImagesDirectoryWatcher.Deleted += LBFileWatcherEventHandler.OnUploadedImageDeleted;
                            uploadedImagesDirectoryWatcher.Renamed += LBFileWatcherEventHandler.OnUploadedImageRenamed;

                            uploadedImagesDirectoryWatcher.EnableRaisingEvents = true;

                            _currentUploadedImageWatchers.Add(site.UploadedImagesPath.ToLower().TrimEnd(new[] { '\\' }), uploadedImagesDirectoryWatcher);

                            ConsoleWriter.WriteLine("loadbalance", "Added UploadedImagesPath image watcher for: " + site.UploadedImagesPath.ToLower().TrimEnd(new[] { '\\' }));
                        }
                    }
                    else
                        ConsoleWriter.WriteLine("loadbalance", "Skipped adding UploadedFilesPath & UploadedImagesPath file watcher for: " + site.SitePath);

                }

            }
            catch (Exception exp)
            {
                // The exception is logged and rethrown. Watchers created before the failure keep
                // raising events.
                ConsoleWriter.WriteLine(exp);
                throw;
            }
        }
        #endregion

        #region ILoadBalanceSync Members
        /// <summary>
        /// Resolves each distinct queued folder to its site and that site's database settings, then
        /// collects the load-balancer machines of those databases that pass a connection test. The
        /// returned names come from ServerCallManager after reconciliation, not straight from the
        /// probe results.
        /// </summary>
        public ValidatedRemoteServerListResponse GetValidatedRemoteServerList(
            List<LoadBalanceQueuedFile> itemsSelectedForLBSync)
        {
            DebugWriter.MarkMethodEntry();

            ValidatedRemoteServerListResponse response = new ValidatedRemoteServerListResponse();

            // Returns before taking the lock, so a shutdown is not delayed behind another caller's
            // server probing.
            if (LoadBalanceSync.StopLoadBalancing)
            {
                return response; // App shutting down, exit method
            }

            // Only one caller at a time resolves sites and probes servers.
            lock (_getValidatedRemoteServerListSyncLock)
            {
                Jallavik.FileSync.Common.DataConfiguration.SiteDbConfigurationList siteDbConfigList
                    = _siteDbCommonData.SiteDbConfigList;

                List<string> serverNames = new List<string>();

                // With a null or empty queue no sites are resolved, but the empty name list still
                // goes through reconciliation below.
                if (itemsSelectedForLBSync != null && itemsSelectedForLBSync.Count > 0)
                {
                    // get unique folder paths from itemsSelectedForLBSync
                    // use that to get site ids


                    List<string> folderPaths = itemsSelectedForLBSync.Where(p => p != null && !string.IsNullOrEmpty(p.WatchedFolderFullName))
                        .Select(p => p.WatchedFolderFullName).Distinct().ToList();

                    DebugWriter.WriteLine("loadbalance", string.Format("Found {0} distinct folder paths in work queue", folderPaths.Count));

                    for (int i = 0; i < folderPaths.Count; i++)
                    {
                        // A folder that matches no site is skipped. Its queued items get no site
                        // entry in the lookup and add no servers.
                        SiteConfigurationData siteConfigData = GetDatabaseForGivenPath(folderPaths[i]);

                        if (siteConfigData == null)
                        {
                            DebugWriter.WriteLine("loadbalance", "*********************************************************************************************");

                            DebugWriter.WriteLine(WriterCategories.Join("loadbalance","warning"), string.Format("siteConfigData is NULL for folder path '{0}'. This can happen when the service has not yet started up. Items queued up will not be synced.",
                                folderPaths[i]));

                            DebugWriter.WriteLine("loadbalance", "*********************************************************************************************");
                            continue;
                        }

                        // get and add folderPath+dbname key-value pair to response.SiteConfigDataLookUpByFolderPath
                        response.SiteConfigDataLookUpByFolderPath.Add(folderPaths[i], siteConfigData);

                        // Get site specific settings from cmssettings table from the databse
                        Jallavik.FileSync.Common.DataConfiguration.ServiceSpecificConfigData configData =
                            _siteDbCommonData.SiteDbConfigList.GetSiteDBSettingsForConnection(
                            siteDbConfigList,
                            siteConfigData.ConnectionInfo,
                            siteConfigData.SitePath);

                        // Missing database settings leave the folder in the lookup but add no
                        // servers for it.
                        if (configData == null)
                        {
                            DebugWriter.WriteLine("loadbalance", "*********************************************************************************************");

                            DebugWriter.WriteLine(WriterCategories.Join("loadbalance","warning"), string.Format("configData is NULL for ConnectionInfo={0}, SitePath={1}.",
                                ConnStringParser.GetSecureString(siteConfigData.ConnectionInfo), siteConfigData.SitePath));

                            DebugWriter.WriteLine("loadbalance", "*********************************************************************************************");
                        }
                        else
                        {
                            DebugWriter.WriteLine("loadbalance", "Going to call GetLiveRespondingLBServers().");
                            // The machine list for the site's database is probed. Servers that
                            // fail are removed and their status is updated in that database.
                            serverNames.AddRange(LoadBalanceSync.GetLiveRespondingLBServers(configData.Database, FileSyncUtils.GetLoadBalMachineList(configData.Database)));
                        }
                    }

                    
                }

                // Several sites can share a database or machines. Example: ["web1", "", "web2",
                // "web1"] becomes ["web1", "web2"].
                response.ServerNames = serverNames.Where(p=>!string.IsNullOrEmpty(p)).Distinct().ToList();

                // The validated names are handed to ServerCallManager, and the response list is
                // then replaced by that manager's own ordering.
                ServerCallManager.ReconcileCacheWithValidatedServers(response.ServerNames);
                response.ServerNames = ServerCallManager.GetServersInSequence();

                // The local host is removed only when more than one server is left, both as the
                // configured name and lower-cased. Example: with host "WEB1" and servers ["web1",
                // "web2"], the second Remove drops "web1". A lone local server is kept.
                if( response.ServerNames.Count > 1 )
                {
                    // Only to cut down local calls on entire environment.
                    response.ServerNames.Remove(ServiceConfiguration.GetHostName());
                    response.ServerNames.Remove(ServiceConfiguration.GetHostName().ToLower());
                }
            }

            return response;
        }

        /// <summary>
        /// Modifies and returns the same list it receives. The local host, recently cached servers
        /// and servers whose probe does not throw stay in the list. A server whose probe throws is
        /// removed and its error message is written as its machine status in the given database.
        /// </summary>
        public static List<string> GetLiveRespondingLBServers(string database, List<string> servers)
        {
            DebugWriter.MarkMethodEntry();

            // A null or empty list is returned unchanged without logging a count.
            if (servers == null || servers.Count == 0)
            {
                return servers;
            }

            string server = string.Empty;
            for (int i = 0; i < servers.Count; i++)
            {
                server = servers[i];

                // Check if server is same server, if yes, keep it without calling
                if (string.Compare(servers[i], ServiceConfiguration.GetHostName(), true) != 0)
                {
                    if (_serverValidationSuccessCache.ContainsKey(server))
                    {
                        DateTime lastValidatedTime = _serverValidationSuccessCache[server];

                        // if time is less than 5 mins, skip the check

                        if ((DateTime.UtcNow - lastValidatedTime).TotalMinutes < 5 )
                            continue;

                        // if server elapsed is greater than 5 minutes, remove from dictionary.
                        _serverValidationSuccessCache.Remove(server);
                    }

                    string endPoint = "http://" + server + ":8732/Jallavik.Sync.Communication/SyncLoadBalanceService2.svc";

                    try
                    {
                        // When the endpoint resolves to this machine, the in-process service is
                        // asked instead of opening a WCF channel. A false answer keeps the server
                        // in the list without caching it, so it is probed again next time.
                        if (EnvironmentHelper.IsLocalServerCall(endPoint))
                        {
                            if (new SyncLoadBalanceService().CanConnect())
                            {
                                _serverValidationSuccessCache.Add(server, DateTime.UtcNow);
                            }

                            continue;
                        }
                        else
                        {
                            // The channel manager is closed in finally whether CanConnect returns
                            // or throws. The performance counter counts each remote probe attempt.
                            ChannelManager<SyncLoadBalanceChannel> channelManager = new ChannelManager<SyncLoadBalanceChannel>();

                            try
                            {
                                SyncLoadBalanceChannel channel = channelManager.GetNonStreamedChannel(endPoint);

                                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                                if (channel.CanConnect())
                                {
                                    _serverValidationSuccessCache.Add(server, DateTime.UtcNow);
                                    // don't keep rechecking this server for a few more mins..
                                }
                            }
                            finally
                            {
                                channelManager.Close();
                            }
                        }
                    }
                    catch (EndpointNotFoundException exp)
                    {
                        // Removing the current item shifts the later ones down, so the index is
                        // stepped back to avoid skipping one. Example: [a, b, c] with b failing at
                        // i=1 becomes [a, c], and i returns to 1 pointing at c.
                        servers.Remove(server);
                        i--;
                        FileSyncUtils.UpdateLoadBalMachineStatus(database, server, exp.Message);

                        ConsoleWriter.WriteLine("loadbalance", "GetLiveRespondingLBServers() threw EndpointNotFoundException. " + exp.Message);
                    }
                    catch (Exception exp)
                    {
                        // Any other failure is handled in the same way as an unreachable endpoint.
                        // The server is dropped and its machine status is updated with the
                        // message.
                        servers.Remove(server);
                        i--;
                        FileSyncUtils.UpdateLoadBalMachineStatus(database, server, exp.Message);

                        ConsoleWriter.WriteLine("loadbalance", "GetLiveRespondingLBServers() threw generic exception." + exp.Message);
                    }
                }
            }

            DebugWriter.WriteLine("loadbalance", string.Format("{0} servers passed the connection test.", servers.Count));
            return servers;
        }

        /// <summary>
        /// Runs one client sync against one peer. Any status other than
        /// SynchronizeLibraryFilesCompleted is returned as it is, while that one is reported as
        /// StartLibraryLoadBalancingCompleted. The remote restart has already been sent inside
        /// StopLBSyncAndStartLBOnRemoteServer.
        /// </summary>
        public LoadBalancerQueueWorkHandler.ClientSyncStatus SyncLoadBalancerWorkQueue(
            string remoteServerName,
            Dictionary<string, SiteConfigurationData> siteConfigDataLookUpByFolderPath,
            List<LoadBalanceQueuedFile> itemsSelectedForLBSync,
            LoadBalancingProfile profile)
        {
            DebugWriter.MarkMethodEntry();

            try
            {
                if (LoadBalanceSync.StopLoadBalancing)
                {
                    DebugWriter.WriteLine("loadbalance", "Will not start client sync, as StopLoadBalancing flag is set.");
                    return LoadBalancerQueueWorkHandler.ClientSyncStatus.CancelledAsStopLoadBalancingFlagSet;
                }

                    LoadBalancerQueueWorkHandler.ClientSyncStatus status = StopLBSyncAndStartLBOnRemoteServer(
                        remoteServerName, siteConfigDataLookUpByFolderPath, itemsSelectedForLBSync, profile);

                    if (status != LoadBalancerQueueWorkHandler.ClientSyncStatus.SynchronizeLibraryFilesCompleted)
                        return status;

                return LoadBalancerQueueWorkHandler.ClientSyncStatus.StartLibraryLoadBalancingCompleted;
            }
            catch (Exception exp)
            {
                ConsoleWriter.WriteLine(exp);
                throw;
            }
        }

        /// <summary>
        /// Stops library load balancing on the peer, syncs the queued files, then restarts it. If
        /// the stop fails, the method returns before the try, so no restart is sent and no server
        /// call is logged. Once the stop succeeds, the finally always logs the call and sends the
        /// restart, even when the sync throws.
        /// </summary>
        private LoadBalancerQueueWorkHandler.ClientSyncStatus StopLBSyncAndStartLBOnRemoteServer(
            string remoteServerName, 
            Dictionary<string, SiteConfigurationData> siteConfigDataLookUpByFolderPath, 
            List<LoadBalanceQueuedFile> itemsSelectedForLBSync, 
            LoadBalancingProfile profile)
        {
            DebugWriter.MarkMethodEntry();

            SetLibraryLoadBalancingStatus stopLBResult = this.StopLibraryLoadBalancing(remoteServerName, profile);

            if (stopLBResult != SetLibraryLoadBalancingStatus.LibraryLoadBalancingStopped)
            {
                DebugWriter.WriteLine(WriterCategories.Join("loadbalance","warning"), "Returning as CouldNotStopRemoteLoadBalancer for " + remoteServerName);
                return LoadBalancerQueueWorkHandler.ClientSyncStatus.CouldNotStopRemoteLoadBalancer;
            }

            DateTime startTime = DateTime.UtcNow;

            try
            {
                LibraryFileLBSync syncManager = new LibraryFileLBSync();

                DebugWriter.WriteLine("loadbalance", string.Format("Going to call ConfigureSyncParamsAndSyncLBFiles() for server {0}.", remoteServerName));

                LBFileSyncOverallStatus syncResult =
                    syncManager.ConfigureSyncParamsAndSyncLBFiles(
                    remoteServerName,
                    itemsSelectedForLBSync,
                    siteConfigDataLookUpByFolderPath,
                    profile);

                // When the sync gave up because of concurrency, the peer is restarted, the thread
                // sleeps and the whole stop, sync and restart sequence is retried by recursion.
                // Each level's finally sends its own restart, so one retry sends the start command
                // three times in all. Retries continue as long as this status comes back.
                if (syncResult == LBFileSyncOverallStatus.WaitTimeExceededDueToConcurrency)
                {
                    DebugWriter.WriteLine(WriterCategories.Join("warning", "loadbalance"), "Sync cancelled as wait time exceeded 5 minutes. Going to start remote LB and sleep.");

                    StartLibraryLoadBalancingOnRemoteServer(remoteServerName, profile);

                    Random r = new Random();
                    // Random.Next excludes the upper bound, so the sleep is 60 to 199 whole
                    // seconds, for example 1000 * 137 = 137,000 ms.
                    Thread.Sleep( 1000 * r.Next(60, 200 ));
                    return StopLBSyncAndStartLBOnRemoteServer(remoteServerName, siteConfigDataLookUpByFolderPath, itemsSelectedForLBSync, profile);
                }

                return LoadBalancerQueueWorkHandler.ClientSyncStatus.SynchronizeLibraryFilesCompleted;
            }
            catch (Exception exp)
            {
                ConsoleWriter.WriteLine(exp, new object[] { remoteServerName, siteConfigDataLookUpByFolderPath, itemsSelectedForLBSync, profile});
                throw;
            }
            finally
            {
                ServerCallManager.LogServerCall(remoteServerName, startTime, DateTime.UtcNow);
                StartLibraryLoadBalancingOnRemoteServer(remoteServerName, profile);
            }
        }

        /// <summary>
        /// Sends the start command to the peer's file sync service, which is not the endpoint used
        /// for connection tests. The two flags are the reverse of those StopLibraryLoadBalancing
        /// passes, and the returned status is ignored. When this runs from a finally, any exception
        /// it rethrows replaces an exception already propagating.
        /// </summary>
        private void StartLibraryLoadBalancingOnRemoteServer(string remoteServerName, LoadBalancingProfile profile)
        {
            DebugWriter.MarkMethodEntry(remoteServerName, profile);

            string endPoint;
            DateTime startTime = DateTime.UtcNow;
            try
            {
                endPoint = "http://" + remoteServerName + ":8732/Jallavik.Sync.SyncServices/FileSyncService2.svc";

                DebugWriter.WriteLine("loadbalance", string.Format("Calling SendLoadBalancerControlCommand() for URL={0}, Server={1}.", endPoint, remoteServerName));
                LoadBalancerController.SendCommand(endPoint, remoteServerName, true, false, profile);

            }
            catch (Exception exp)
            {
                ConsoleWriter.WriteLine(exp, new object[]{ remoteServerName, profile});
                throw;
            }
            finally
            {
                ServerCallManager.LogServerCall(remoteServerName, startTime, DateTime.UtcNow);
            }
        }

        private SetLibraryLoadBalancingStatus StopLibraryLoadBalancing(string remoteServerName, LoadBalancingProfile profile)
        {
            DebugWriter.MarkMethodEntry(remoteServerName, profile);

            try
            {
                // Only the LibraryLoadBalancingStopped status lets the caller go on to sync files.
                // Exceptions are logged with the server name and rethrown to the caller.
                string endPoint = "http://" + remoteServerName + ":8732/Jallavik.Sync.SyncServices/FileSyncService2.svc";

                DebugWriter.WriteLine("loadbalance", string.Format("Calling SendLoadBalancerControlCommand() for URL={0}, Server={1}.", endPoint, remoteServerName));
                return LoadBalancerController.SendCommand(endPoint, remoteServerName, false, true, profile);
            }
            catch (Exception exp)
            {
                ConsoleWriter.WriteLine("loadbalance", string.Format("Exception when StopLibraryLoadBalancing() for remoteServerName={0}", remoteServerName));
                ConsoleWriter.WriteLine(exp, new object[] { remoteServerName, profile});
                throw;
            }
        }

        /// <summary>
        /// Gets the site configuration to which given folder belongs
        /// </summary>
        /// <param name="filePath">String containing the folder path</param>
        /// <returns>
        /// Success: Site configuration data
        /// Failure: null
        /// </returns>
        private SiteConfigurationData GetDatabaseForGivenPath(string filePath)
        {
            DebugWriter.MarkMethodEntry();
            try
            {

            if (string.IsNullOrEmpty(filePath))
            {
                DebugWriter.WriteLine("loadbalance", "filePath is NULL or EMPTY.");
                return null;
            }

            // Before StartFileSystemWatchers has loaded the site list, every path resolves to
            // null.
            if (_allValidSitesConfigData == null || _allValidSitesConfigData.Count == 0)
            {
                DebugWriter.WriteLine("loadbalance", "_allValidSitesConfigData is NULL or EMPTY.");
                return null;
            }

                SiteConfigurationData data = null;
                data = _allValidSitesConfigData.Where(site =>
                {
                    if (site != null
                        && site.UploadedFilesPath != null
                        && site.UploadedImagesPath != null
                        && site.AssetsPath != null
                        && site.PrivateAssetsPath != null

                        && ((site.UploadedFilesPath.ToLower().TrimEnd(new[] { '\\' }) == filePath.ToLower().TrimEnd(new[] { '\\' }))
                        || (site.UploadedImagesPath.ToLower().TrimEnd(new[] { '\\' }) == filePath.ToLower().TrimEnd(new[] { '\\' }))
                        || (site.AssetsPath.ToLower().TrimEnd(new[] { '\\' }) == filePath.ToLower().TrimEnd(new[] { '\\' }))
                        || (site.PrivateAssetsPath.ToLower().TrimEnd(new[] { '\\' }) == filePath.ToLower().TrimEnd(new[] { '\\' }))))
                    {
                        return true;
                    }

                    return false;
                }).FirstOrDefault();
                            
                return data;
            }
            catch (Exception exp)
            {
                ConsoleWriter.WriteLine(exp, new object[] { filePath});
                throw;
            }
        }

        #endregion
        #region IDisposable Members

        /// <summary>
        /// To dispose the memory.
        /// </summary>
        private void DisposeFileSystemWatchers(Dictionary<string, FileSystemWatcher> dictionary)
        {
            // Disposes each non-null watcher and then clears the dictionary. A later
            // StartFileSystemWatchers call would therefore create new watchers for every folder.
            if (dictionary != null)
            {
                foreach (KeyValuePair<string, FileSystemWatcher> keyValuePair in dictionary)
                {
                    // Now we don't need events, deregister all the handlers
                    if (keyValuePair.Value != null)
                    {
                        keyValuePair.Value.Created -= LBFileWatcherEventHandler.OnUploadedImageChanged;
                        keyValuePair.Value.Changed -= LBFileWatcherEventHandler.OnUploadedImageChanged;
                        keyValuePair.Value.Deleted -= LBFileWatcherEventHandler.OnUploadedImageDeleted;
                        keyValuePair.Value.Renamed -= LBFileWatcherEventHandler.OnUploadedImageRenamed;

                        keyValuePair.Value.Dispose();
                    }
                }

                dictionary.Clear();
            }
        }

        /// <summary>
        /// All state here is static, so disposing any one instance stops the shared timer and
        /// disposes the watchers that every other instance also uses.
        /// </summary>
        public void Dispose()
        {
            if (_fileWatcherEnableTimer != null)
            {
                _fileWatcherEnableTimer.Stop();
                _fileWatcherEnableTimer.Dispose();
            }

            this.DisposeFileSystemWatchers(_currentAssetWatchers);
            this.DisposeFileSystemWatchers(_currentPrivateAssetWatchers);
            this.DisposeFileSystemWatchers(_currentUploadedFileWatchers);
            this.DisposeFileSystemWatchers(_currentUploadedImageWatchers);           
        }

        #endregion
    }
}
