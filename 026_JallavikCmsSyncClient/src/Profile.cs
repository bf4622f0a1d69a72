/*
 * Holds the settings of one sync profile and carries them to the data provider and the sync
 * service proxy. Save, Delete, Pause and Resume store the profile and keep its service schedule in
 * step with it. The Sync, SyncContent and SyncPackage calls first refuse to start while another
 * profile is syncing, then pass the profile to the proxy. GetSynchronizableFiles walks a local
 * folder through the same ignore rules and filters the profile defines. ToScheduleInfo flattens
 * the profile and its parent relationship into a ScheduleInfo record. Filters, Schedule and Parent
 * start out null and must be set before the members that read them are used.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.IO;
using Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;
using static Jallavik.FileSync.Common.ContentOrFolderSync;

namespace Jallavik.Cms.Sync.Client
{
    /// <summary>
    /// Represents a single profile within the object model hierarchy.
    /// </summary>
    [Serializable()]
    public class Profile : ProfileBase
    {
        #region Members

        /// <summary>
        /// Characters a file filter may not contain. '*' is not in the list, so a filter such as
        /// "*.aspx" is allowed; MatchesFilter treats a leading '*' as a wildcard.
        /// </summary>
        private const string FilenameBlacklist = @"\/:?<>|";
        /// <summary>
        /// Characters a directory filter may not contain. Unlike the file list this one includes
        /// '*' and '"' but not '\'.
        /// </summary>
        private const string DirectoryBlacklist = @"/:?*<>|""";
        /// <summary>
        /// Wraps an escaped character list in a negated class anchored at both ends, so a filter
        /// matches only if it has at least one character and none of the listed ones; an empty
        /// filter fails.
        /// </summary>
        private const string BlacklistPatternFormat = @"^[^{0}]+$";
        private static readonly string FilenameBlacklistPattern;
        private static readonly string DirectoryBlacklistPattern;

        #endregion

        #region Constructors

        /// <summary>
        /// Builds both blacklist patterns once per type. Regex.Escape keeps characters such as '\',
        /// '?' and '|' literal inside the class.
        /// </summary>
        static Profile()
        {
            FilenameBlacklistPattern = string.Format(BlacklistPatternFormat, Regex.Escape(FilenameBlacklist));
            DirectoryBlacklistPattern = string.Format(BlacklistPatternFormat, Regex.Escape(DirectoryBlacklist));
        }
        /// <summary>
        /// Sets the defaults for a new profile: nothing selected to sync, pull from the remote site
        /// with last write wins, UTC times and no recorded run.
        /// </summary>
        public Profile()
        {
            this.Parent = null;
            this.IsDefault = false;
            this.LastFullSync = DateTime.MinValue; // DateTime.MinValue => never
            this.LastRunMessage = string.Empty;
            this.ConflictResolution = CmsConflictResolutionPolicy.LastWriteWins;
            this.Direction = SyncClientSyncDirection.FromRemote;
            this.SynchronizeBinaries = false;
            this.SynchronizeDatabase = false;
            this.SynchronizeTemplates = false;
            this.SynchronizeWorkarea = false;
            this.SynchronizePackage = false;
            this.SynchronizeUGC = false;
            this.IsUtc = true;
            // Filters stays null here, yet Validate, ToScheduleInfo and the ignore checks read
            // Filters.Type or Filters.Files without a null check, so callers must assign it first.
            this.Filters = null;
            // Save reads Schedule.Recurrence and Pause/Resume write Schedule.NextRunTime, so a
            // schedule must be assigned before those calls.
            this.Schedule = null;
            this.UserTimeZone = "Coordinated Universal Time";
            this.SyncImpediments = new List<ImpedimentDetail>();
        }

        #endregion

        #region Properties

        public List<ImpedimentDetail> SyncImpediments
        {
            get;
            set;
        }
        public long UserId
        {
            get;
            set;
        }
        public string UserTimeZone { 
            get;
            set;
        }
        /// <summary>
        /// The relationship that owns this profile; ClearStatus, ToScheduleInfo and the name check
        /// in Validate all reach through it to sites and ids.
        /// </summary>
        public Relationship Parent
        {
            get;
            set;
        }
        public bool IsDefault
        {
            get;
            set;
        }
        /// <summary>
        /// DateTime.MinValue marks a profile that has never completed a full sync; LastRunResult
        /// relies on that marker.
        /// </summary>
        public DateTime LastFullSync
        {
            get;
            set;
        }
        /// <summary>
        /// Derives the result of the last run: no full sync yet gives None; otherwise an empty
        /// message gives Success and any message gives Failed. For example, a past LastFullSync
        /// with LastRunMessage "Timeout" reports Failed.
        /// </summary>
        public SyncResult LastRunResult
        {
            get
            {
                SyncResult result = SyncResult.None;
                if (this.LastFullSync > DateTime.MinValue)
                {
                    if (string.IsNullOrEmpty(this.LastRunMessage))
                    {
                        result = SyncResult.Success;
                    }
                    else
                    { 
                        result = SyncResult.Failed;
                    }
                }
                return result;
            }
        }
        public string LastRunMessage
        {
            get;
            set;
        }
        public CmsConflictResolutionPolicy ConflictResolution
        {
            get;
            set;
        }
        public CmsConflictResolutionPolicy LoadBalancedConflictResolution
        {
            get;
            set;
        }
        public SyncClientSyncDirection Direction
        {
            get;
            set;
        }
        public bool SynchronizeDatabase
        {
            get;
            set;
        }
        /// <summary>
        /// Validate rejects a profile that sets this together with database, templates, package,
        /// assets, private assets, uploaded files or uploaded images.
        /// </summary>
        public bool SynchronizeWorkarea
        {
            get;
            set;
        }
        public bool SynchronizeTemplates
        {
            get;
            set;
        }
        /// <summary>
        /// Controls whether BIN folders are walked by GetSynchronizableFiles and sets the syncbin
        /// flag on the templates item in ToScheduleInfo; on its own it also satisfies Validate's
        /// need for at least one sync item.
        /// </summary>
        public bool SynchronizeBinaries
        {
            get;
            set;
        }
        /// <summary>
        /// When set, Delete removes the profile through the package-profile path instead of the
        /// ordinary one.
        /// </summary>
        public bool SynchronizePackage
        {
            get;
            set;
        }
        /// <summary>
        /// Sent as a separate "ugc" scope item in ToScheduleInfo; Validate removes SyncDBScope.UGC
        /// from Scope when this is set, so the scope is not carried twice.
        /// </summary>
        public bool SynchronizeUGC
        {
            get;
            set;
        }
        public bool SynchronizeAssets
        {
            get;
            set;
        }
        public bool SynchronizePrivateAssets
        {
            get;
            set;
        }
        public bool SynchronizeUploadedImages
        {
            get;
            set;
        }
        public bool SynchronizeUploadedFiles
        {
            get;
            set;
        }
        public List<long> PackageContent
        {
            get;
            set;
        }
        public bool IsUtc
        {
            get;
            set;
        }
        /// <summary>
        /// File and directory name filters whose Type picks Include, Exclude or None behaviour in
        /// IgnoreDirectory, IgnoreFile and Validate.
        /// </summary>
        public Filter Filters
        {
            get;
            set;
        }
        public bool AllowRestoration
        {
            get;
            set;
        }
        public Schedule Schedule
        {
            get;
            set;
        }
        /// <summary>
        /// Database scopes; ToScheduleInfo only writes them when SynchronizeDatabase is set. Not
        /// initialized by the constructor, so it may be null.
        /// </summary>
        public List<SyncDBScope> Scope
        {
            get;
            set;
        }
        public SyncPreviewType PreviewType { get; set; }
        public Guid PackageId { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Loads a stored profile by id through a fresh data provider; no caching happens here.
        /// </summary>
        public static Profile GetProfile(long profileId)
        {
            ISyncDataProvider dataProvider = DataProviderFactory.Create();
            return dataProvider.GetProfile(profileId);
        }
        /// <summary>
        /// Validation runs first, so an invalid profile throws before anything is stored or any
        /// schedule is changed.
        /// </summary>
        public void Save()
        {
            this.Validate();

            ISyncDataProvider dataProvider = DataProviderFactory.Create();
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();

            // A negative Id marks a profile that has not been stored yet and is inserted; any
            // other Id is treated as existing.
            if (this.Id < 0)
            {
                dataProvider.AddProfile(this);
            }
            else
            {
                // The old service schedule is cancelled before the update, so a changed or removed
                // recurrence does not leave the previous schedule running.
                proxy.CancelSchedule(this);
                dataProvider.UpdateProfile(this);
            }
            // A schedule is registered again only for a recurring profile; with
            // ScheduleInterval.None the profile stays unscheduled after an update.
            if (this.Schedule.Recurrence != ScheduleInterval.None)
            {
                proxy.SetSchedule(this);
            }
        }
        /// <summary>
        /// Cancels the service schedule before removing the stored profile; SynchronizePackage
        /// picks which delete call the data provider gets.
        /// </summary>
        public void Delete()
        {
            ISyncDataProvider dataProvider = DataProviderFactory.Create();
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();

            proxy.CancelSchedule(this);
            if (this.SynchronizePackage == false)
            {
                dataProvider.DeleteProfile(this.Id);
            }
            else
            {
                dataProvider.DeletePackageProfile(this.Id);
            }
        }
        /// <summary>
        /// Save can register the schedule again for a recurring profile, so the cancel after it is
        /// what leaves a paused profile without a running schedule.
        /// </summary>
        public void Pause()
        {
            this.Status = ProfileStatus.Paused;
            this.Save();

            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            proxy.CancelSchedule(this);

            ISyncDataProvider dataProvider = DataProviderFactory.Create();
            // NextRunTime is reread from storage after the schedule change so the in-memory
            // profile shows what the store now holds.
            this.Schedule.NextRunTime = dataProvider.GetNextRunTime(this.Id);
        }
        /// <summary>
        /// Marks the profile active, stores it and registers its schedule with the service. For a
        /// recurring profile Save has already called SetSchedule once, so the call below is a
        /// second one; for a non-recurring profile it is the only one.
        /// </summary>
        public void Resume()
        {
            this.Status = ProfileStatus.Active;
            this.Save();

            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            proxy.SetSchedule(this);

            ISyncDataProvider dataProvider = DataProviderFactory.Create();
            this.Schedule.NextRunTime = dataProvider.GetNextRunTime(this.Id);
        }
        public SyncPreviewData Preview()
        {
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            return proxy.GetSynchronizationPreview(this);
        }
        public SynchronizationStatus GetStatus()
        {
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            return proxy.GetSynchronizationStatus(this);
        }
        /// <summary>
        /// Resets the service's stored sync status for this profile on the local site path; needs
        /// Parent and its LocalSite to be set.
        /// </summary>
        public void ClearStatus()
        {
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            proxy.ResetSynchronizationStatus(this.Id, this.Parent.LocalSite.SitePath);
        }

        #region content sync
        /// <summary>
        /// Starts a sync of one content item, passing the folder path looked up from folderId
        /// rather than the id itself.
        /// </summary>
        public void SyncContent(long contentId, int languageId, long folderId, long userId, long profileId)
        {
            // When the sync queue is enabled at the EWS level the in-progress check is skipped, so
            // a request can be passed on while another profile is running.
            if (!SyncQueue.IsQueueEnabledAtEWSLevel())
            {
                Profile activeProfile = Relationship.IsSynchronizationInProgress();
                if (activeProfile != null)
                {
                    // The profile that is already running is attached to the exception so callers
                    // can report which one blocks the request.
                    throw new SynchronizationInProgressException("Synchronization is already in progress.")
                    {
                        Profile = activeProfile
                    };
                }
            }

            ISyncDataProvider dataProvider = DataProviderFactory.Create();
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            proxy.SynchronizeContent(this, contentId, languageId, dataProvider.GetFolderPathForID(folderId), userId, profileId);
        }
        /// <summary>
        /// Unlike SyncContent, this always refuses to start while any profile is syncing, whatever
        /// the queue setting.
        /// </summary>
        public void SyncAssetContent(long contentId, int languageId, long folderId, long userId, long profileId, string assetId, string assetVersion)
        {
            Profile activeProfile = Relationship.IsSynchronizationInProgress();
            if (activeProfile != null)
            {
                throw new SynchronizationInProgressException("Synchronization is already in progress.")
                {
                    Profile = activeProfile
                };
            }
            ISyncDataProvider dataProvider = DataProviderFactory.Create();
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            proxy.SynchronizeAssetContent(this, contentId, languageId, dataProvider.GetFolderPathForID(folderId), userId, profileId, assetId, assetVersion);
        }

        /// <summary>
        /// Syncs one library file; like SyncAssetContent it always runs the in-progress check.
        /// fileFolderType may be null and is passed on unchanged.
        /// </summary>
        public void SyncLibraryFileContent(long contentId, int languageId, long folderId, long userId, long profileId, FolderToSync? fileFolderType, string fileRelativeUrl)
        {
            Profile activeProfile = Relationship.IsSynchronizationInProgress();
            if (activeProfile != null)
            {
                throw new SynchronizationInProgressException("Synchronization is already in progress.")
                {
                    Profile = activeProfile
                };
            }
            ISyncDataProvider dataProvider = DataProviderFactory.Create();
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            proxy.SynchronizeLibraryFileContent(this, contentId, languageId, dataProvider.GetFolderPathForID(folderId), userId, profileId, fileFolderType, fileRelativeUrl);
        }
        #endregion

        /// <summary>
        /// Starts a headless background thread to synchronize the specified folder's contents as defined by the profile's configuration.
        /// </summary>
        /// <param name="folderId">EWS folder id to synchronize.</param>
        /// <param name="userId">EWS user id of the user account the sync job will authenticate as.</param>
        public void Sync(long folderId, long userId, long profileId)
        {
            // The same queue rule as SyncContent: with the EWS-level queue enabled, a folder sync
            // is passed on even if another profile is running.
            if (!SyncQueue.IsQueueEnabledAtEWSLevel())
            {
                // Check for existing synchronization in progress.
                Profile activeProfile = Relationship.IsSynchronizationInProgress();
                if (activeProfile != null)
                {
                    throw new SynchronizationInProgressException("Synchronization is already in progress.")
                    {
                        Profile = activeProfile
                    };
                }
            }

            // Initiate synchronization
            ISyncDataProvider dataProvider = DataProviderFactory.Create();

            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            proxy.Synchronize(
                this, 
                folderId, 
                dataProvider.GetFolderPathForID(folderId), 
                userId, 
                profileId 
                );
        }
        /// <summary>
        /// Shortcut for Sync(userId, true), which asks the service for a forced initial sync
        /// instead of a normal one.
        /// </summary>
        public void ForceSync(long userId)
        {
            this.Sync(userId, true);
        }
        public void Sync(long userId)
        {
            this.Sync(userId, false);
        }
        public void Sync(long userId, bool forceInitialSync)
        {
            if (!SyncQueue.IsQueueEnabledAtEWSLevel())
            {
                // Check for existing synchronization in progress.
                Profile activeProfile = Relationship.IsSynchronizationInProgress();
                if (activeProfile != null)
                {
                    throw new SynchronizationInProgressException("Synchronization is already in progress.")
                    {
                        Profile = activeProfile
                    };
                }
            }
            // The stored status is reset before the new run starts, so a status query afterwards
            // does not show the previous run's result.
            this.ClearStatus();

            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            if (forceInitialSync)
            {
                proxy.ForceInitialSync(this, userId);
            }
            else
            {
                proxy.Synchronize(this, userId);
            }
        }

        /// <summary>
        /// Starts a headless background thread to synchronize the specified package as defined by the profile's configuration.
        /// </summary>
        /// <param name="packageCriteria">Criteria describing the package to synchronize.</param>
        /// <param name="userId">EWS user id of the user account the sync job will authenticate as.</param>
       public void SyncPackage(PackageSyncCriteria packageCriteria, long userId, long profileId)
       {
           // Package syncs follow the same queue rule: the in-progress check runs only when the
           // EWS-level queue is off.
           if (!SyncQueue.IsQueueEnabledAtEWSLevel())
           {
               // Check for existing synchronization in progress.
               Profile activeProfile = Relationship.IsSynchronizationInProgress();
               if (activeProfile != null)
               {
                   throw new SynchronizationInProgressException("Synchronization is already in progress.")
                   {
                       Profile = activeProfile
                   };
               }
           }
            // Initiate synchronization
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            // The criteria are wrapped in a new envelope holding only PackageCriteria before they
            // reach the proxy.
            proxy.SynchronizePackage(this, new PackageSyncEnvelope { PackageCriteria = packageCriteria }, userId, profileId);
        }

        /// <summary>
        /// Starts a headless background thread to synchronize the specified template files.
        /// </summary>
        /// <param name="files">Template files to synchronize.</param>
        /// <param name="userId">EWS user id of the user account the sync job will authenticate as.</param>
        public void Sync(List<string> files, long userId, long profileId)
        {
            // Check for existing synchronization in progress.
            Profile activeProfile = Relationship.IsSynchronizationInProgress();
            // Template syncs always check for a running sync, whatever the queue setting.
            if (activeProfile != null)
            {
                throw new SynchronizationInProgressException("Synchronization is already in progress.")
                {
                    Profile = activeProfile
                };
            }

            // Initiate synchronization
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();
            proxy.SynchronizeTemplates(this, files, userId, profileId);
        }

        /// <summary>
        /// Builds a tree of the directory's entries that pass the ignore rules, subdirectories
        /// first and then files. Returns null if the directory does not exist. Non-recursive calls
        /// give subdirectory nodes with no child list.
        /// </summary>
        public FileSyncNode GetSynchronizableFiles(string directory, bool recursive)
        {
            FileSyncNode topLevelNode = null;

            if (Directory.Exists(directory))
            {
                topLevelNode = new FileSyncNode();
                topLevelNode.Name = Path.GetFileName(directory);
                topLevelNode.Path = directory;
                topLevelNode.IsDirectory = true;
                topLevelNode.Nodes = new List<FileSyncNode>();

                // Check for files/sub-directories matching the current sync profile's configuration.

                // Sub-directories
                string[] subdirs = Directory.GetDirectories(directory);
                foreach (string subdir in subdirs)
                {
                    // A skipped subdirectory is left out with everything below it; its contents
                    // are never walked.
                    if (!IgnoreDirectory(subdir))
                    {
                        FileSyncNode subNode = null;
                        if (recursive)
                        {
                            // The recursive call returns null only if the subdirectory no longer
                            // exists by the time it is checked, which the null test below handles.
                            subNode = GetSynchronizableFiles(subdir, true);
                        }
                        else
                        {
                            subNode = new FileSyncNode();
                            subNode.IsDirectory = true;
                            subNode.Name = Path.GetFileName(subdir);
                            subNode.Path = subdir;
                        }
                        if (subNode != null)
                        {
                            topLevelNode.Nodes.Add(subNode);
                        }
                    }
                }

                // Files
                string[] files = Directory.GetFiles(directory);
                // Each file node is a leaf; files are kept or dropped by IgnoreFile, which applies
                // the file filters rather than the directory ones.
                foreach (string fileName in files)
                {
                    if (!IgnoreFile(fileName))
                    {
                        FileSyncNode fileNode = new FileSyncNode();
                        fileNode.IsDirectory = false;
                        fileNode.Name = Path.GetFileName(fileName);
                        fileNode.Path = fileName;
                        topLevelNode.Nodes.Add(fileNode);
                    }
                }
            }

            return topLevelNode;
        }
            /// <summary>
            /// Asks the service proxy to run DCC for this profile and returns the number it hands
            /// back, stored as syncLog.
            /// </summary>
            public long RunDCC()
        {
            long syncLog = 0;
            IJallavikServiceProxy proxy = ServiceProxyFactory.Create();

            syncLog = proxy.RunDCC(this);

            return syncLog;

        }
        /// <summary>
        /// Copies the profile and its parent relationship's local and remote site settings into a
        /// ScheduleInfo. Throws InvalidOperationException without a parent; Filters must also be
        /// set, as Files and Directories are read from it.
        /// </summary>
        public ScheduleInfo ToScheduleInfo()
        {
            // Validate all of the specified information to ensure we'll be creating a complete query string

            if (this.Parent == null)
            {
                throw new InvalidOperationException("Trigger action data cannot be generated without a parent relationship.");
            }

            ScheduleInfo scheduleInfo = new ScheduleInfo();
            
            scheduleInfo.ConflictPolicy = LegacyDataParser.ConvertConflictResolutionPolicy(this.ConflictResolution);
            scheduleInfo.IsDownloadUpload = bool.FalseString;
            scheduleInfo.LocalSite = this.Parent.LocalSite.ConnectionString;
            scheduleInfo.RemoteSite = this.Parent.RemoteSite.ConnectionString;
            scheduleInfo.SiteUrl = this.Parent.LocalSite.ServiceEndpoint;
            scheduleInfo.RemoteUrl = this.Parent.RemoteSite.ServiceEndpoint;

            scheduleInfo.SyncDirection = Jallavik.FileSync.Common.LegacyDataParser.ConvertSyncDirection(this.Direction);
            scheduleInfo.RemoteScheduleId = this.Parent.RemoteRelationshipId.ToString();
            // A folder id of zero or less is written as null, so the field is omitted rather than
            // sent as "0".
            scheduleInfo.MultiSiteFolderId = (this.Parent.MultiSiteFolderId > 0) ? this.Parent.MultiSiteFolderId.ToString() : null;
            
            scheduleInfo.LocalSiteConfigData = new ScheduleInfoLocalSiteConfigData();
            scheduleInfo.LocalSiteConfigData.AssetLibraryPath = this.Parent.LocalSite.AssetLibraryPath;
            scheduleInfo.LocalSiteConfigData.AssetsPath = this.Parent.LocalSite.AssetsPath;
            scheduleInfo.LocalSiteConfigData.LocalAddress = this.Parent.LocalSite.Address;
            // A local site with no address falls back to the host name from service configuration;
            // the site address below does the same. The remote address has no such fallback.
            if (scheduleInfo.LocalSiteConfigData.LocalAddress == null)
            {
                scheduleInfo.LocalSiteConfigData.LocalAddress = Jallavik.WindowsServices.Common.ServiceConfiguration.GetHostName();
            }
            scheduleInfo.LocalSiteConfigData.LocalSiteAddress = this.Parent.LocalSite.SiteAddress;
            if (scheduleInfo.LocalSiteConfigData.LocalSiteAddress == null)
            {
                scheduleInfo.LocalSiteConfigData.LocalSiteAddress = Jallavik.WindowsServices.Common.ServiceConfiguration.GetHostName();
            }
            scheduleInfo.LocalSiteConfigData.PrivateAssetsPath = this.Parent.LocalSite.PrivateAssetsPath;
            scheduleInfo.LocalSiteConfigData.SitePath = this.Parent.LocalSite.SitePath;
            scheduleInfo.LocalSiteConfigData.UploadedFilesPath = this.Parent.LocalSite.UploadedFilesPath;
            scheduleInfo.LocalSiteConfigData.UploadedImagesPath = this.Parent.LocalSite.UploadedImagesPath;
            scheduleInfo.LocalSiteConfigData.WebSitePath = this.Parent.LocalSite.SiteUrl;
            scheduleInfo.LocalSiteConfigData.WorkareaPath = this.Parent.LocalSite.WorkareaPath;
            
            scheduleInfo.RemoteSiteConfigData = new ScheduleInfoRemoteSiteConfigData();
            scheduleInfo.RemoteSiteConfigData.AssetLibraryPath = this.Parent.RemoteSite.AssetLibraryPath;
            scheduleInfo.RemoteSiteConfigData.AssetsPath = this.Parent.RemoteSite.AssetsPath;
            scheduleInfo.RemoteSiteConfigData.PrivateAssetsPath = this.Parent.RemoteSite.PrivateAssetsPath;
            scheduleInfo.RemoteSiteConfigData.RemoteAddress = this.Parent.RemoteSite.Address;
            scheduleInfo.RemoteSiteConfigData.SitePath = this.Parent.RemoteSite.SitePath;
            scheduleInfo.RemoteSiteConfigData.UploadedFilesPath = this.Parent.RemoteSite.UploadedFilesPath;
            scheduleInfo.RemoteSiteConfigData.UploadedImagesPath = this.Parent.RemoteSite.UploadedImagesPath;
            scheduleInfo.RemoteSiteConfigData.WebSitePath = this.Parent.RemoteSite.SiteUrl;
            scheduleInfo.RemoteSiteConfigData.WorkareaPath = this.Parent.RemoteSite.WorkareaPath;

            ScheduleInfoFiles files = null;
            // Joins the file filters into one comma-separated value, e.g. ["*.aspx", "*.css"]
            // becomes "*.aspx,*.css". A comma is added only once Value holds text, so there is no
            // leading comma.
            if (this.Filters.Files != null)
            {
                files = new ScheduleInfoFiles();

                files.filter = Jallavik.FileSync.Common.LegacyDataParser.ConvertFilterType(this.Filters.Type);
                foreach (string s in this.Filters.Files)
                {
                    if (!string.IsNullOrEmpty(files.Value))
                    {
                        files.Value += ",";
                    }
                    files.Value += s;
                }
            }
            scheduleInfo.Files = files;

            ScheduleInfoDirectories directories = null;
            // Directory filters are joined the same way and share the same filter type as the
            // files.
            if (this.Filters.Directories != null)
            {
                directories = new ScheduleInfoDirectories();

                directories.filter = Jallavik.FileSync.Common.LegacyDataParser.ConvertFilterType(this.Filters.Type);
                foreach (string s in this.Filters.Directories)
                {
                    if (!string.IsNullOrEmpty(directories.Value))
                    {
                        directories.Value += ",";
                    }
                    directories.Value += s;
                }
            }
            scheduleInfo.Directories = directories;

            List<ScheduleInfoItem> items = new List<ScheduleInfoItem>();
            // Core sync items are written in a fixed order: database, templates, workarea. An
            // unset flag adds no item, so the array can be empty.
            if (this.SynchronizeDatabase)
            {
                ScheduleInfoItem item = new ScheduleInfoItem();
                item.Value = "database";
                items.Add(item);
            }
            if (this.SynchronizeTemplates)
            {
                ScheduleInfoItem item = new ScheduleInfoItem();
                item.Value = "templates";
                // Only the templates item carries the binaries flag, written as the strings "True"
                // or "False".
                if (this.SynchronizeBinaries)
                {
                    item.syncbin = bool.TrueString;
                }
                else
                {
                    item.syncbin = bool.FalseString;
                }
                items.Add(item);
            }
            if (this.SynchronizeWorkarea)
            {
                ScheduleInfoItem item = new ScheduleInfoItem();
                item.Value = "workarea";
                items.Add(item);
            }
            scheduleInfo.SyncItems = items.ToArray();

            // Extended sync items
            List<ScheduleInfoItem> exItems = new List<ScheduleInfoItem>();
            if (this.SynchronizeAssets)
            {
                exItems.Add(new ScheduleInfoItem() { Value = "assets" });
            }
            if (this.SynchronizePrivateAssets)
            {
                exItems.Add(new ScheduleInfoItem() { Value = "privateassets" });
            }
            if (this.SynchronizeUploadedImages)
            {
                exItems.Add(new ScheduleInfoItem() { Value = "uploadedimages" });
            }
            if (this.SynchronizeUploadedFiles)
            {
                exItems.Add(new ScheduleInfoItem() { Value = "uploadedfiles" });
            }

            // Always marked as having extended values, even when no extended item is set and the
            // array is empty.
            scheduleInfo.HasExtendedValue = bool.TrueString;
            scheduleInfo.ExtendedSyncItems = exItems.ToArray();
            // end extended sync items

            List<ScheduleInfoScopeItem> scopeItems = new List<ScheduleInfoScopeItem>();
            // Database scopes are written only when database sync is on; with it off, Scope is
            // ignored even if it holds entries.
            if (this.SynchronizeDatabase && this.Scope != null)
            {
                foreach (SyncDBScope scope in this.Scope)
                {
                    scopeItems.Add(new ScheduleInfoScopeItem() { Value = scope.ToString() });
                }
            }
            // UGC is appended after any database scopes, as its own item and independent of
            // SynchronizeDatabase.
            if (this.SynchronizeUGC)
            {
                scopeItems.Add(new ScheduleInfoScopeItem() { Value = "ugc" });
            }
            scheduleInfo.ScopeItems = scopeItems.ToArray();

            return scheduleInfo;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Decides whether a subdirectory is left out. Fixed system folder names are checked first,
        /// then BIN when binaries are off, then the directory filters. Only when neither of the
        /// first two applies do the filters decide.
        /// </summary>
        private bool IgnoreDirectory(string path)
        {
            bool ignore = false;

            DirectoryInfo dirInfo = new DirectoryInfo(path);
            // Only the last path segment is compared, in upper case, so "Workarea" and "WORKAREA"
            // are treated the same.
            string dirPath = dirInfo.Name.ToUpperInvariant();

            // Skip known ignorable directories.
            if (dirPath == "ASSETS" || 
                dirPath == "PRIVATEASSETS" || 
                dirPath == "UPLOADEDFILES" || 
                dirPath == "UPLOADEDIMAGES" || 
                dirPath == "WORKAREA" || 
                dirPath == "APP_WEBREFERENCES" ||
                dirPath == "APP_GLOBALRESOURCES" ||
                dirPath == "LATESTCHANGES" ||
                dirPath == "EKTSYNCSTATUS")
            {
                ignore = true;
            }
            // Check whether or not to skip BIN directory as per user's preference.
            else if (!this.SynchronizeBinaries && dirPath == "BIN")
            {
                ignore = true;
            }
            // Check filters.
            else
            {
                // Include keeps only matching names and Exclude drops matching ones; any other
                // filter type leaves ignore false. With Include and no directory filters,
                // MatchesFilter returns false, so every such directory is skipped.
                switch (this.Filters.Type)
                {
                    case FilterType.Include:
                        ignore = !MatchesFilter(dirInfo.Name, Filters.Directories);
                        break;
                    case FilterType.Exclude:
                        ignore = MatchesFilter(dirInfo.Name, Filters.Directories);
                        break;
                }
            }

            return ignore;
        }
        /// <summary>
        /// Decides whether a file is left out: fixed extensions and names first, then ".txt" names,
        /// then the file filters, in that order.
        /// </summary>
        private bool IgnoreFile(string path)
        {
            bool ignore = false;

            FileInfo fileInfo = new FileInfo(path);
            // Only the final extension counts, so "site.pfx.bak" gives ".BAK" and is not caught by
            // the list below.
            string extension = Path.GetExtension(fileInfo.Name).ToUpperInvariant();

            // Skip known ignorable file types.
            if (extension == ".SYNC" ||
                extension == ".ENU" ||
                extension == ".CER" ||
                extension == ".PVK" ||
                extension == ".PFX" ||
                extension == ".SLN" ||
                extension == ".SUO" ||
                extension == ".REFRESH" ||
                extension == ".SVN" ||
                fileInfo.Name.ToUpperInvariant() == "THUMBS.DB" ||
                fileInfo.Name.ToUpperInvariant() == "WEB.CONFIG" ||
                fileInfo.Name.ToUpperInvariant() == "ASSETMANAGEMENT.CONFIG")
            {
                ignore = true;
            }
            // Check for log files
            else if (Regex.IsMatch(fileInfo.Name.ToLowerInvariant(), @"[^.]+\.(txt)"))
            {
                // The pattern is not anchored, so any name with a run of non-dot characters
                // followed by ".txt" matches: "log.txt", "log.txt.bak" and "a.txtx" are all
                // skipped, but ".txt" alone is not.
                ignore = true;
            }
            // Check filters.
            else
            {
                // Same Include and Exclude handling as IgnoreDirectory, but against the file
                // filters; with Include and no file filters, every remaining file is skipped.
                switch (this.Filters.Type)
                {
                    case FilterType.Include:
                        ignore = !MatchesFilter(fileInfo.Name, Filters.Files);
                        break;
                    case FilterType.Exclude:
                        ignore = MatchesFilter(fileInfo.Name, Filters.Files);
                        break;
                }
            }

            return ignore;
        }
        /// <summary>
        /// Returns true if the target name ends with any non-empty filter, ignoring case. An empty
        /// target or a null list never matches, and the loop stops at the first match.
        /// </summary>
        private bool MatchesFilter(string target, List<string> filters)
        {
            bool isMatch = false;

            if (!string.IsNullOrEmpty(target) && filters != null)
            {
                for (int i = 0; i < filters.Count && !isMatch; i++)
                {
                    if (!string.IsNullOrEmpty(filters[i]))
                    {
                        string current = filters[i].ToLower();
                        // A leading '*' is dropped so "*.ASPX" becomes ".aspx" and matches
                        // "Default.aspx". A filter that is just "*" keeps its '*' and only matches
                        // names ending in '*'.
                        if (current.StartsWith("*") && current.Length > 1)
                        {
                            current = current.Substring(1);
                        }
                        // A suffix test, so the directory filter "images" also matches "MyImages"
                        // and "uploadedimages".
                        isMatch = target.ToLower().EndsWith(current);
                    }
                }
            }

            return isMatch;
        }
        /// <summary>
        /// Validate the profile object's internal state.
        /// </summary>
        /// <exception cref="InvalidProfileNameException">Thrown when an attempt is made to save a profile without a name or with a name already in use.</exception>
        /// <exception cref="InvalidSyncItemsException">Thrown when an attempt is made to save a profile with an invalid combination or no specified sync items.</exception>
        /// <exception cref="InvalidFiltersException">Thrown when an attempt is made to save a profile with one or more specified file filters that are invalid.</exception>
        private void Validate()
        {
            // Checks run in order: name, sync items, then filters, and the first failure throws.
            // The UGC scope removal between them changes Scope even though this method otherwise
            // only checks.
            ISyncDataProvider dataProvider = DataProviderFactory.Create();

            // Check name
            if (string.IsNullOrEmpty(this.Name.Trim()))
            {
                throw new InvalidProfileNameException("A profile name is required.");
            }
            else if (this.Id > 0)
            {
                // A stored profile (positive Id) is checked with its own Id so that keeping its
                // current name is not reported as a duplicate.
                if (dataProvider.ProfileNameExists(this.Name, this.Id, this.Parent.Id))
                {
                    throw new InvalidProfileNameException("Profile name already exists.");
                }
            }
            else if (dataProvider.ProfileNameExists(this.Name, this.Parent.Id))
            {
                throw new InvalidProfileNameException("Profile name already exists.");
            }

            // Check sync items
            if (this.SynchronizeWorkarea)
            {
                // Workarea must be the only item; any of the other listed flags alongside it is
                // rejected.
                if (this.SynchronizeDatabase || this.SynchronizeTemplates || this.SynchronizePackage ||
                    this.SynchronizeAssets || this.SynchronizePrivateAssets || this.SynchronizeUploadedFiles || this.SynchronizeUploadedImages)
                {
                    throw new InvalidSyncItemsException("Workarea must be Synchronized alone, not combined with other items.");
                }
            }
            else if (!this.SynchronizeBinaries && !this.SynchronizeDatabase && !this.SynchronizePackage && !this.SynchronizeTemplates && !this.SynchronizeWorkarea)
            {
                // Reached when workarea is off and none of binaries, database, package or
                // templates is set. Assets, private assets, uploaded files or uploaded images
                // alone do not count.
                throw new InvalidSyncItemsException("At least one synchronization item is required.");
            }
            // With SynchronizeUGC set, UGC is removed from Scope because ToScheduleInfo writes it
            // separately as "ugc".
            if (this.SynchronizeUGC && Scope != null && Scope.Contains(SyncDBScope.UGC))
            {
                Scope.Remove(SyncDBScope.UGC);
            }

            // Check filters
            List<string> invalidFiles = new List<string>();
            List<string> invalidDirectories = new List<string>();

            // Filters are checked only when a filter type is chosen; with FilterType.None any
            // filter strings are accepted as they are.
            if (this.Filters.Type != FilterType.None)
            {
                if (this.Filters.Files != null)
                {
                    foreach (string filter in this.Filters.Files)
                    {
                        // A file filter fails if it is empty or contains a blacklisted character,
                        // e.g. "a:b" or "".
                        if (!Regex.IsMatch(filter, FilenameBlacklistPattern))
                        {
                            invalidFiles.Add(filter);
                        }
                    }
                }

                if (this.Filters.Directories != null)
                {
                    foreach (string filter in this.Filters.Directories)
                    {
                        if (!Regex.IsMatch(filter, DirectoryBlacklistPattern))
                        {
                            invalidDirectories.Add(filter);
                        }
                    }
                }

                // All invalid file and directory filters are collected before throwing, so the
                // exception lists every bad entry at once, not just the first.
                if (invalidFiles.Count > 0 || invalidDirectories.Count > 0)
                {
                    throw new InvalidFiltersException("One or more of the specified filters are invalid.")
                    {
                        InvalidFileFilters = invalidFiles,
                        InvalidDirectoryFilters = invalidDirectories
                    };
                }
            }
        }

        #endregion
    }
}
