/*
 * Holds a synchronization profile that adds per-folder and database sync flags to the base
 * profile. Two constructors copy another profile field by field. The flags then drive several
 * things: which folder paths are reported as synced, which file filters are built, and whether
 * file load balancing runs during a sync. UpdateState and ToSyncProfileInstance move the flags to
 * and from the service profile type. Clone and GetBasicSyncProfileCopy produce copies that carry a
 * given request state.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Core;
using Jallavik.Cms.Common.EkFileSyncScopeFilterExtensions;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Derived from BasicSyncProfile - include file sync and initial sync options
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncProfileActions : BasicSyncProfile, ISyncProfileActions
    {
        /// <summary>
        /// Sync only work area
        /// </summary>
        [DataMember]
        public bool SyncWorkArea { get; set; }

        /// <summary>
        /// Sync only files (not images)
        /// </summary>
        [DataMember]
        public bool SyncUploadedFiles { get; set; }

        /// <summary>
        /// Sync only images (not files)
        /// </summary>
        [DataMember]
        public bool SyncUploadedImages { get; set; }

        /// <summary>
        /// Sync only assets
        /// </summary>
        [DataMember]
        public bool SyncAssets { get; set; }

        /// <summary>
        /// Sync only private assets
        /// </summary>
        [DataMember]
        public bool SyncPrivateAssets { get; set; }

        /// <summary>
        /// Sync only templates
        /// </summary>
        [DataMember]
        public bool SyncTemplates { get; set; }

        /// <summary>
        /// Sync content database
        /// </summary>
        [DataMember]
        public bool SyncDatabase { get; set; }

        /// <summary>
        /// Sync the asset library folder (create if needed) as well as any Assets 
        /// and/or Private Assets folders.  Default is only to sync the Assets/Private 
        /// Assets folders if they have been selected.
        /// </summary>
        [DataMember]
        public bool SyncAssetLibrary { get; set; }


        /// <summary>
        /// Paramterless ctor.
        /// Included for backwards compatibility with code that will be using this class to hold basic plus sync actions.
        /// Initialize all sync actions to false.
        /// </summary>
        public SyncProfileActions()
        {
            // These assignments give the same values the bools already default to, so every
            // folder, database and asset-library flag starts off.
            this.SyncWorkArea = false;
            this.SyncUploadedFiles = false;
            this.SyncUploadedImages = false;
            this.SyncAssets = false;
            this.SyncPrivateAssets = false;
            this.SyncTemplates = false;
            this.SyncDatabase = false;
            this.SyncAssetLibrary = false;
        }


        /// <summary>
        /// Takes an ISyncProfileActions instance
        /// </summary>
        /// <param name="syncProfile"></param>
        public SyncProfileActions(ISyncProfileActions syncProfile)
        {
            // Copies the source profile into this instance. Base fields come first, then the scope
            // filter, then the asset flags, then DBScope, then the remaining flags, and the
            // request state comes last.
            this.AssetLibraryPath = syncProfile.AssetLibraryPath;
            this.AssetsPath = syncProfile.AssetsPath;
            this.ExternalArgs = syncProfile.ExternalArgs;
            this.ConflictResolutionPolicy = syncProfile.ConflictResolutionPolicy;
            this.ConflictResolutionPolicyUp = syncProfile.ConflictResolutionPolicyUp;
            this.ForcePreInit = syncProfile.ForcePreInit;
            this.IsDestination = syncProfile.IsDestination;
            this.IsDownloadUpload = syncProfile.IsDownloadUpload;
            this.IsLoadBalancedCall = syncProfile.IsLoadBalancedCall;
            this.IsRemoteInitialSync = syncProfile.IsRemoteInitialSync;
            this.IsRemoteSite = syncProfile.IsRemoteSite;
            this.IsRemoteSiteLoadBalanced = syncProfile.IsRemoteSiteLoadBalanced;
            this.IsScheduledSync = syncProfile.IsScheduledSync;
            this.IsSiteLoadBalanced = syncProfile.IsSiteLoadBalanced;
            this.LocalSiteConnString = syncProfile.LocalSiteConnString;
            this.MaxRemoteRowVersion = syncProfile.MaxRemoteRowVersion;
            this.MaxRowVersion = syncProfile.MaxRowVersion;
            this.MinRemoteRowVersion = syncProfile.MinRemoteRowVersion;
            this.MinRowVersion = syncProfile.MinRowVersion;
            this.PrivateAssetsPath = syncProfile.PrivateAssetsPath;
            this.PrivateCatalog = syncProfile.PrivateCatalog;
            this.PublishCatalog = syncProfile.PublishCatalog;
            this.Recursive = syncProfile.Recursive;
            this.RemoteServerName = syncProfile.RemoteServerName;
            this.RemoteAssetLibraryPath = syncProfile.RemoteAssetLibraryPath;
            this.RemoteAssetsPath = syncProfile.RemoteAssetsPath;
            this.RemotePrivateAssetsPath = syncProfile.RemotePrivateAssetsPath;
            this.RemotePrivateCatalog = syncProfile.RemotePrivateCatalog;
            this.RemotePublishCatalog = syncProfile.RemotePublishCatalog;
            this.RemoteScheduleId = syncProfile.RemoteScheduleId;
            this.RemoteSiteConnString = syncProfile.RemoteSiteConnString;
            this.RemoteSitePath = syncProfile.RemoteSitePath;
            this.RemoteUploadedFilesPath = syncProfile.RemoteUploadedFilesPath;
            this.RemoteUploadedImagesPath = syncProfile.RemoteUploadedImagesPath;
            this.RemoteUrl = syncProfile.RemoteUrl;
            this.RemoteWebSitePath = syncProfile.RemoteWebSitePath;
            this.RemoteWorkareaPath = syncProfile.RemoteWorkareaPath;
            this.SyncIntent = syncProfile.SyncIntent;

            // A fresh filter with empty lists is built, and the source entries are added one by
            // one. This gives the copy lists of its own, so later edits to either profile's filter
            // lists do not reach the other.
            this.ScopeFilter = new EkFileSyncScopeFilter(new List<string>(), new List<string>(), FileAttributes.Normal, new List<string>(), new List<string>());
            // Each list is copied only when both the source filter and that list are non-null.
            // Otherwise the copy keeps the empty list created above.
            if (syncProfile.ScopeFilter != null && syncProfile.ScopeFilter.FileNameExcludes != null)
            {
                foreach (string fileNameExclude in syncProfile.ScopeFilter.FileNameExcludes)
                {
                    this.ScopeFilter.FileNameExcludes.Add(fileNameExclude);
                }
            }
            if (syncProfile.ScopeFilter != null && syncProfile.ScopeFilter.FileNameIncludes != null)
            {
                foreach (string fileNameInclude in syncProfile.ScopeFilter.FileNameIncludes)
                {
                    this.ScopeFilter.FileNameIncludes.Add(fileNameInclude);
                }
            }
            if (syncProfile.ScopeFilter != null && syncProfile.ScopeFilter.SubdirectoryExcludes != null)
            {
                foreach (string subDirExclude in syncProfile.ScopeFilter.SubdirectoryExcludes)
                {
                    this.ScopeFilter.SubdirectoryExcludes.Add(subDirExclude);
                }
            }
            if (syncProfile.ScopeFilter != null && syncProfile.ScopeFilter.SubdirectoryIncludes != null)
            {
                foreach (string subDirInclude in syncProfile.ScopeFilter.SubdirectoryIncludes)
                {
                    this.ScopeFilter.SubdirectoryIncludes.Add(subDirInclude);
                }
            }
            if (syncProfile.ScopeFilter != null)
            {
                // The lock taken is the one on this profile's new filter, and the source mask is
                // read while holding it. The mask is only replaced when a source filter exists;
                // otherwise it stays FileAttributes.Normal.
                lock (ScopeFilter.AttributeExcludeMaskSyncLock)
                {
                    this.ScopeFilter.AttributeExcludeMask = syncProfile.ScopeFilter.AttributeExcludeMask;
                }
            }

            this.SitePath = syncProfile.SitePath;
            this.SiteUrl = syncProfile.SiteUrl;
            this.SourceServerName = syncProfile.SourceServerName;

            // Outside preview mode, SyncAssets or SyncAssetLibrary on the source turns on both
            // here. In preview mode both are copied as is. When neither applies, the flags stay at
            // their false defaults.
            if (!syncProfile.PreviewMode && (syncProfile.SyncAssetLibrary || syncProfile.SyncAssets))
            {
                this.SyncAssets = true;
                this.SyncAssetLibrary = true;
            }
            else if (syncProfile.PreviewMode)
            {
                this.SyncAssets = syncProfile.SyncAssets;
                this.SyncAssetLibrary = syncProfile.SyncAssetLibrary;
            }

            // DBScope is rebuilt only from a non-null, non-empty source list. A null or empty
            // source leaves DBScope as the base constructor left it.
            if (syncProfile.DBScope != null && syncProfile.DBScope.Count > 0)
            {
                this.DBScope = new List<SyncDBScope>();
                foreach (SyncDBScope type in syncProfile.DBScope)
                {
                    this.DBScope.Add(type);
                }
            }

            // This reassigns SyncAssets from the source, so after the constructor SyncAssets
            // always equals the source value. Only SyncAssetLibrary keeps the effect of the block
            // above. Example: outside preview, with source SyncAssetLibrary true and SyncAssets
            // false, the copy ends with SyncAssetLibrary true and SyncAssets false.
            this.SyncAssets = syncProfile.SyncAssets;                
            this.SyncBin = syncProfile.SyncBin;
            this.SyncDatabase = syncProfile.SyncDatabase;
            this.SyncDirection = syncProfile.SyncDirection;
            this.SyncID = syncProfile.SyncID;
            this.SyncOriginalDirection = syncProfile.SyncOriginalDirection;
            this.SyncPrivateAssets = syncProfile.SyncPrivateAssets;
            this.SyncStartTime = syncProfile.SyncStartTime;
            this.SyncTemplates = syncProfile.SyncTemplates;
            this.SyncUploadedFiles = syncProfile.SyncUploadedFiles;
            this.SyncUploadedImages = syncProfile.SyncUploadedImages;
            this.SyncWorkArea = syncProfile.SyncWorkArea;
            this.UploadedFilesPath = syncProfile.UploadedFilesPath;
            this.UploadedImagesPath = syncProfile.UploadedImagesPath;
            this.UserId = syncProfile.UserId;
            this.UserTimeZone = syncProfile.UserTimeZone;
            this.WebSitePath = syncProfile.WebSitePath;
            this.WorkareaPath = syncProfile.WorkareaPath;
            this.PreviewMode = syncProfile.PreviewMode;
            // The request state is set through SetRequestState rather than by property assignment,
            // and it is applied after every other field.
            this.SetRequestState(syncProfile.RequestState);
        }


        /// <summary>
        /// Takes an ISyncProfile instance
        /// </summary>
        /// <param name="basicSyncProfile"></param>
        public SyncProfileActions(ISyncProfile basicSyncProfile)
        {
            // Copies a base-only profile. ExternalArgs and all eight Sync flags (WorkArea,
            // UploadedFiles, UploadedImages, Assets, PrivateAssets, Templates, Database,
            // AssetLibrary) are not read. SyncBin is copied. The eight flags therefore stay at
            // their false defaults until they are set later.
            this.AssetLibraryPath = basicSyncProfile.AssetLibraryPath;
            this.AssetsPath = basicSyncProfile.AssetsPath;
            this.ConflictResolutionPolicy = basicSyncProfile.ConflictResolutionPolicy;
            this.ConflictResolutionPolicyUp = basicSyncProfile.ConflictResolutionPolicyUp;
            this.ForcePreInit = basicSyncProfile.ForcePreInit;
            this.IsDestination = basicSyncProfile.IsDestination;
            this.IsDownloadUpload = basicSyncProfile.IsDownloadUpload;
            this.IsLoadBalancedCall = basicSyncProfile.IsLoadBalancedCall;
            this.IsRemoteInitialSync = basicSyncProfile.IsRemoteInitialSync;
            this.IsRemoteSite = basicSyncProfile.IsRemoteSite;
            this.IsRemoteSiteLoadBalanced = basicSyncProfile.IsRemoteSiteLoadBalanced;
            this.IsScheduledSync = basicSyncProfile.IsScheduledSync;
            this.IsSiteLoadBalanced = basicSyncProfile.IsSiteLoadBalanced;
            this.LocalSiteConnString = basicSyncProfile.LocalSiteConnString;
            this.MaxRemoteRowVersion = basicSyncProfile.MaxRemoteRowVersion;
            this.MaxRowVersion = basicSyncProfile.MaxRowVersion;
            this.MinRemoteRowVersion = basicSyncProfile.MinRemoteRowVersion;
            this.MinRowVersion = basicSyncProfile.MinRowVersion;
            this.PrivateAssetsPath = basicSyncProfile.PrivateAssetsPath;
            this.PrivateCatalog = basicSyncProfile.PrivateCatalog;
            this.PublishCatalog = basicSyncProfile.PublishCatalog;
            this.Recursive = basicSyncProfile.Recursive;
            this.RemoteServerName = basicSyncProfile.RemoteServerName;
            this.RemoteAssetLibraryPath = basicSyncProfile.RemoteAssetLibraryPath;
            this.RemoteAssetsPath = basicSyncProfile.RemoteAssetsPath;
            this.RemotePrivateAssetsPath = basicSyncProfile.RemotePrivateAssetsPath;
            this.RemotePrivateCatalog = basicSyncProfile.RemotePrivateCatalog;
            this.RemotePublishCatalog = basicSyncProfile.RemotePublishCatalog;
            this.RemoteScheduleId = basicSyncProfile.RemoteScheduleId;
            this.RemoteSiteConnString = basicSyncProfile.RemoteSiteConnString;
            this.RemoteSitePath = basicSyncProfile.RemoteSitePath;
            this.RemoteUploadedFilesPath = basicSyncProfile.RemoteUploadedFilesPath;
            this.RemoteUploadedImagesPath = basicSyncProfile.RemoteUploadedImagesPath;
            this.RemoteUrl = basicSyncProfile.RemoteUrl;
            this.RemoteWebSitePath = basicSyncProfile.RemoteWebSitePath;
            this.RemoteWorkareaPath = basicSyncProfile.RemoteWorkareaPath;
            this.SyncIntent = basicSyncProfile.SyncIntent;

            // The scope filter is rebuilt exactly as in the other constructor, so the copy owns
            // its lists, and the mask falls back to FileAttributes.Normal when the source has no
            // filter.
            this.ScopeFilter = new EkFileSyncScopeFilter(new List<string>(), new List<string>(), System.IO.FileAttributes.Normal, new List<string>(), new List<string>());
            if (basicSyncProfile.ScopeFilter != null && basicSyncProfile.ScopeFilter.FileNameExcludes != null)
            {
                foreach (string fileNameExclude in basicSyncProfile.ScopeFilter.FileNameExcludes)
                {
                    this.ScopeFilter.FileNameExcludes.Add(fileNameExclude);
                }
            }
            if (basicSyncProfile.ScopeFilter != null && basicSyncProfile.ScopeFilter.FileNameIncludes != null)
            {
                foreach (string fileNameInclude in basicSyncProfile.ScopeFilter.FileNameIncludes)
                {
                    this.ScopeFilter.FileNameIncludes.Add(fileNameInclude);
                }
            }
            if (basicSyncProfile.ScopeFilter != null && basicSyncProfile.ScopeFilter.SubdirectoryExcludes != null)
            {
                foreach (string subDirExclude in basicSyncProfile.ScopeFilter.SubdirectoryExcludes)
                {
                    this.ScopeFilter.SubdirectoryExcludes.Add(subDirExclude);
                }
            }
            if (basicSyncProfile.ScopeFilter != null && basicSyncProfile.ScopeFilter.SubdirectoryIncludes != null)
            {
                foreach (string subDirInclude in basicSyncProfile.ScopeFilter.SubdirectoryIncludes)
                {
                    this.ScopeFilter.SubdirectoryIncludes.Add(subDirInclude);
                }
            }
            if (basicSyncProfile.ScopeFilter != null)
            {
                lock (ScopeFilter.AttributeExcludeMaskSyncLock)
                {
                    this.ScopeFilter.AttributeExcludeMask = basicSyncProfile.ScopeFilter.AttributeExcludeMask;
                }
            }

            this.SitePath = basicSyncProfile.SitePath;
            this.SiteUrl = basicSyncProfile.SiteUrl;
            this.SourceServerName = basicSyncProfile.SourceServerName;

            // As above, DBScope is copied only when the source list is non-null and has entries.
            if (basicSyncProfile.DBScope != null && basicSyncProfile.DBScope.Count > 0)
            {
                this.DBScope = new List<SyncDBScope>();
                foreach (SyncDBScope type in basicSyncProfile.DBScope)
                {
                    this.DBScope.Add(type);
                }
            }
            this.SyncBin = basicSyncProfile.SyncBin;
            this.SyncDirection = basicSyncProfile.SyncDirection;
            this.SyncID = basicSyncProfile.SyncID;
            this.SyncOriginalDirection = basicSyncProfile.SyncOriginalDirection;
            this.SyncStartTime = basicSyncProfile.SyncStartTime;
            this.UploadedFilesPath = basicSyncProfile.UploadedFilesPath;
            this.UploadedImagesPath = basicSyncProfile.UploadedImagesPath;
            this.UserId = basicSyncProfile.UserId;
            this.UserTimeZone = basicSyncProfile.UserTimeZone;
            this.WebSitePath = basicSyncProfile.WebSitePath;
            this.WorkareaPath = basicSyncProfile.WorkareaPath;
            this.PreviewMode = basicSyncProfile.PreviewMode;
            this.SetRequestState(basicSyncProfile.RequestState);
        }

      
        /// <summary>
        /// Setups up the sync profile actions to only sync certain types of data.
        /// </summary>
        /// <param name="hasJallavikScope">True if the sync profile includes "jallavik" scope</param>
        public void ConfigureFileSyncActions(out bool? hasJallavikScope)
        {
            // The result is always true or false; it is never null despite the nullable type. It
            // is false when DBScope is null or lacks the jallavik entry.
            hasJallavikScope = true;
            // The out value is set before the DBScope checks, so it ends true only when DBScope is
            // non-null and contains jallavik.
            if (null == DBScope)
            {
                hasJallavikScope = false;
            }
            else if (null != DBScope && !DBScope.Contains(SyncDBScope.jallavik))
            {
                hasJallavikScope = false;
            }

            // When the file sync provider is disabled globally, the seven folder flags are
            // cleared. SyncDatabase is left as it is, so a database-only sync can still proceed.
            if (SyncEnumeration.DisableFileSyncProvider)
            {
                SyncAssets = SyncUploadedFiles = SyncUploadedImages = SyncPrivateAssets = SyncAssetLibrary = SyncWorkArea = SyncTemplates = false;
            }
        }

        /// <summary>
        /// Returns true when ExternalArgs holds any non-empty text. A null or empty value gives
        /// false.
        /// </summary>
        public bool IsAzureESyncRequest()
        {
            return (!string.IsNullOrEmpty(this.ExternalArgs));
        }
        /// <summary>
        /// Builds a base-typed copy from this object through the merge helper, then stamps the copy
        /// with the requested state. This object's own state is not changed.
        /// </summary>
        public virtual BasicSyncProfile GetBasicSyncProfileCopy(ESyncRequestState state)
        {
            BasicSyncProfile result = BaseOrChildObjectMergeHelper<SyncProfileActions, BasicSyncProfile>.CreateNewBaseObject(this);
            result.SetRequestState(state);
            return result;
        }
        /// <summary>
        /// Nothing changes unless PropagateStateChanges is present and true. A null or false value
        /// skips the base update as well.
        /// </summary>
        public override void UpdateState(Cms.CoreService.SyncProfile profile)
        {
            if (profile.PropagateStateChanges.HasValue && profile.PropagateStateChanges.HasValue && profile.PropagateStateChanges.Value)
            {

                // The base fields are updated first. After that, each nullable flag overwrites the
                // local flag only when it has a value, so a partly filled config changes only the
                // flags it carries.
                base.UpdateState(profile);
                if (profile.FileSyncConfig != null)
                {
                    if (profile.FileSyncConfig.SyncWorkArea.HasValue)
                    {
                        SyncWorkArea = profile.FileSyncConfig.SyncWorkArea.Value;
                    }
                    if (profile.FileSyncConfig.SyncUploadedFiles.HasValue)
                    {
                        SyncUploadedFiles = profile.FileSyncConfig.SyncUploadedFiles.Value;
                    }
                    if (profile.FileSyncConfig.SyncUploadedImages.HasValue)
                    {
                        SyncUploadedImages = profile.FileSyncConfig.SyncUploadedImages.Value;
                    }
                    if (profile.FileSyncConfig.SyncAssets.HasValue)

                    {
                        SyncAssets = profile.FileSyncConfig.SyncAssets.Value;
                    }
                    if (profile.FileSyncConfig.SyncPrivateAssets.HasValue)
                    {
                        SyncPrivateAssets = profile.FileSyncConfig.SyncPrivateAssets.Value;
                    }
                    if (profile.FileSyncConfig.SyncTemplates.HasValue)
                    {
                        SyncTemplates = profile.FileSyncConfig.SyncTemplates.Value;
                    }
                    if (profile.FileSyncConfig.SyncAssetLibrary.HasValue)
                    {
                        SyncAssetLibrary = profile.FileSyncConfig.SyncAssetLibrary.Value;
                    }
                }
                // SyncDatabase comes from the database config rather than the file config. It is
                // updated on the same has-value rule.
                if (profile.DatabaseSyncConfig != null)
                {
                    if (profile.DatabaseSyncConfig.SyncDatabase.HasValue)
                    {
                        SyncDatabase = profile.DatabaseSyncConfig.SyncDatabase.Value;
                    }
                }
            }
        }
        /// <summary>
        /// Starts from the base conversion and writes all eight flags into it. FileSyncConfig and
        /// DatabaseSyncConfig are dereferenced without a null check, so the base result is expected
        /// to have both set.
        /// </summary>
        public override Cms.CoreService.SyncProfile ToSyncProfileInstance()
        {
            Cms.CoreService.SyncProfile cslpProfile = base.ToSyncProfileInstance();
            cslpProfile.FileSyncConfig.SyncWorkArea = SyncWorkArea;
            cslpProfile.FileSyncConfig.SyncUploadedFiles = SyncUploadedFiles;
            cslpProfile.FileSyncConfig.SyncUploadedImages = SyncUploadedImages;
            cslpProfile.FileSyncConfig.SyncAssets = SyncAssets;
            cslpProfile.FileSyncConfig.SyncPrivateAssets = SyncPrivateAssets;
            cslpProfile.FileSyncConfig.SyncTemplates = SyncTemplates;
            cslpProfile.DatabaseSyncConfig.SyncDatabase = SyncDatabase;
            cslpProfile.FileSyncConfig.SyncAssetLibrary = SyncAssetLibrary;
            return cslpProfile;
        }

        /// <summary>
        /// Attempts a full deep copy through serialization and stamps it with the given state. On
        /// any exception, the error is written to the console together with the state.
        /// </summary>
        public override object Clone(ESyncRequestState state)
        {
            try
            {
                BasicSyncProfile result = ObjectSerializer.DeepClone<SyncProfileActions>(this);
                result.SetRequestState(state);
                return result;
            }
            catch (Exception x)
            {
                ConsoleWriter.WriteLine(x, new object[] { state });
            }
            // The fallback is a shallow MemberwiseClone. It shares reference fields, such as the
            // scope filter and DBScope, with this object, and its request state is not set to the
            // requested state.
            return MemberwiseClone();
        }

        /// <summary>
        /// Returns true if this profile can sync any file-based data.
        /// </summary>
        /// <returns></returns>
        public bool SyncsFiles()
        {
            // SyncDatabase is not part of this test. A database-only profile returns false.
            return (this.SyncAssetLibrary || this.SyncAssets || this.SyncPrivateAssets || this.SyncUploadedFiles || this.SyncUploadedImages || this.SyncTemplates || this.SyncWorkArea);
        }

        /// <summary>
        /// Sets or clears the sync of all folders
        /// </summary>
        /// <param name="sync"></param>
        public void SetSyncAllFolders(bool sync)
        {
            // SyncDatabase is not touched, so this switches only the seven folder flags on or off
            // together.
            this.SyncAssetLibrary = sync;
            this.SyncAssets = sync;
            this.SyncPrivateAssets = sync;
            this.SyncUploadedFiles = sync;
            this.SyncUploadedImages = sync;
            this.SyncTemplates = sync;
            this.SyncWorkArea = sync;
        }

        /// <summary>
        /// Copies only the seven folder flags from the source. A null source throws at the first
        /// read.
        /// </summary>
        public void SetSyncAllFolders(SyncProfileActions source)
        {
            this.SyncAssetLibrary = source.SyncAssetLibrary;
            this.SyncAssets = source.SyncAssets;
            this.SyncPrivateAssets = source.SyncPrivateAssets;
            this.SyncUploadedFiles = source.SyncUploadedFiles;
            this.SyncUploadedImages = source.SyncUploadedImages;
            this.SyncTemplates = source.SyncTemplates;
            this.SyncWorkArea = source.SyncWorkArea;
        }
        /// <summary>
        /// With onlyCheckConfiguration true, this returns false whenever the
        /// DoNotForceLBSyncDuringESync setting is on. Otherwise that setting blocks load balancing
        /// only when neither templates nor work area are synced. Example: with the setting on,
        /// onlyCheckConfiguration false and SyncTemplates true, the result is true. With the
        /// setting off, the result is always true.
        /// </summary>
        public bool ConfigurationAllowsFileLoadBalancingOnRemoteServersDuringESync(bool onlyCheckConfiguration = false)
        {
            if (onlyCheckConfiguration && CommonConfig.DoNotForceLBSyncDuringESync()) 
            { 
                return false; 
            }

            if (CommonConfig.DoNotForceLBSyncDuringESync() &&
                !SyncTemplates &&
                !SyncWorkArea)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// The checks run in order. The configuration must allow load balancing, and the file sync
        /// provider must be enabled. The profile must sync at least one folder, and it must not
        /// itself be a load-balanced call. On top of that, either side must be load balanced or
        /// IsESyncLoadBalancingEnabled must be true.
        /// </summary>
        public bool AllowFileLoadBalancingOnRemoteServersDuringESync()
        {
            if (!ConfigurationAllowsFileLoadBalancingOnRemoteServersDuringESync())
            {
                return false;
            }

            if (SyncEnumeration.DisableFileSyncProvider)
                return false;

            // The IsLoadBalancedCall test keeps a call that is already load balanced from being
            // approved for load balancing again.
            if (SyncsFiles() && !IsLoadBalancedCall)
            {
                if (IsSiteLoadBalanced || IsRemoteSiteLoadBalanced)
                {
                    return true;
                }
                if (IsESyncLoadBalancingEnabled.HasValue && IsESyncLoadBalancingEnabled.Value)
                {
                    return true;
                }

            }
            return false;
        }
        /// <summary>
        /// Builds the list of local and remote folder paths involved in the sync. A null list
        /// derives the folders from the flags. A non-null list is used as given, so an empty list
        /// yields no paths even when flags are set.
        /// </summary>
        public List<SyncingFolderPath> GetSyncingFolderPaths(List<FolderToSync> foldersSynced)
        {
            // configure list of paths that were synced.
            List<SyncingFolderPath> paths = new List<SyncingFolderPath>();
            if (foldersSynced == null)
            {
                // Any asset flag adds the asset-library paths first. This mirrors
                // GetFileSyncFilters, where the asset-library filter also precedes the others.
                if (SyncAssetLibrary || SyncAssets || SyncPrivateAssets)
                    AddAssetLibraryFoldersToPath(paths);
                if (SyncAssets)
                    AddAssetsFoldersToPath(paths);
                if (SyncPrivateAssets)
                    AddPrivateAssetsFoldersToPath(paths);
                if (SyncUploadedFiles)
                    AddUploadedFilesFoldersToPath(paths);
                if (SyncUploadedImages)
                    AddUploadedImagesFoldersToPath(paths);
                if (SyncTemplates)
                    AddTemplateFoldersToPath(paths);
                if (SyncWorkArea)
                    AddWorkAreaFoldersToPath(paths);
            }
            else
            {
                // Entries are processed in list order with no de-duplication. Example: the list
                // [Assets, PrivateAssets] adds asset paths, library paths, private-asset paths and
                // then library paths again, so the library paths appear twice.
                for (int idx = 0; idx < foldersSynced.Count; idx++)
                {
                    switch (foldersSynced[idx])
                    {
                        case FolderToSync.AssetLibrary:
                            AddAssetLibraryFoldersToPath(paths);
                            break;
                        // Assets and PrivateAssets also pull in the asset-library paths, after
                        // their own paths. This differs from the flag path above, where the
                        // library paths come first.
                        case FolderToSync.Assets:
                            AddAssetsFoldersToPath(paths);
                            AddAssetLibraryFoldersToPath(paths);
                            break;
                        case FolderToSync.PrivateAssets:
                            AddPrivateAssetsFoldersToPath(paths);
                            AddAssetLibraryFoldersToPath(paths);
                            break;
                        case FolderToSync.Templates:
                            AddTemplateFoldersToPath(paths);
                            break;
                        case FolderToSync.UploadedFiles:
                            AddUploadedFilesFoldersToPath(paths);
                            break;
                        case FolderToSync.UploadedImages:
                            AddUploadedImagesFoldersToPath(paths);
                            break;
                        case FolderToSync.Workarea:
                            AddWorkAreaFoldersToPath(paths);
                            break;
                        // Unlisted enum values add nothing.
                        default:
                            break;
                    }
                }
            }
            return paths;
        }

        /// <summary>
        /// Every Add helper follows the same pattern. It adds the local path tagged as the sending
        /// server and the remote path tagged as the receiving server, skips a null or empty path,
        /// and lowercases each path with the current culture.
        /// </summary>
        private void AddWorkAreaFoldersToPath(List<SyncingFolderPath> paths)
        {
            if (!string.IsNullOrEmpty(this.WorkareaPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.SendingServerPath, this.WorkareaPath.ToLower()));
            }
            if (!string.IsNullOrEmpty(this.RemoteWorkareaPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.ReceivingServerPath, this.RemoteWorkareaPath.ToLower()));
            }
        }

        /// <summary>
        /// For templates, the local side uses SitePath while the remote side uses
        /// RemoteWebSitePath.
        /// </summary>
        private void AddTemplateFoldersToPath(List<SyncingFolderPath> paths)
        {
            if (!string.IsNullOrEmpty(this.SitePath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.SendingServerPath, this.SitePath.ToLower()));
            }
            if (!string.IsNullOrEmpty(this.RemoteWebSitePath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.ReceivingServerPath, this.RemoteWebSitePath.ToLower()));
            }
        }

        private void AddUploadedImagesFoldersToPath(List<SyncingFolderPath> paths)
        {
            if (!string.IsNullOrEmpty(this.UploadedImagesPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.SendingServerPath, this.UploadedImagesPath.ToLower()));
            }
            if (!string.IsNullOrEmpty(this.RemoteUploadedImagesPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.ReceivingServerPath, this.RemoteUploadedImagesPath.ToLower()));
            }
        }

        private void AddUploadedFilesFoldersToPath(List<SyncingFolderPath> paths)
        {
            if (!string.IsNullOrEmpty(this.UploadedFilesPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.SendingServerPath, this.UploadedFilesPath.ToLower()));
            }
            if (!string.IsNullOrEmpty(this.RemoteUploadedFilesPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.ReceivingServerPath, this.RemoteUploadedFilesPath.ToLower()));
            }
        }

        private void AddPrivateAssetsFoldersToPath(List<SyncingFolderPath> paths)
        {
            if (!string.IsNullOrEmpty(this.PrivateAssetsPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.SendingServerPath, this.PrivateAssetsPath.ToLower()));
            }
            if (!string.IsNullOrEmpty(this.RemotePrivateAssetsPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.ReceivingServerPath, this.RemotePrivateAssetsPath.ToLower()));
            }
        }

        private void AddAssetsFoldersToPath(List<SyncingFolderPath> paths)
        {
            if (!string.IsNullOrEmpty(this.AssetsPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.SendingServerPath, this.AssetsPath.ToLower()));
            }
            if (!string.IsNullOrEmpty(this.RemoteAssetsPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.ReceivingServerPath, this.RemoteAssetsPath.ToLower()));
            }
        }

        /// <summary>
        /// This helper can run more than once for the same list, so callers may receive repeated
        /// entries.
        /// </summary>
        private void AddAssetLibraryFoldersToPath(List<SyncingFolderPath> paths)
        {
            if (!string.IsNullOrEmpty(this.AssetLibraryPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.SendingServerPath, this.AssetLibraryPath.ToLower()));
            }
            if (!string.IsNullOrEmpty(this.RemoteAssetLibraryPath))
            {
                paths.Add(new SyncingFolderPath(SyncedPathSource.ReceivingServerPath, this.RemoteAssetLibraryPath.ToLower()));
            }
        }

        /// <summary>
        /// A null list is passed through unchanged to LoadBalancingProfile, which receives this
        /// profile as well.
        /// </summary>
        public LoadBalancingProfile GetLoadBalancingProfile(List<FolderToSync> foldersSynced = null)
        {
            return new LoadBalancingProfile(this, foldersSynced);
        }

        /// <summary>
        /// Filters are added in a fixed order, with the asset library first, then assets, private
        /// assets, uploaded files and uploaded images. Templates and work area follow only when
        /// they are not skipped. Example: with SyncPrivateAssets and SyncWorkArea set and
        /// skipTemplatesAndWorkArea true, the result is [SyncAssetLibrary, SyncPrivateAssets].
        /// </summary>
        public List<FileSyncFilter> GetFileSyncFilters(bool skipTemplatesAndWorkArea)
        {
            List<FileSyncFilter> fileSyncFilters = new List<FileSyncFilter>();

            // The asset-library filter is added whenever any asset flag is on, even if
            // SyncAssetLibrary itself is false.
            if (this.SyncAssetLibrary || this.SyncAssets || this.SyncPrivateAssets)
            {
                fileSyncFilters.Add(FileSyncFilter.SyncAssetLibrary);
            }
            if (this.SyncAssets)
            {
                fileSyncFilters.Add(FileSyncFilter.SyncAssets);
            }
            if (this.SyncPrivateAssets)
            {
                fileSyncFilters.Add(FileSyncFilter.SyncPrivateAssets);
            }
            if (this.SyncUploadedFiles)
            {
                fileSyncFilters.Add(FileSyncFilter.SyncUploadedFiles);
            }
            if (this.SyncUploadedImages)
            {
                fileSyncFilters.Add(FileSyncFilter.SyncUploadedImages);
            }
            // Passing true drops templates and work area even when their flags are set. The other
            // filters are unaffected.
            if (!skipTemplatesAndWorkArea)
            {
                if (this.SyncTemplates)
                {
                    fileSyncFilters.Add(FileSyncFilter.SyncTemplates);
                }
                if (this.SyncWorkArea)
                {
                    fileSyncFilters.Add(FileSyncFilter.SyncWorkArea);
                }
            }

            // The list is new on each call and may be empty when no folder flags are set.
            return fileSyncFilters;
        }
    }
}
