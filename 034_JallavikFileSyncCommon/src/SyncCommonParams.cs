/*
 * Holds the settings of one sync between a local and a remote site: paired local and Remote paths
 * and catalogs, direction, conflict policies, row-version ranges, load-balancing and scheduling
 * flags, file filters and database scopes. The three-argument constructor fills the local fields
 * from one site configuration record and the Remote fields from the other. It takes the remaining
 * settings from an existing parameter object, logging and skipping whichever of the three inputs
 * is null. ConnectionInfo and RemoteConnectionInfo are aliases over the site names, and
 * SyncParametersHelper turns any parameter object into a SyncCommonParams.
 */
#region

using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;

#endregion
namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Only members tagged DataMember travel through data-contract serialization, so
    /// ConnectionInfo, RemoteConnectionInfo and RelationshipToken are left out there. The first two
    /// come back through the site names they wrap.
    /// </summary>
    [Obsolete("Use BasicSyncProfile instead.")]
    [Serializable]
    [DataContract]
    public class SyncCommonParams : ISyncRelationDetail, ISyncCommonParams, ICloneable
    {
        [DataMember]
        public string SiteUrl { get; set; }

        [DataMember]
        public string RemoteUrl { get; set; }

        [DataMember]
        public string LocalSiteName { get; set; }
        [DataMember]
        public string RemoteSiteName { get; set; }
        [DataMember]
        public string SitePath { get; set; }
        [DataMember]
        public string RemoteSitePath { get; set; }
        [DataMember]
        public string WorkareaPath { get; set; }
        [DataMember]
        public string RemoteWorkareaPath { get; set; }
        [DataMember]
        public string AssetLibraryPath { get; set; }
        [DataMember]
        public string RemoteAssetLibraryPath { get; set; }
        [DataMember]
        public string AssetsPath { get; set; }
        [DataMember]
        public string RemoteAssetsPath { get; set; }
        [DataMember]
        public string PrivateAssetsPath { get; set; }
        [DataMember]
        public string RemotePrivateAssetsPath { get; set; }
        [DataMember]
        public string UploadedFilesPath { get; set; }
        [DataMember]
        public string RemoteUploadedFilesPath { get; set; }
        [DataMember]
        public string UploadedImagesPath { get; set; }
        [DataMember]
        public string RemoteUploadedImagesPath { get; set; }
        [DataMember]
        public DateTime SyncStartTime { get; set; }
        [DataMember]
        public SyncDirection SyncDirection { get; set; }
        [DataMember]
        public SyncDirection SyncOriginalDirection { get; set; }
        [DataMember]
        public SyncScopeFilter ScopeFilter { get; set; }
        [DataMember]
        public ConflictResolution ConflictResolutionPolicy { get; set; }
        [DataMember]
        public ConflictResolution ConflictResolutionPolicyUp { get; set; }
        [DataMember]
        public bool IsRemoteSite { get; set; }
        [DataMember]
        public bool Recursive { get; set; }
        [DataMember]
        public string SyncID { get; set; }
        [DataMember]
        public string PublishCatalog { get; set; }
        [DataMember]
        public string PrivateCatalog { get; set; }
        [DataMember]
        public string RemotePublishCatalog { get; set; }
        [DataMember]
        public string RemotePrivateCatalog { get; set; }
        [DataMember]
        public bool IsLoadBalancedCall { get; set; }
        [DataMember]
        public string RemoteAddress { get; set; }
        [DataMember]
        public bool IsSiteLoadBalanced { get; set; }
        [DataMember]
        public bool IsRemoteSiteLoadBalanced { get; set; }
        [DataMember]
        public bool ForcePreInit { get; set; }

        [DataMember]
        public string WebSitePath { get; set; }

        [DataMember]
        public string RemoteWebSitePath { get; set; }

        [DataMember]
        public long RemoteScheduleId { get; set; }

        [DataMember]
        public bool SyncBin { get; set; }

        [DataMember]
        public bool IsScheduledCall { get; set; }

        [DataMember]
        public long MinRowVersion { get; set; }

        [DataMember]
        public long MaxRowVersion { get; set; }

        [DataMember]
        public long MinRemoteRowVersion { get; set; }

        [DataMember]
        public long MaxRemoteRowVersion { get; set; }

        [DataMember]
        public long UserId { get; set; }

        [DataMember]
        public bool IsRemoteInitialSync { get; set; }

        [DataMember]
        public string SourceAddress { get; set; }

        /// <summary>
        /// Is this Destination or Source of data.
        /// i.e. if sync is DOWN then could be source, but data is written to cache, chained call does not occur and can not be deemed the destination.
        /// </summary>
        [DataMember]
        public bool IsDestination { get; set; }
        
        /// <summary>
        /// Specify if the operation is a download-upload operation.
        /// </summary>
        [DataMember]
        public bool IsDownloadUpload { get; set; }

        [DataMember]
        public bool PreviewMode { get; set; }

        /// <summary>
        /// Null after the parameterless constructor. The three-argument constructor only creates it
        /// when the source has at least one scope, so readers must handle null as well as an empty
        /// list.
        /// </summary>
        [DataMember]
        public List<SyncDBScope> DBScope { get;set;}

        /// <summary>
        /// Not copied by the three-argument constructor.
        /// </summary>
        [DataMember]
        public string ExternalArgs { get; set; }

        /// <summary>
        /// Leaves every reference member null, including ScopeFilter and DBScope, and every flag
        /// and number at its default.
        /// </summary>
        public SyncCommonParams()
        {
        }

        /// <summary>
        /// Path, catalog and site-name fields come only from the two configuration records. Nothing
        /// of that kind is read from commonParms, so a null siteConfigData leaves the local paths
        /// null even if commonParms carries them.
        /// </summary>
        public SyncCommonParams(ISyncCommonParams commonParms, SiteConfigurationData siteConfigData, SiteConfigurationData remoteConfigData)
        {
            // Created first, with empty lists, so the copy loops further down have lists to add
            // into even when commonParms or its filter is null.
            ScopeFilter =
                new SyncScopeFilter(new List<string>(), new List<string>(), FileAttributes.Normal, new List<string>(),
                                    new List<string>());

            // Each of the three inputs may be null; the constructor then writes a warning and goes
            // on, leaving that group of fields at its defaults.
            if (siteConfigData != null)
            {
                // ConnectionInfo returns this same field.
                LocalSiteName = siteConfigData.ConnectionInfo;
            
                SitePath = siteConfigData.SitePath;
                AssetLibraryPath = siteConfigData.AssetLibraryPath;
                AssetsPath = siteConfigData.AssetsPath;
                PrivateAssetsPath = siteConfigData.PrivateAssetsPath;
                UploadedFilesPath = siteConfigData.UploadedFilesPath;
                UploadedImagesPath = siteConfigData.UploadedImagesPath;
                WorkareaPath = siteConfigData.WorkareaPath;

                PublishCatalog = siteConfigData.PublishCatalog;
                PrivateCatalog = siteConfigData.PrivateCatalog;

                WebSitePath = siteConfigData.WebSitePath;
            }
            else
                DebugWriter.WriteLine(WriterCategories.Join("esync", "warning"), "siteConfigData is NULL.");

            if (remoteConfigData != null)
            {
                // RemoteConnectionInfo returns this same field.
                RemoteSiteName = remoteConfigData.ConnectionInfo;

                RemoteSitePath = remoteConfigData.SitePath;
                RemoteAssetLibraryPath = remoteConfigData.AssetLibraryPath;
                RemoteAssetsPath = remoteConfigData.AssetsPath;
                RemotePrivateAssetsPath = remoteConfigData.PrivateAssetsPath;
                RemoteUploadedFilesPath = remoteConfigData.UploadedFilesPath;
                RemoteUploadedImagesPath = remoteConfigData.UploadedImagesPath;
                RemoteWorkareaPath = remoteConfigData.WorkareaPath;

                RemotePublishCatalog = remoteConfigData.PublishCatalog;
                RemotePrivateCatalog = remoteConfigData.PrivateCatalog;

                RemoteWebSitePath = remoteConfigData.WebSitePath;
            }
            else
                DebugWriter.WriteLine(WriterCategories.Join("esync", "warning"), "remoteConfigData is NULL.");

            if (commonParms != null)
            {
                // Scalar settings are copied one by one. RelationshipToken and ExternalArgs are
                // not copied, and neither are any path or catalog values commonParms may hold.
                ConflictResolutionPolicy = commonParms.ConflictResolutionPolicy;
                ForcePreInit = commonParms.ForcePreInit;
                IsDestination = commonParms.IsDestination;
                IsLoadBalancedCall = commonParms.IsLoadBalancedCall;
                IsRemoteInitialSync = commonParms.IsRemoteInitialSync;
                IsRemoteSite = commonParms.IsRemoteSite;
                IsRemoteSiteLoadBalanced = commonParms.IsRemoteSiteLoadBalanced;
                IsScheduledCall = commonParms.IsScheduledCall;
                IsSiteLoadBalanced = commonParms.IsSiteLoadBalanced;
                MaxRemoteRowVersion = commonParms.MaxRemoteRowVersion;
                MaxRowVersion = commonParms.MaxRowVersion;
                MinRemoteRowVersion = commonParms.MinRemoteRowVersion;
                MinRowVersion = commonParms.MinRowVersion;
                Recursive = commonParms.Recursive;
                RemoteAddress = commonParms.RemoteAddress;
                RemoteScheduleId = commonParms.RemoteScheduleId;
                RemoteUrl = commonParms.RemoteUrl;
                SourceAddress = commonParms.SourceAddress;
                UserId = commonParms.UserId;
                IsDownloadUpload = commonParms.IsDownloadUpload;
                ConflictResolutionPolicyUp = commonParms.ConflictResolutionPolicyUp;
                PreviewMode = commonParms.PreviewMode;
                SiteUrl = commonParms.SiteUrl;
                SyncBin = commonParms.SyncBin;
                SyncDirection = commonParms.SyncDirection;
                SyncOriginalDirection = commonParms.SyncOriginalDirection;
                SyncID = commonParms.SyncID;
                SyncStartTime = commonParms.SyncStartTime;

                // Filter entries are added into this object's own lists rather than sharing the
                // source lists, so later edits to either list do not show in the other.
                if (commonParms.ScopeFilter != null && commonParms.ScopeFilter.FileNameExcludes != null)
                    foreach (string val in commonParms.ScopeFilter.FileNameExcludes)
                    {
                        ScopeFilter.FileNameExcludes.Add(val);
                    }

                if (commonParms.ScopeFilter != null && commonParms.ScopeFilter.FileNameIncludes != null)
                    foreach (string val in commonParms.ScopeFilter.FileNameIncludes)
                    {
                        ScopeFilter.FileNameIncludes.Add(val);
                    }

                if (commonParms.ScopeFilter != null && commonParms.ScopeFilter.SubdirectoryExcludes != null)
                    foreach (string val in commonParms.ScopeFilter.SubdirectoryExcludes)
                    {
                        ScopeFilter.SubdirectoryExcludes.Add(val);
                    }
                

                if (commonParms.ScopeFilter != null && commonParms.ScopeFilter.SubdirectoryIncludes != null)
                    foreach (string val in commonParms.ScopeFilter.SubdirectoryIncludes)
                    {
                        ScopeFilter.SubdirectoryIncludes.Add(val);
                    }

                // An empty or null source DBScope leaves this DBScope null rather than an empty
                // list.
                if (commonParms.DBScope != null && commonParms.DBScope.Count > 0)
                {
                    // DBScope is still null at this point in the constructor, so a new list is
                    // made; the items themselves are added as they are.
                    if (DBScope == null) DBScope = new List<SyncDBScope>();
                
                    foreach (SyncDBScope  val in commonParms.DBScope)
                    {
                        DBScope.Add(val);
                    }
                }
                if (commonParms.ScopeFilter != null)
                {
                    if ( ScopeFilter == null)
                    {
                        ScopeFilter = new SyncScopeFilter();
                    }

                    // When the source has no filter, the mask keeps whatever the SyncScopeFilter
                    // constructor above gave it.
                    ScopeFilter.AttributeExcludeMask = commonParms.ScopeFilter.AttributeExcludeMask;
                }
            }
            else
                DebugWriter.WriteLine(WriterCategories.Join("esync", "warning"), "commonParms is NULL.");
        }

        #region ISyncCommonParams Members

        /// <summary>
        /// Alias for LocalSiteName; a write through either name changes both.
        /// </summary>
        public string ConnectionInfo
        {
            get
            { return LocalSiteName; }
            set { LocalSiteName = value; }
        }
        /// <summary>
        /// Alias for RemoteSiteName in the same way.
        /// </summary>
        public string RemoteConnectionInfo
        {
            get
            { return RemoteSiteName; }
            set
            { RemoteSiteName = value; }
        }

        /// <summary>
        /// Not a DataMember, and not copied by the constructor here. It is set only by direct
        /// assignment or carried over by Clone.
        /// </summary>
        public Guid? RelationshipToken { get; set; }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// MemberwiseClone copies shallowly. The clone shares ScopeFilter and the DBScope list with
        /// the original, so changing a filter list or adding a scope through one shows in the
        /// other. SyncParameters overrides this.
        /// </summary>
        public virtual Object Clone()
        {
            return MemberwiseClone();
        }

        #endregion
    }

    #region SyncParametersHelper
    [Obsolete("This is obsolete now.")]
    public static class SyncParametersHelper
    {
        /// <summary>
        /// A null argument throws at GetType.
        /// </summary>
        public static SyncCommonParams GetNewBaseInstance(ISyncCommonParams parameters)
        {
            // The exact type test sends only SyncParameters itself to the merge helper. A subclass
            // of it, or any other type, takes the Clone branch, which returns an object of the
            // same runtime type, or null when that clone is not a SyncCommonParams.
            if (parameters.GetType() == typeof(SyncParameters))
                return BaseOrChildObjectMergeHelper<SyncParameters,SyncCommonParams>.CreateNewBaseObject(parameters as SyncParameters);
            else
                return parameters.Clone() as SyncCommonParams;
        }
    }
    #endregion
}
