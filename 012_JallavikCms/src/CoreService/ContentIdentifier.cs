using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A data transfer object containing all of the required information to identify a unique piece of a packaged content.
    /// </summary>
    /// <remarks>Only optional when packaging a folder, language, or status.</remarks>
    [Serializable]
    [DataContract]
    public class ContentIdentifier
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public ContentIdentifier()
        {
            // Always initialize each aspect in case one is overlooked or unnecessary.
            AssetAspect = new AssetIdentifier();
            // All three aspects are always created, so callers can set their fields without a null
            // check, even when the content is not an asset.
            FileAspect = new FileIdentifier();
            FolderAspect = new FolderIdentifier();
        }

        /// <summary>
        /// The content's unique id.
        /// </summary>
        [DataMember]
        public long? ContentId { get; set; }

        /// <summary>
        /// The content language id.
        /// </summary>
        [DataMember]
        public int? ContentLanguage { get; set; }

        /// <summary>
        /// Flag determining if the content is an Asset.
        /// </summary>
        [DataMember]
        public bool? IsAsset { get; set; }

        /// <summary>
        /// File aspect container.
        /// </summary>
        [DataMember]
        public FileIdentifier FileAspect { get; set; }
        
        /// <summary>
        /// Folder aspect container.
        /// </summary>
        [DataMember]
        public FolderIdentifier FolderAspect { get; set; }
        
        /// <summary>
        /// Asset aspect container.
        /// </summary>
        [DataMember]
        public AssetIdentifier AssetAspect { get; set; }
    }
}
