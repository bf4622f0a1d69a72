namespace Jallavik.Cms.CoreService
{
    using System.Runtime.Serialization;

    /// <summary>
    /// The progress stages of a file synchronization session.
    /// </summary>
    [DataContract]
    public enum FileSyncSessionProgress
    {
        /// <summary>
        /// Each providers enumerates all the changes detected in its local sync root. When a session is first 
        /// started, the limit parameter should be set to specify the maximum number of changes. If, after enumeration, 
        /// the session's State is Paused, then there are more results that can be obtained by calling the Resume method.
        /// </summary>
        [EnumMember]
        ChangeDetection,

        /// <summary>
        /// Each provider determines which changes on the source replica sync root are already found in the 
        /// destination replica sync root, thereby identifying actual changes for each replica sync root.
        /// </summary>
        [EnumMember]
        ChangeEnumeration,

        /// <summary>
        /// The destination updates its state by applying the actual changes from the source.
        /// </summary>
        [EnumMember]
        ChangeApplication
    }
}
