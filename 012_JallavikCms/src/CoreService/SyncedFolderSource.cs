namespace Jallavik.Cms.CoreService
{
    using System.Runtime.Serialization;

    /// <summary>
    /// The source code of the file-synchronized folder.
    /// </summary>
    [DataContract]
    public enum SyncedFolderSource
    {
        /// <summary>
        /// The source of the synchronized folder is unknown.
        /// </summary>
        [EnumMember]
        Unknown,

        /// <summary>
        /// Indicates that the folder is located on the sending (sync from) server.
        /// </summary>
        [EnumMember]
        SendingServer,

        /// <summary>
        /// Indicates that the folder is located on the (sync to) receiving server.
        /// </summary>
        [EnumMember]
        ReceivingServer
    }
}
