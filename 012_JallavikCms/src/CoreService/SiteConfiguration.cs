/*
 * Settings for one site in a sync: its connection string, site and work area paths, and asset,
 * upload and catalog locations. It also holds the server name, the load-balancing flags, the root
 * URL, an initial-sync flag and a database version. Every member is a data member with an internal
 * setter, so code outside the assembly can only read these values.
 */
namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class SiteConfiguration
    {
        [DataMember]
        public string DatabaseConnString { get; internal set; }

        [DataMember]
        public string SitePath { get; internal set; }

        [DataMember]
        public string WorkAreaPath { get; internal set; }

        [DataMember]
        public string AssetLibraryPath { get; internal set; }

        /// <summary>
        /// This is the Assets folder.
        /// </summary>
        [DataMember]
        public string AssetsPath { get; internal set; }

        [DataMember]
        public string PrivateAssetsPath { get; internal set; }

        [DataMember]
        public string UploadedFilesPath { get; internal set; }

        [DataMember]
        public string UploadedImagesPath { get; internal set; }

        [DataMember]
        public string PublishCatalog { get; internal set; }

        [DataMember]
        public string PrivateCatalog { get; internal set; }

        /// <summary>
        /// This flag and IsESyncLoadBalancingEnabled below are separate nullable values; either may
        /// be null while the other is set.
        /// </summary>
        [DataMember]
        public bool? IsLoadBalanced { get; internal set; }

        [DataMember]
        public string ServerName { get; internal set; }

        [DataMember]
        public bool? IsESyncLoadBalancingEnabled { get; internal set; }

        /// <summary>
        /// Stored as a plain string; nothing here checks its format.
        /// </summary>
        [DataMember]
        public string WebSiteRootUrl { get; internal set; }

        /// <summary>
        /// Indicates that we are performing an initial synchronization.
        /// </summary>
        [DataMember]
        public bool? IsInitialSync { get; internal set; }

        /// <summary>
        /// This is a database version number to save and detect a mismatch between environments.
        /// </summary>
        [DataMember]
        public string DatabaseVersion { get; internal set; }
    }
}
