using System;
using System.Collections.Generic;
using System.IO;

namespace Jallavik.FileSync.Common
{
    using Jallavik.Cms.CoreService;
    using Jallavik.Sync.Framework;
    using Jallavik.Cms.Common.EkFileSyncScopeFilterExtensions;
    using ES = Jallavik.Cms.CoreService;

    /// <summary>
    /// A sync profile that can be data-contract serialized, converted to and from ES.SyncProfile,
    /// and cloned for a new request state.
    /// </summary>
    [Serializable]
    [System.Runtime.Serialization.DataContractAttribute()]
    public class BasicSyncProfile : ISyncRelationDetail, ISyncProfile
    {
        private ESyncRequestState _requestState;
        public ESyncRequestState RequestState
        {
            get
            {
                return this._requestState;
            }
        }

        /// <summary>
        /// Null whenever no request state has been set, for example after the parameterless
        /// constructor and before either initialize method.
        /// </summary>
        public System.Nullable<System.Guid> RequestId
        {
            get
            {
                if (this._requestState != null)
                {
                    return this._requestState.RequestId;
                }

                return null;
            }
        }

        /// <summary>
        /// The state object is stored by reference, and null is accepted, which makes RequestId
        /// null.
        /// </summary>
        public void SetRequestState(ESyncRequestState state)
        {
            this._requestState = state;
        }

        #region Soap Serializable Properties

        /// <summary>
        /// Still a data member, so profiles serialized with these names can be read back;
        /// MigrateOlderPropertyValues moves the values to their replacements.
        /// </summary>
        [System.Obsolete("This property is only maintained for backwards compatibility. Use SourceServerName instead.", false)]
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string SourceAddress { get; set; }

        [System.Obsolete("This property is only maintained for backwards compatibility. Use RemoteServerName instead.", false)]
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteAddress { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute()]
        [System.Obsolete("This property is only maintained for backwards compatibility. Use LocalSiteConnString instead.", false)]
        public string LocalSiteName { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute()]
        [System.Obsolete("This property is only maintained for backwards compatibility. Use RemoteSiteConnString instead.", false)]
        public string RemoteSiteName { get; set; }

        /// <summary>
        /// We must keep RequestState instantiated or else there will be NULL pointer exceptions in Framework.
        /// </summary>
        public void InitializeRequestState()
        {
            // Always replaces any existing request state with a new one and a fresh RequestId,
            // dropping the previous id.
            this._requestState = new ESyncRequestState();
            this._requestState.RequestId = System.Guid.NewGuid();
        }

        /// <summary>
        /// Keeps an existing request state and its RequestId; only a null state gets a new one.
        /// </summary>
        public void InitializeRequestStateIfNotExists()
        {
            if (this._requestState == null)
            {
                this._requestState = new ESyncRequestState();
                this._requestState.RequestId = System.Guid.NewGuid();
            }
        }

        /// <summary>
        /// Migrates older property values to the new property for backwards compatibility.
        /// </summary>
        public void MigrateOlderPropertyValues()
        {
            // Each older value overwrites the new property only when it is non-empty. Null or ""
            // in the old field leaves the new field as it was.
            if (!String.IsNullOrEmpty(this.SourceAddress))
            {
                this.SourceServerName = this.SourceAddress;
            }

            if (!String.IsNullOrEmpty(RemoteAddress))
            {
                this.RemoteServerName = this.RemoteAddress;
            }

            if (!String.IsNullOrEmpty(this.LocalSiteName))
            {
                this.LocalSiteConnString = this.LocalSiteName;
            }

            if (!String.IsNullOrEmpty(this.RemoteSiteName))
            {
                this.RemoteSiteConnString = this.RemoteSiteName;
            }
        }

        /// <summary>
        /// Updates the state on this ESyncProfile with the new instance of ESyncProfile passed in.
        /// </summary>
        /// <remarks>This method should result in a state that is EXACTLY the same as getting a freshly created IESyncProfile.</remarks>
        /// <param name="profile"></param>
        public virtual void UpdateState(ES.SyncProfile profile)
        {
            // Nothing is applied unless PropagateStateChanges is explicitly true. A null or false
            // value returns at once and leaves every field of this profile unchanged, including
            // the scope filter and database scopes.
            if (!profile.PropagateStateChanges.HasValue || !profile.PropagateStateChanges.Value)
            {
                return; // We're only propagating valid changes right now, we never propagate any nulls
            }

            // ----------------------------
            // -- FILE SYNC CONFIG
            // ----------------------------
            if (this.ScopeFilter == null)
            {
                // UpdateState may run on a profile whose ScopeFilter was set to null after
                // construction. This recreates it before the lists are written.
                this.ScopeFilter = new EkFileSyncScopeFilter();
            }

            if (profile.FileSyncConfig != null)
            {
                if (profile.FileSyncConfig.ScopeFilter != null)
                {
                    // Each include/exclude list is cleared before the incoming list is checked. An
                    // absent list on the incoming filter leaves this filter's list empty, not at
                    // its old value.
                    this.ScopeFilter.FileNameExcludes.Clear();
                    if (Safe.List(profile.FileSyncConfig.ScopeFilter.ExcludedFileNames))
                    {
                        // A new List is built from the incoming values, so later edits to the
                        // service profile's list do not reach this filter.
                        this.ScopeFilter.FileNameExcludes = new List<string>(profile.FileSyncConfig.ScopeFilter.ExcludedFileNames);
                    }

                    this.ScopeFilter.SubdirectoryExcludes.Clear();
                    if (Safe.List(profile.FileSyncConfig.ScopeFilter.ExcludedSubFolders))
                    {
                        this.ScopeFilter.SubdirectoryExcludes = new List<string>(profile.FileSyncConfig.ScopeFilter.ExcludedSubFolders);
                    }

                    this.ScopeFilter.FileNameIncludes.Clear();
                    if (Safe.List(profile.FileSyncConfig.ScopeFilter.IncludedFileNames))
                    {
                        this.ScopeFilter.FileNameIncludes = new List<string>(profile.FileSyncConfig.ScopeFilter.IncludedFileNames);
                    }

                    this.ScopeFilter.SubdirectoryIncludes.Clear();
                    if (Safe.List(profile.FileSyncConfig.ScopeFilter.IncludedSubFolders))
                    {
                        this.ScopeFilter.SubdirectoryIncludes = new List<string>(profile.FileSyncConfig.ScopeFilter.IncludedSubFolders);
                    }

                    // The attribute mask is only overwritten when a value is supplied. A null mask
                    // keeps the mask this filter already had.
                    if (profile.FileSyncConfig.ScopeFilter.FileAttributeExcludeMask.HasValue)
                    {
                        this.ScopeFilter.AttributeExcludeMask = profile.FileSyncConfig.ScopeFilter.FileAttributeExcludeMask.Value;
                    }
                }

                // Null leaves SyncBin as it was. Only an explicit true or false changes it.
                if (profile.FileSyncConfig.SyncTemplateBinFolder.HasValue)
                {
                    this.SyncBin = profile.FileSyncConfig.SyncTemplateBinFolder.Value;
                }
            }

            // ----------------------------
            // -- SYNC CONFIG
            // ----------------------------
            if (profile.SyncConfig != null)
            {
                // Direction and policy are each converted only when present, so a SyncConfig
                // carrying only one of them leaves the other untouched.
                if (profile.SyncConfig.Direction.HasValue)
                {
                    this.SyncDirection = APIEnumConverter.Convert(profile.SyncConfig.Direction.Value);
                }

                if (profile.SyncConfig.ConflictResolutionPolicy.HasValue)
                {
                    this.ConflictResolutionPolicy = APIEnumConverter.Convert(profile.SyncConfig.ConflictResolutionPolicy.Value);
                }
            }

            // ----------------------------
            // -- CLOUD CONFIG
            // ----------------------------
            if (profile.CloudConfig != null)
            {
                // Copied whenever CloudConfig exists, so a null RawArguments there clears
                // ExternalArgs.
                this.ExternalArgs = profile.CloudConfig.RawArguments;
            }

            // ----------------------------
            // -- DATABASE SYNC CONFIG
            // ----------------------------
            if (profile.DatabaseSyncConfig != null)
            {
                // internalDbScopes is the same list object as DBScope, so the Clear below empties
                // DBScope in place. Anyone holding a reference to DBScope sees the new contents
                // rather than a replaced list.
                List<JallavikDatabaseSyncScope> dbSyncScopes = profile.DatabaseSyncConfig.SelectedSyncScopes;
                List<SyncDBScope> internalDbScopes = this.DBScope;
                // The clear runs even when the incoming SelectedSyncScopes is null or empty. A
                // DatabaseSyncConfig with no scopes therefore leaves DBScope empty instead of
                // keeping the old entries.
                internalDbScopes.Clear();
                if (Safe.List(dbSyncScopes))
                {
                    for (int i = 0; i < dbSyncScopes.Count; ++i)
                    {
                        internalDbScopes.Add(APIEnumConverter.Convert(dbSyncScopes[i]));
                    }
                }
                // Becomes false, not null, when the incoming list is null or lacks WebUGCVirtual.
                // It is touched only when DatabaseSyncConfig is present; otherwise the previous
                // value stays.
                this.SyncUGCVirtualScope = dbSyncScopes != null && dbSyncScopes.Contains(JallavikDatabaseSyncScope.WebUGCVirtual);
            }
        }

        /// <summary>
        /// Returns a normal instance of the SyncProfile (For the Soap thing).
        /// </summary>
        /// <returns></returns>
        public virtual ES.SyncProfile ToSyncProfileInstance()
        {
            // Builds a fresh service profile from this one. It is roughly the reverse of
            // UpdateState but also carries paths, ids, catalogs, load-balancing flags and
            // row-version bounds.
            ES.SyncProfile returnProfile = new ES.SyncProfile();

            // Path 1
            returnProfile.RequestInfo.IsInitialSyncRequest = this.IsInitialSync;
            // A null IsScheduledSync is sent as false; the service profile never sees an unknown
            // value here.
            returnProfile.RequestInfo.IsScheduledSyncRequest = this.IsScheduledSync.HasValue ? this.IsScheduledSync.Value : false;
            returnProfile.Ids.ParentMultiSiteFolderId = this.ParentMultiSiteFolderId;
            returnProfile.Ids.ProfileId = this.ProfileId;

            // Path 2
            returnProfile.LocalSiteConfig.DatabaseConnString = this.LocalSiteConnString;
            returnProfile.RemoteSiteConfig.DatabaseConnString = this.RemoteSiteConnString;
            returnProfile.LocalSiteConfig.SitePath = this.SitePath;
            returnProfile.RemoteSiteConfig.SitePath = this.RemoteSitePath;
            returnProfile.LocalSiteConfig.WorkAreaPath = this.WorkareaPath;
            returnProfile.RemoteSiteConfig.WorkAreaPath = this.RemoteWorkareaPath;
            returnProfile.LocalSiteConfig.AssetLibraryPath = this.AssetLibraryPath;
            returnProfile.RemoteSiteConfig.AssetLibraryPath = this.RemoteAssetLibraryPath;
            returnProfile.LocalSiteConfig.AssetsPath = this.AssetsPath;
            returnProfile.RemoteSiteConfig.AssetsPath = this.RemoteAssetsPath;
            returnProfile.LocalSiteConfig.PrivateAssetsPath = this.PrivateAssetsPath;
            returnProfile.RemoteSiteConfig.PrivateAssetsPath = this.RemotePrivateAssetsPath;
            returnProfile.LocalSiteConfig.UploadedFilesPath = this.UploadedFilesPath;
            returnProfile.RemoteSiteConfig.UploadedFilesPath = this.RemoteUploadedFilesPath;
            returnProfile.LocalSiteConfig.UploadedImagesPath = this.UploadedImagesPath;
            returnProfile.RemoteSiteConfig.UploadedImagesPath = this.RemoteUploadedImagesPath;

            // Path 3
            returnProfile.SyncConfig.Direction = APIEnumConverter.Convert(this.SyncDirection);
            // With a null ScopeFilter, FileSyncConfig.ScopeFilter keeps whatever the new
            // SyncProfile instance starts with.
            if (this.ScopeFilter != null)
            {
                returnProfile.FileSyncConfig.ScopeFilter = ScopeFilter.ToFileSyncScopeFilterInstance();
            }
            returnProfile.SyncConfig.ConflictResolutionPolicy = APIEnumConverter.Convert(this.ConflictResolutionPolicy);
            returnProfile.Ids.SyncId = this.SyncID;
            returnProfile.LocalSiteConfig.PublishCatalog = this.PublishCatalog;
            returnProfile.RemoteSiteConfig.PublishCatalog= this.RemotePublishCatalog;
            returnProfile.LocalSiteConfig.PrivateCatalog = this.PrivateCatalog;
            returnProfile.RemoteSiteConfig.PrivateCatalog = this.RemotePrivateCatalog;
            returnProfile.RequestInfo.IsLoadBalanceRequest = this.IsLoadBalancedCall;
            returnProfile.RemoteSiteConfig.ServerName = this.RemoteServerName;
            returnProfile.LocalSiteConfig.IsLoadBalanced = this.IsSiteLoadBalanced;
            returnProfile.RemoteSiteConfig.IsLoadBalanced = this.IsRemoteSiteLoadBalanced;
            returnProfile.LocalSiteConfig.IsESyncLoadBalancingEnabled = this.IsESyncLoadBalancingEnabled;
            returnProfile.LocalSiteConfig.WebSiteRootUrl = this.WebSitePath;
            returnProfile.RemoteSiteConfig.WebSiteRootUrl = this.RemoteWebSitePath;
            returnProfile.Ids.RemoteProfileId = this.RemoteScheduleId;
            returnProfile.FileSyncConfig.SyncTemplateBinFolder = this.SyncBin;
            returnProfile.Ids.UserId = this.UserId;
            returnProfile.Ids.UserTimeZone = this.UserTimeZone;
            returnProfile.RemoteSiteConfig.IsInitialSync = this.IsRemoteInitialSync;
            returnProfile.LocalSiteConfig.ServerName = this.SourceServerName;


            // Path 4
            returnProfile.RequestInfo.IsSyncPreviewRequest = this.PreviewMode;

            // Path 4.1 - JallavikDatabaseSyncScopes
            List<JallavikDatabaseSyncScope> iterSyncScopes = returnProfile.DatabaseSyncConfig.SelectedSyncScopes;
            // The list on the new instance is emptied first, so the result holds only the scopes
            // converted from DBScope plus the optional UGC virtual scope.
            iterSyncScopes.Clear();

            if (Safe.List(this.DBScope))
            {
                for (int i = 0; i < this.DBScope.Count; ++i)
                {
                    iterSyncScopes.Add(APIEnumConverter.Convert(this.DBScope[i]));
                }
            }

            // Null and false both add nothing. True adds WebUGCVirtual through AddToSyncScopes, so
            // it appears once even if converting DBScope already produced it.
            if (this.SyncUGCVirtualScope.HasValue)
            {
                if (this.SyncUGCVirtualScope.Value)
                {
                    this.AddToSyncScopes(iterSyncScopes, ES.JallavikDatabaseSyncScope.WebUGCVirtual);
                }
            }

            returnProfile.CloudConfig.RawArguments = this.ExternalArgs;
            returnProfile.DatabaseStatistics.LocalStartingRowVersion = this.MinRowVersion;
            returnProfile.DatabaseStatistics.LocalEndingRowVersion = this.MaxRowVersion;
            returnProfile.DatabaseStatistics.RemoteStartingRowVersion = this.MinRemoteRowVersion;
            returnProfile.DatabaseStatistics.RemoteEndingRowVersion = this.MaxRemoteRowVersion;
            returnProfile.LocalSiteConfig.DatabaseVersion = this.LocalDatabaseVersion;
            returnProfile.RemoteSiteConfig.DatabaseVersion = this.RemoteDatabaseVersion;

            return returnProfile;
        }

        /// <summary>
        /// Adds the scope only when it is not already in the list, which keeps the outgoing scope
        /// list free of duplicates. Contains is a linear scan, fine for a handful of scopes.
        /// </summary>
        protected void AddToSyncScopes(List<ES.JallavikDatabaseSyncScope> syncScopes, ES.JallavikDatabaseSyncScope scope)
        {
            if (!syncScopes.Contains(scope))
            {
                syncScopes.Add(scope);
            }
        }

        /// <summary>
        /// Same duplicate guard as above, for the internal SyncDBScope list.
        /// </summary>
        protected void AddToSyncScopes(List<SyncDBScope> syncScopes, SyncDBScope scope)
        {
            if (!syncScopes.Contains(scope))
            {
                syncScopes.Add(scope);
            }
        }
        #endregion

        #region Sync API Properties

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<ESyncIntent> SyncIntent { get; set; }

        /// <summary>
        /// Gets or sets the local database version.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LocalDatabaseVersion { get; set; }

        /// <summary>
        /// Gets or sets the remote database version.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteDatabaseVersion { get; set; }

        /// <summary>
        /// Tri-state. Null and false both keep WebUGCVirtual out of the scopes sent by
        /// ToSyncProfileInstance.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool? SyncUGCVirtualScope { get; set; }

        /// <summary>
        /// Gets or sets if this is a scheduled sync.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool? IsScheduledSync { get; set; }

        /// <summary>
        /// Gets or sets the site URL.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string SiteUrl { get; set; }

        /// <summary>
        /// Gets or sets the parent mult-site folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long? ParentMultiSiteFolderId { get; set; }

        /// <summary>
        /// Gets or sets the id of this profile in the database.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long? ProfileId { get; set; }

        /// <summary>
        /// Gets or sets the remote URL.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteUrl { get; set; }

        /// <summary>
        /// Gets or sets the local site connection string.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LocalSiteConnString { get; set; }

        /// <summary>
        /// Gets or sets the remote site connection string.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteSiteConnString { get; set; }

        /// <summary>
        /// Gets or sets the sync folder in the local site's file system.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string SitePath { get; set; }

        /// <summary>
        /// No DataMember attribute, so this value is not carried by data contract serialization.
        /// </summary>
        public string OriginalSitePath { get; set; }

        /// <summary>
        /// Gets or sets the sync folder in the remote site's file system.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteSitePath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the local site's workarea folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string WorkareaPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the remote site's workarea folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteWorkareaPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the local site's assetlibrary folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AssetLibraryPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the remote site's assetlibrary folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteAssetLibraryPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the local site's Assets folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AssetsPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the remote site's Assets folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteAssetsPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the local site's PrivateAssets folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PrivateAssetsPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the remote site's PrivateAssets folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemotePrivateAssetsPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the local site's uploadedfiles folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string UploadedFilesPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the remote site's uploadedfiles folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteUploadedFilesPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the local site's uploadedimages folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string UploadedImagesPath { get; set; }

        /// <summary>
        /// Gets or sets the absolute path of the remote site's uploadedimages folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteUploadedImagesPath { get; set; }

        /// <summary>
        /// Gets or sets the time when the sync started
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime SyncStartTime { get; set; }

        /// <summary>
        /// Gets or sets the sync direction.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Jallavik.FileSync.Common.SyncDirection SyncDirection { get; set; }

        /// <summary>
        /// Gets or sets the original direction received from the command line.
        /// Used for database syncs.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Jallavik.FileSync.Common.SyncDirection SyncOriginalDirection { get; set; }

        /// <summary>
        /// Gets or sets the scope filter for file sync. (includes/excludes etc).
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public EkFileSyncScopeFilter ScopeFilter { get; set; }

        /// <summary>
        /// Gets or sets the conflict resolution policy.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Jallavik.FileSync.Common.ConflictResolution ConflictResolutionPolicy { get; set; }

        /// <summary>
        /// Gets or sets the conversely opposite conflict resolution policy supplied to this sync.
        /// (Used for TwoWay syncs only, which are split into two one-ways.)
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Jallavik.FileSync.Common.ConflictResolution ConflictResolutionPolicyUp { get; set; }

        /// <summary>
        /// Gets or sets if this is a remote site.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsRemoteSite { get; set; }

        /// <summary>
        /// Gets or sets if this is recursive.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool Recursive { get; set; }

        /// <summary>
        /// Gets or sets the sync id that is generated by the framework.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string SyncID { get; set; }

        /// <summary>
        /// Gets or sets the url to the local site's public sync data folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PublishCatalog { get; set; }

        /// <summary>
        /// Gets or sets the url to the local site's private sync data folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PrivateCatalog { get; set; }

        /// <summary>
        /// Gets or sets the url to the remote site's public sync data folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemotePublishCatalog { get; set; }

        /// <summary>
        /// Gets or sets the url to the remote site's private sync data folder.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemotePrivateCatalog { get; set; }

        /// <summary>
        /// Gets or sets if this call is load balanced.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsLoadBalancedCall { get; set; }

        /// <summary>
        /// Gets or sets the remote server name.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteServerName { get; set; }

        /// <summary>
        /// Gets or sets if the local site is load balanced.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsSiteLoadBalanced { get; set; }

        /// <summary>
        /// Gets or sets if the remote site is load balanced.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsRemoteSiteLoadBalanced { get; set; }

        /// <summary>
        /// Gets or sets if load balancing is enabled for ESync.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool? IsESyncLoadBalancingEnabled { get; set; }

        /// <summary>
        /// Gets or sets whether or not to perform server-specific logic.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool ForcePreInit { get; set; }

        /// <summary>
        /// Gets or sets the web site path.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string WebSitePath { get; set; }

        /// <summary>
        /// Gets or sets the remote web site path.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RemoteWebSitePath { get; set; }

        /// <summary>
        /// Gets or sets the remote Scheduled Profile/Job Schedule id.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long RemoteScheduleId { get; set; }

        /// <summary>
        /// Gets or sets whether to sync assets in the bin directory.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool SyncBin { get; set; }

        /// <summary>
        /// Gets or sets the minimum row version in the local site's database.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long MinRowVersion { get; set; }

        /// <summary>
        /// Gets or sets the maximum row version in the local site's database.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long MaxRowVersion { get; set; }

        /// <summary>
        /// Gets or sets the minimum row version in the remote site's database.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long MinRemoteRowVersion { get; set; }

        /// <summary>
        /// Gets or sets the maximum row version in the remote site's database.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long MaxRemoteRowVersion { get; set; }

        /// <summary>
        /// Gets or sets the user which queued this sync request.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long UserId { get; set; }

        /// <summary>
        /// Gets or sets the time zone the user is currently in.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string UserTimeZone { get; set; }

        /// <summary>
        /// Gets or sets if the remote site is experiencing its
        /// initial sync. If the remote site is a 7.x site, has
        /// no entries in its synclog, and is not involved in
        /// an initial File Sync Sync, then this will be true.
        /// (This is used by 7.x syncs only.)
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsRemoteInitialSync { get; set; }

        /// <summary>
        /// Gets or sets if this is an initial sync.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool? IsInitialSync { get; set; }

        /// <summary>
        /// Gets or sets the source server name.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string SourceServerName { get; set; }

        /// <summary>
        /// Gets or sets whether this server is a destination.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsDestination { get; set; }

        /// <summary>
        /// Gets or sets whether this sync is a Download or Up,
        /// true being a Down, false being an Up.
        /// </summary>
        /// <remarks>
        /// The Sync Direction will only be down or up for
        /// sending and receving sites, but for one particular
        /// site is may not be true.
        /// </remarks>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsDownloadUpload { get; set; }

        /// <summary>
        /// Gets or sets whether we are in preview mode.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool PreviewMode { get; set; }

        /// <summary>
        /// Gets or sets the database sync scope.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public List<Jallavik.FileSync.Common.SyncDBScope> DBScope { get; set; }

        /// <summary>
        /// Gets or sets the raw arguments used for cloud connections.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ExternalArgs { get; set; }

        /// <summary>
        /// Gets or sets the profile type.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ProfileType ProfileType { get; set; }

        #endregion
        #region Framework Stuffs that are not persisted

        /// <summary>
        /// Instantiates the primitive types that shouldn't be null at instantiation.
        /// </summary>
        private void Initialize()
        {
            // Makes sure DBScope and ScopeFilter are never null on a newly constructed profile.
            // ScopeFilter.Initialize runs even when the filter already existed.
            if (this.DBScope == null)
            {
                this.DBScope = new List<SyncDBScope>();
            }

            if (this.ScopeFilter == null)
            {
                this.ScopeFilter = new EkFileSyncScopeFilter();
            }

            this.ScopeFilter.Initialize();
        }

        /// <summary>
        /// Instantiates a new BasicSyncProfile instance.
        /// </summary>
        public BasicSyncProfile()
        {
            this.Initialize();
        }

        /// <summary>
        /// Instantiates a new BasicSyncProfile instance with some properties copied from the commonParms given.
        /// </summary>
        /// <param name="commonParms">ISyncProfile instance with some of the Sync API props that are just copied.</param>
        /// <param name="siteConfigData">The SiteConfig data instance.</param>
        /// <param name="remoteConfigData">The Remote SiteConfig data instance.</param>
        public BasicSyncProfile(ISyncProfile commonParms, SiteConfigurationData siteConfigData, SiteConfigurationData remoteConfigData)
        {
            // Runs first so DBScope and ScopeFilter exist before the site data and commonParms
            // values are copied in.
            this.Initialize();

            // A null site config leaves every local path, catalog and connection string null and
            // only writes a warning; construction still succeeds.
            if (siteConfigData != null)
            {
                this.AssetLibraryPath = siteConfigData.AssetLibraryPath;
                this.AssetsPath = siteConfigData.AssetsPath;
                this.LocalSiteConnString = siteConfigData.ConnectionInfo;
                this.PrivateAssetsPath = siteConfigData.PrivateAssetsPath;
                this.PrivateCatalog = siteConfigData.PrivateCatalog;
                this.PublishCatalog = siteConfigData.PublishCatalog;
                this.SitePath = siteConfigData.SitePath;
                this.UploadedFilesPath = siteConfigData.UploadedFilesPath;
                this.UploadedImagesPath = siteConfigData.UploadedImagesPath;
                this.WebSitePath = siteConfigData.WebSitePath;
                this.WorkareaPath = siteConfigData.WorkareaPath;
            }
            else
            {
                DebugWriter.WriteLine(WriterCategories.Join("esync", "warning"), "siteConfigData is NULL.");
            }

            // Same rule for the remote side: a null remote config leaves all Remote* paths and the
            // remote connection string null.
            if (remoteConfigData != null)
            {
                this.RemoteAssetLibraryPath = remoteConfigData.AssetLibraryPath;
                this.RemoteAssetsPath = remoteConfigData.AssetsPath;
                this.RemotePrivateAssetsPath = remoteConfigData.PrivateAssetsPath;
                this.RemotePrivateCatalog = remoteConfigData.PrivateCatalog;
                this.RemotePublishCatalog = remoteConfigData.PublishCatalog;
                this.RemoteSiteConnString = remoteConfigData.ConnectionInfo;
                this.RemoteSitePath = remoteConfigData.SitePath;
                this.RemoteUploadedFilesPath = remoteConfigData.UploadedFilesPath;
                this.RemoteUploadedImagesPath = remoteConfigData.UploadedImagesPath;
                this.RemoteWebSitePath = remoteConfigData.WebSitePath;
                this.RemoteWorkareaPath = remoteConfigData.WorkareaPath;
            }
            else
            {
                DebugWriter.WriteLine(WriterCategories.Join("esync", "warning"), "remoteConfigData is NULL.");
            }

            // Convert the ESync Sync API SyncProfile
            if (commonParms != null)
            {
                // The request state object is shared with commonParms, not copied. Both profiles
                // see the same RequestId and any later change to it.
                SetRequestState(commonParms.RequestState);
                this.ConflictResolutionPolicy = commonParms.ConflictResolutionPolicy;
                this.ForcePreInit = commonParms.ForcePreInit;
                this.IsDestination = commonParms.IsDestination;
                this.IsLoadBalancedCall = commonParms.IsLoadBalancedCall;
                this.IsRemoteInitialSync = commonParms.IsRemoteInitialSync;
                this.IsRemoteSite = commonParms.IsRemoteSite;
                this.IsRemoteSiteLoadBalanced = commonParms.IsRemoteSiteLoadBalanced;
                this.IsScheduledSync = commonParms.IsScheduledSync;
                this.IsSiteLoadBalanced = commonParms.IsSiteLoadBalanced;
                this.MaxRemoteRowVersion = commonParms.MaxRemoteRowVersion;
                this.MaxRowVersion = commonParms.MaxRowVersion;
                this.MinRemoteRowVersion = commonParms.MinRemoteRowVersion;
                this.MinRowVersion = commonParms.MinRowVersion;
                this.Recursive = commonParms.Recursive;
                this.RemoteServerName = commonParms.RemoteServerName;
                this.RemoteScheduleId = commonParms.RemoteScheduleId;
                this.RemoteUrl = commonParms.RemoteUrl;
                this.SourceServerName = commonParms.SourceServerName;
                this.UserId = commonParms.UserId;
                this.UserTimeZone = commonParms.UserTimeZone;
                this.IsDownloadUpload = commonParms.IsDownloadUpload;
                this.ConflictResolutionPolicyUp = commonParms.ConflictResolutionPolicyUp;
                this.PreviewMode = commonParms.PreviewMode;
                this.SiteUrl = commonParms.SiteUrl;
                this.SyncBin = commonParms.SyncBin;
                this.SyncDirection = commonParms.SyncDirection;
                this.SyncOriginalDirection = commonParms.SyncOriginalDirection;
                this.SyncID = commonParms.SyncID;
                this.SyncStartTime = commonParms.SyncStartTime;
                this.SyncIntent = commonParms.SyncIntent;

                // Set the besic lists
                if (this.ScopeFilter == null)
                {
                    this.ScopeFilter = new EkFileSyncScopeFilter();
                }
                if (this.ScopeFilter.FileNameExcludes == null)
                {
                    this.ScopeFilter.FileNameExcludes = new List<string>();
                }
                if (this.ScopeFilter.FileNameIncludes == null)
                {
                    this.ScopeFilter.FileNameIncludes = new List<string>();
                }
                if (this.ScopeFilter.SubdirectoryExcludes == null)
                {
                    this.ScopeFilter.SubdirectoryExcludes = new List<string>();
                }
                if (this.ScopeFilter.SubdirectoryIncludes == null)
                {
                    this.ScopeFilter.SubdirectoryIncludes = new List<string>();
                }
                if (this.DBScope == null)
                {
                    this.DBScope = new List<SyncDBScope>();
                }

                // Copy original lists
                if (commonParms.ScopeFilter != null)
                {
                    // Entries are appended one by one, so this profile owns separate lists from
                    // commonParms and starts with exactly the copied values, since Initialize gave
                    // it empty ones.
                    if (commonParms.ScopeFilter.FileNameExcludes != null)
                    {
                        foreach (string append in commonParms.ScopeFilter.FileNameExcludes)
                        {
                            this.ScopeFilter.FileNameExcludes.Add(append);
                        }
                    }
                    if (commonParms.ScopeFilter.FileNameIncludes != null)
                    {
                        foreach (string append in commonParms.ScopeFilter.FileNameIncludes)
                        {
                            this.ScopeFilter.FileNameIncludes.Add(append);
                        }
                    }
                    if (commonParms.ScopeFilter.SubdirectoryExcludes != null)
                    {
                        foreach (string append in commonParms.ScopeFilter.SubdirectoryExcludes)
                        {
                            this.ScopeFilter.SubdirectoryExcludes.Add(append);
                        }
                    }
                    if (commonParms.ScopeFilter.SubdirectoryIncludes != null)
                    {
                        foreach (string append in commonParms.ScopeFilter.SubdirectoryIncludes)
                        {
                            this.ScopeFilter.SubdirectoryIncludes.Add(append);
                        }
                    }

                    // The mask is written while holding the target filter's
                    // AttributeExcludeMaskSyncLock, so the write is serialized with any other code
                    // that takes that lock.
                    lock (this.ScopeFilter.AttributeExcludeMaskSyncLock)
                    {
                        this.ScopeFilter.AttributeExcludeMask = commonParms.ScopeFilter.AttributeExcludeMask;
                    }
                }

                // Set the rest of the properties
                if (commonParms.DBScope != null && commonParms.DBScope.Count > 0)
                {
                    foreach (SyncDBScope s in commonParms.DBScope)
                    {
                        this.DBScope.Add(s);
                    }
                }
            }
            else
            {
                DebugWriter.WriteLine(WriterCategories.Join("esync", "warning"), "commonParms is NULL.");
            }
        }

        #endregion
        #region Extension Method Helpers
        /// <summary>
        /// Alias for LocalSiteConnString; reading or writing either one changes the same value.
        /// </summary>
        public string ConnectionInfo
        {
            get
            {
                return this.LocalSiteConnString;
            }
            set
            {
                this.LocalSiteConnString = value;
            }
        }

        /// <summary>
        /// Alias for RemoteSiteConnString.
        /// </summary>
        public string RemoteConnectionInfo
        {
            get
            {
                return this.RemoteSiteConnString;
            }
            set
            {
                this.RemoteSiteConnString = value;
            }
        }

        public System.Nullable<System.Guid> RelationshipToken { get; set; }

        /// <summary>
        /// Gets a sanitized instance of SyncProfileActions. If the instance is a type of SyncProfileActions, it returns the BasicSyncProfile sanitized instance.
        /// </summary>
        /// <returns></returns>
        public BasicSyncProfile GetCorrectInstance()
        {
            // Exact type comparison: only a SyncProfileActions instance itself is converted. Any
            // subclass of it, or any other subclass of BasicSyncProfile, is returned as is.
            if (this.GetType() == typeof(SyncProfileActions))
            {
                // Returns a separate BasicSyncProfile copy carrying this instance's request state.
                // Changes to the copy do not alter this object.
                return ((SyncProfileActions)this).GetBasicSyncProfileCopy(this.RequestState);
            }
            else
            {
                // Same instance, not a copy. Callers that modify the result modify this profile.
                return this;
            }
        }

        /// <summary>
        /// The deep clone copies every field through ObjectSerializer. The request state is then
        /// replaced by the one passed in rather than kept from the copy, so a null argument leaves
        /// the clone with no request state and a null RequestId.
        /// </summary>
        public virtual object Clone(ESyncRequestState state) // state should never be left null
        {
            BasicSyncProfile returnProfile = ObjectSerializer.DeepClone<BasicSyncProfile>(this);
            returnProfile.SetRequestState(state);

            return returnProfile;
        }
        #endregion

        #region ISyncRelationDetail Members

        /// <summary>
        /// The relation detail treats the local side as sender and the remote side as receiver,
        /// whatever SyncDirection says.
        /// </summary>
        public string SyncSendingServerName
        {
            get { return this.SourceServerName; }
        }

        public string SyncSendingSitePhysicalPath
        {
            get { return this.SitePath; }
        }

        public string SyncReceivingServerName
        {
            get { return this.RemoteServerName; }
        }

        public string SyncReceivingSitePhysicalPath
        {
            get { return this.RemoteSitePath; }
        }

        #endregion
    }
}
