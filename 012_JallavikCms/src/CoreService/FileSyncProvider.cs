namespace Jallavik.Cms.CoreService
{
    using System.Runtime.Serialization;

    /// <summary>
    /// The source code of the file synchronization provider.
    /// </summary>
    [DataContract]
    public enum FileSyncProvider
    {
        /// <summary>
        /// Indicates the local site is the source of the synchronization.
        /// </summary>
        [EnumMember]
        Local,

        /// <summary>
        /// Indicates the remote site is the source of the synchronization.
        /// </summary>
        [EnumMember]
        Remote,

        /// <summary>
        /// Indicates no information regarding the source of the file synchronization provider.
        /// </summary>
        [EnumMember]
        Unknown
    }
}
