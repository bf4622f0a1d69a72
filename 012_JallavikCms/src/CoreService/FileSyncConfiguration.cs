using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A data transfer object containing the configuration details for a file sync operation.
    /// </summary>
    [Serializable]
    [DataContract]
    public class FileSyncConfiguration
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public FileSyncConfiguration()
        {
            // The filter always exists after construction, and its setter is internal, so callers
            // change its lists in place.
            ScopeFilter = new FileSyncScopeFilter();
        }

        /// <summary>
        /// Defines rules for files that are being excluded from file synchronization.
        /// </summary>
        [DataMember]
        public FileSyncScopeFilter ScopeFilter { get; internal set; }

        /// <summary>
        /// True indicates that the templates folder should be synchronized.
        /// </summary>
        [DataMember]
        public bool? SyncTemplateBinFolder { get; set; }

        /// <summary>
        /// True indicates that the workarea folder should be synchronized.
        /// </summary>
        [DataMember]
        public bool? SyncWorkArea { get; set; }
        /// <summary>
        /// True indicates that the uploaded files folder should be synchronized.
        /// </summary>
        [DataMember]
        public bool? SyncUploadedFiles { get; set; }
        /// <summary>
        /// True indicates that the uploaded images folder should be synchronized.
        /// </summary>
        [DataMember]
        public bool? SyncUploadedImages { get; set; }

        /// <summary>
        /// True indicates that the Asset folder should be synchronized.
        /// </summary>
        [DataMember]
        public bool? SyncAssets { get; set; }
        /// <summary>
        /// True indicates that the private Asset folder should be synchronized.
        /// </summary>
        [DataMember]
        public bool? SyncPrivateAssets { get; set; }
        /// <summary>
        /// True indicates that the custom templates folder should be synchronized.
        /// </summary>
        [DataMember]
        public bool? SyncTemplates { get; set; }
        /// <summary>
        /// True indicates that the AssetLibrary folder should be synchronized.
        /// </summary>
        [DataMember]
        public bool? SyncAssetLibrary { get; set; }
    }
}
