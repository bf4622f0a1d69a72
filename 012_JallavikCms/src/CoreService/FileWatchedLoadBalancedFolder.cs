namespace Jallavik.Cms.CoreService
{
    using System.Runtime.Serialization;

    /// <summary>
    /// Folders that are load balanced and their changes are watched by the FileWatcher.
    /// </summary>
    [DataContract]
    public enum FileWatchedLoadBalancedFolder
    {
        /// <summary>
        /// Signifies the UploadedImages folder.
        /// </summary>
        [EnumMember]
        UploadedImages = 0,

        /// <summary>
        /// Signifies the UploadedFiles folder.
        /// </summary>
        [EnumMember]
        UploadedFiles = 1,

        /// <summary>
        /// Signifies the Assets folder.
        /// </summary>
        [EnumMember]
        Assets = 2,

        /// <summary>
        /// Signifies the Private Assets folder.
        /// </summary>
        [EnumMember]
        PrivateAssets = 3
    }
}
