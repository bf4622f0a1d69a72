namespace Jallavik.Cms.CoreService
{
    using System.Runtime.Serialization;

    /// <summary>
    /// The file folders that are synchronized between the local and remote systems.
    /// </summary>
    [DataContract]
    public enum SyncedFolder
    {
        /// <summary>
        /// No folder specified.
        /// </summary>
        [EnumMember]
        UnSpecified,

        /// <summary>
        /// Signifies the Assets folder.
        /// </summary>
        [EnumMember]
        Assets,

        /// <summary>
        /// Signifies the PrivateAssets folder.
        /// </summary>
        [EnumMember]
        PrivateAssets,

        /// <summary>
        /// Signifies the UploadedFiles folder.
        /// </summary>
        [EnumMember]
        UploadedFiles,

        /// <summary>
        /// Signifies the UploadedImages folder.
        /// </summary>
        [EnumMember]
        UploadedImages,

        /// <summary>
        /// Signifies the Templates folder.
        /// </summary>
        [EnumMember]
        Templates,

        /// <summary>
        /// Signifies the Workarea folder.
        /// </summary>
        [EnumMember]
        Workarea,

        /// <summary>
        /// Signifies the AssetLibrary folder.
        /// </summary>
        [EnumMember]
        AssetLibrary,

        /// <summary>
        /// Signifies the assets or the private assets folder, whichever holds the file.
        /// </summary>
        [EnumMember]
        AssetsOrPrivateAssets
    }
}
