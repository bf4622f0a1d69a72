namespace Jallavik.Cms.CoreService
{
    using System.Runtime.Serialization;

    /// <summary>
    /// The current state of an individual client, regardless of
    /// whether the system supports uploads or downloads.
    /// </summary>
    [DataContract]
    public enum SyncState
    {
        /// <summary>
        /// There is no current sync activity or error.
        /// </summary>
        [EnumMember]
        Ready = 0,

        /// <summary>
        /// Client is currently uploading files.
        /// </summary>
        [EnumMember]
        Uploading = 1,

        /// <summary>
        /// Client is currently downloading files.
        /// </summary>
        [EnumMember]
        Downloading = 2,

        /// <summary>
        /// Uploading and downloading simultaneously.
        /// </summary>
        [EnumMember]
        UploadingAndDownloading = 3,

        /// <summary>
        /// Transfers are being cancelled.
        /// </summary>
        [EnumMember]
        Cancelling = 4,

        /// <summary>
        /// Current transfers are cancelled.
        /// </summary>
        [EnumMember]
        Cancelled = 5,
    }
}
