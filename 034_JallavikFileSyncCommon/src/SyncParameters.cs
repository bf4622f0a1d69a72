/*
 * Extends the common sync settings with one on/off switch per content area (work area, uploaded
 * files and images, assets, private assets, templates, database, asset library) and a serialized
 * job request. One copy constructor reads an IFileSyncParams and copies the common settings
 * together with the switches, tying the asset and asset-library switches together outside preview
 * mode. The other reads an ISyncCommonParams and copies only the common settings, so every switch
 * stays false. Neither copies SerializedParameterXml, ExternalArgs or RelationshipToken.
 * GetNewBaseInstance and Clone give a base-typed copy and a shallow copy.
 */
using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Obsolete with false only raises a compiler warning where the type is used. The DataMember
    /// properties declared here are serialized along with the inherited ones.
    /// </summary>
    [DataContract]
    [Obsolete("Use SyncProfileActions instead.", false)]
    public class SyncParameters : SyncCommonParams, IFileSyncParams, ICloneable
    {
        #region Members

        [DataMember]
        public bool SyncWorkArea { get; set; }

        [DataMember]
        public bool SyncUploadedFiles { get; set; }

        [DataMember]
        public bool SyncUploadedImages { get; set; }

        [DataMember]
        public bool SyncAssets { get; set; }

        [DataMember]
        public bool SyncPrivateAssets { get; set; }

        [DataMember]
        public bool SyncTemplates { get; set; }

        [DataMember]
        public bool SyncDatabase { get; set; }

        [DataMember]
        public bool SyncAssetLibrary { get; set; }

        /// <summary>The sync request of a queued job (Jallavik.Sync.Entities.Job), as XML.</summary>
        [DataMember]
        public string SerializedParameterXml { get; set; }

        #endregion Members

        /// <summary>
        /// Sets the eight switches to false, which is already their default. The base parameterless
        /// constructor runs first, so ScopeFilter and DBScope stay null.
        /// </summary>
        public SyncParameters()
        {
            SyncWorkArea = false;
            SyncUploadedFiles = false;
            SyncUploadedImages = false;
            SyncAssets = false;
            SyncPrivateAssets = false;
            SyncTemplates = false;
            SyncDatabase = false;
            SyncAssetLibrary = false;
        }

        /// <summary>
        /// The argument's compile-time type decides which of the two copy constructors runs. A null
        /// argument throws on the first read. Values are copied property by property through the
        /// base parameterless constructor, so none of the base constructor's warnings for null
        /// input are written.
        /// </summary>
        public SyncParameters(IFileSyncParams syncParams)
        {
            AssetLibraryPath = syncParams.AssetLibraryPath;
            AssetsPath = syncParams.AssetsPath;
            ConflictResolutionPolicy = syncParams.ConflictResolutionPolicy;
            ConflictResolutionPolicyUp = syncParams.ConflictResolutionPolicyUp;
            ForcePreInit = syncParams.ForcePreInit;
            IsDestination = syncParams.IsDestination;
            IsDownloadUpload = syncParams.IsDownloadUpload;
            IsLoadBalancedCall = syncParams.IsLoadBalancedCall;
            IsRemoteInitialSync = syncParams.IsRemoteInitialSync;
            IsRemoteSite = syncParams.IsRemoteSite;
            IsRemoteSiteLoadBalanced = syncParams.IsRemoteSiteLoadBalanced;
            IsScheduledCall = syncParams.IsScheduledCall;
            IsSiteLoadBalanced = syncParams.IsSiteLoadBalanced;
            LocalSiteName = syncParams.LocalSiteName;
            MaxRemoteRowVersion = syncParams.MaxRemoteRowVersion;
            MaxRowVersion = syncParams.MaxRowVersion;
            MinRemoteRowVersion = syncParams.MinRemoteRowVersion;
            MinRowVersion = syncParams.MinRowVersion;
            PrivateAssetsPath = syncParams.PrivateAssetsPath;
            PrivateCatalog = syncParams.PrivateCatalog;
            PublishCatalog = syncParams.PublishCatalog;
            Recursive = syncParams.Recursive;
            RemoteAddress = syncParams.RemoteAddress;
            RemoteAssetLibraryPath = syncParams.RemoteAssetLibraryPath;
            RemoteAssetsPath = syncParams.RemoteAssetsPath;
            RemotePrivateAssetsPath = syncParams.RemotePrivateAssetsPath;
            RemotePrivateCatalog = syncParams.RemotePrivateCatalog;
            RemotePublishCatalog = syncParams.RemotePublishCatalog;
            RemoteScheduleId = syncParams.RemoteScheduleId;
            RemoteSiteName = syncParams.RemoteSiteName;
            RemoteSitePath = syncParams.RemoteSitePath;
            RemoteUploadedFilesPath = syncParams.RemoteUploadedFilesPath;
            RemoteUploadedImagesPath = syncParams.RemoteUploadedImagesPath;
            RemoteUrl = syncParams.RemoteUrl;
            RemoteWebSitePath = syncParams.RemoteWebSitePath;
            RemoteWorkareaPath = syncParams.RemoteWorkareaPath;

            // A new filter with empty lists is always created, so ScopeFilter is never null after
            // this constructor, even when the source has none.
            ScopeFilter = new SyncScopeFilter(new List<string>(), new List<string>(),
                FileAttributes.Normal, new List<string>(), new List<string>());
            // Each list is copied item by item into the new filter, so this object does not share
            // filter lists with syncParams.
            if ((syncParams.ScopeFilter != null) &&
                (syncParams.ScopeFilter.FileNameExcludes != null))
            {
                foreach (string temp in syncParams.ScopeFilter.FileNameExcludes)
                {
                    ScopeFilter.FileNameExcludes.Add(temp);
                }
            }
            if ((syncParams.ScopeFilter != null) &&
                (syncParams.ScopeFilter.FileNameIncludes != null))
            {
                foreach (string temp in syncParams.ScopeFilter.FileNameIncludes)
                {
                    ScopeFilter.FileNameIncludes.Add(temp);
                }
            }
            if ((syncParams.ScopeFilter != null) &&
                (syncParams.ScopeFilter.SubdirectoryExcludes != null))
            {
                foreach (string temp in syncParams.ScopeFilter.SubdirectoryExcludes)
                {
                    ScopeFilter.SubdirectoryExcludes.Add(temp);
                }
            }
            if ((syncParams.ScopeFilter != null) &&
                (syncParams.ScopeFilter.SubdirectoryIncludes != null))
            {
                foreach (string temp in syncParams.ScopeFilter.SubdirectoryIncludes)
                {
                    ScopeFilter.SubdirectoryIncludes.Add(temp);
                }
            }
            // Without a source filter, the mask keeps the value set by the SyncScopeFilter
            // constructor.
            if (syncParams.ScopeFilter != null)
                ScopeFilter.AttributeExcludeMask = syncParams.ScopeFilter.AttributeExcludeMask;
            SitePath = syncParams.SitePath;
            SiteUrl = syncParams.SiteUrl;
            SourceAddress = syncParams.SourceAddress;
            // Reads the source's PreviewMode, not this object's. In preview mode the two switches
            // are copied as given; otherwise either one turns both on. Example: SyncAssets true
            // and SyncAssetLibrary false give true and true normally, but true and false in
            // preview mode. Both false leave both false.
            if (syncParams.PreviewMode)
            {
                SyncAssets = syncParams.SyncAssets;
                SyncAssetLibrary = syncParams.SyncAssetLibrary;
            }
            else
            {
                if (syncParams.SyncAssets || syncParams.SyncAssetLibrary)
                {
                    SyncAssets = true;
                    SyncAssetLibrary = true;
                }
            }
            // Built only when the source has at least one scope; otherwise DBScope stays null, not
            // empty.
            if (syncParams.DBScope != null && syncParams.DBScope.Count > 0)
            {
                DBScope = new List<SyncDBScope>();
                foreach (SyncDBScope temp in syncParams.DBScope)
                {
                    DBScope.Add(temp);
                }
            }
            // The remaining switches are copied as they are, with no coupling between them.
            SyncBin = syncParams.SyncBin;
            SyncDatabase = syncParams.SyncDatabase;
            SyncDirection = syncParams.SyncDirection;
            SyncID = syncParams.SyncID;
            SyncOriginalDirection = syncParams.SyncOriginalDirection;
            SyncPrivateAssets = syncParams.SyncPrivateAssets;
            SyncStartTime = syncParams.SyncStartTime;
            SyncTemplates = syncParams.SyncTemplates;
            SyncUploadedFiles = syncParams.SyncUploadedFiles;
            SyncUploadedImages = syncParams.SyncUploadedImages;
            SyncWorkArea = syncParams.SyncWorkArea;
            UploadedFilesPath = syncParams.UploadedFilesPath;
            UploadedImagesPath = syncParams.UploadedImagesPath;
            UserId = syncParams.UserId;
            WebSitePath = syncParams.WebSitePath;
            WorkareaPath = syncParams.WorkareaPath;
            // Assigned last; the asset coupling above has already used the source's value, so
            // moving this line does not change it.
            PreviewMode = syncParams.PreviewMode;
        }

        // FROM ISyncCommonParams
        //
        public SyncParameters(ISyncCommonParams syncParams)
        {
            // Copies the same common settings as the other constructor but reads no switch. All
            // eight stay false whatever the runtime type of syncParams.
            AssetLibraryPath = syncParams.AssetLibraryPath;
            AssetsPath = syncParams.AssetsPath;
            ConflictResolutionPolicy = syncParams.ConflictResolutionPolicy;
            ConflictResolutionPolicyUp = syncParams.ConflictResolutionPolicyUp;
            ForcePreInit = syncParams.ForcePreInit;
            IsDestination = syncParams.IsDestination;
            IsDownloadUpload = syncParams.IsDownloadUpload;
            IsLoadBalancedCall = syncParams.IsLoadBalancedCall;
            IsRemoteInitialSync = syncParams.IsRemoteInitialSync;
            IsRemoteSite = syncParams.IsRemoteSite;
            IsRemoteSiteLoadBalanced = syncParams.IsRemoteSiteLoadBalanced;
            IsScheduledCall = syncParams.IsScheduledCall;
            IsSiteLoadBalanced = syncParams.IsSiteLoadBalanced;
            LocalSiteName = syncParams.LocalSiteName;
            MaxRemoteRowVersion = syncParams.MaxRemoteRowVersion;
            MaxRowVersion = syncParams.MaxRowVersion;
            MinRemoteRowVersion = syncParams.MinRemoteRowVersion;
            MinRowVersion = syncParams.MinRowVersion;
            PrivateAssetsPath = syncParams.PrivateAssetsPath;
            PrivateCatalog = syncParams.PrivateCatalog;
            PublishCatalog = syncParams.PublishCatalog;
            Recursive = syncParams.Recursive;
            RemoteAddress = syncParams.RemoteAddress;
            RemoteAssetLibraryPath = syncParams.RemoteAssetLibraryPath;
            RemoteAssetsPath = syncParams.RemoteAssetsPath;
            RemotePrivateAssetsPath = syncParams.RemotePrivateAssetsPath;
            RemotePrivateCatalog = syncParams.RemotePrivateCatalog;
            RemotePublishCatalog = syncParams.RemotePublishCatalog;
            RemoteScheduleId = syncParams.RemoteScheduleId;
            RemoteSiteName = syncParams.RemoteSiteName;
            RemoteSitePath = syncParams.RemoteSitePath;
            RemoteUploadedFilesPath = syncParams.RemoteUploadedFilesPath;
            RemoteUploadedImagesPath = syncParams.RemoteUploadedImagesPath;
            RemoteUrl = syncParams.RemoteUrl;
            RemoteWebSitePath = syncParams.RemoteWebSitePath;
            RemoteWorkareaPath = syncParams.RemoteWorkareaPath;

            // As in the other constructor, the filter is always new and its lists are filled by
            // copying.
            ScopeFilter = new SyncScopeFilter(new List<string>(), new List<string>(),
                FileAttributes.Normal, new List<string>(), new List<string>());

            if ((syncParams.ScopeFilter != null) &&
                (syncParams.ScopeFilter.FileNameExcludes != null))
            {
                foreach (string temp in syncParams.ScopeFilter.FileNameExcludes)
                {
                    ScopeFilter.FileNameExcludes.Add(temp);
                }
            }
            if ((syncParams.ScopeFilter != null) &&
                (syncParams.ScopeFilter.FileNameIncludes != null))
            {
                foreach (string temp in syncParams.ScopeFilter.FileNameIncludes)
                {
                    ScopeFilter.FileNameIncludes.Add(temp);
                }
            }
            if ((syncParams.ScopeFilter != null) &&
                (syncParams.ScopeFilter.SubdirectoryExcludes != null))
            {
                foreach (string temp in syncParams.ScopeFilter.SubdirectoryExcludes)
                {
                    ScopeFilter.SubdirectoryExcludes.Add(temp);
                }
            }
            if ((syncParams.ScopeFilter != null) &&
                (syncParams.ScopeFilter.SubdirectoryIncludes != null))
            {
                foreach (string temp in syncParams.ScopeFilter.SubdirectoryIncludes)
                {
                    ScopeFilter.SubdirectoryIncludes.Add(temp);
                }
            }
            if (syncParams.ScopeFilter != null)
                ScopeFilter.AttributeExcludeMask = syncParams.ScopeFilter.AttributeExcludeMask;
            SitePath = syncParams.SitePath;
            SiteUrl = syncParams.SiteUrl;
            SourceAddress = syncParams.SourceAddress;
            // DBScope again stays null for an empty or null source.
            if (syncParams.DBScope != null && syncParams.DBScope.Count > 0)
            {
                DBScope = new List<SyncDBScope>();
                foreach (SyncDBScope temp in syncParams.DBScope)
                {
                    DBScope.Add(temp);
                }
            }
            SyncBin = syncParams.SyncBin;
            // Both directions are copied unchanged; neither is derived from the other here.
            SyncDirection = syncParams.SyncDirection;
            SyncID = syncParams.SyncID;
            SyncOriginalDirection = syncParams.SyncOriginalDirection;
            SyncStartTime = syncParams.SyncStartTime;
            UploadedFilesPath = syncParams.UploadedFilesPath;
            UploadedImagesPath = syncParams.UploadedImagesPath;
            UserId = syncParams.UserId;
            WebSitePath = syncParams.WebSitePath;
            WorkareaPath = syncParams.WorkareaPath;
            PreviewMode = syncParams.PreviewMode;
        }
        /// <summary>
        /// Delegates to the merge helper, the same call SyncParametersHelper.GetNewBaseInstance
        /// makes for an exact SyncParameters.
        /// </summary>
        public virtual SyncCommonParams GetNewBaseInstance()
        {
            return BaseOrChildObjectMergeHelper<SyncParameters, SyncCommonParams>.CreateNewBaseObject(this);
        }
        /// <summary>
        /// Returns a shallow copy of the runtime type. ScopeFilter and the DBScope list are shared
        /// with the original. Reassigning a string, flag or number on one object afterwards does
        /// not touch the other.
        /// </summary>
        public override object Clone()
        {
            return MemberwiseClone();
        }
    }
}
