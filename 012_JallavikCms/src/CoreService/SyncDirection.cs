namespace Jallavik.Cms.CoreService
{
    using System.Runtime.Serialization;

    /// <summary>
    /// The direction in which the sync replica transfers the object.
    /// </summary>
    [DataContract]
    public enum SyncDirection
    {
        /// <summary>
        /// No selection.
        /// </summary>
        [EnumMember]
        UnSpecified,

        /// <summary>
        /// Upload (from client to server).
        /// </summary>
        [EnumMember]
        Upload,

        /// <summary>
        /// Download (from server to client).
        /// </summary>
        [EnumMember]
        Download,

        /// <summary>
        /// Both upload and download.
        /// </summary>
        [EnumMember]
        BiDirectional
    }
}
