namespace Jallavik.Cms.CoreService
{
    using System.Runtime.Serialization;

    /// <summary>
    /// Codifies the manner in which the client will respond to conflicting uploads during synchronization.
    /// </summary>
    [DataContract]
    public enum SyncConflictResolutionPolicy
    {
        /// <summary>
        /// Unknown - No conflict resolution policy.  Will error if resolution is required.
        /// </summary>
        [EnumMember]
        UnSpecified = 0,

        /// <summary>
        /// Try resolve this without uploading, by keeping newest file
        /// if a conflict can not be resolved do nothing
        /// </summary>
        [EnumMember]
        ApplicationDefined = 1,

        /// <summary>
        /// Overwrite local file
        /// </summary>
        [EnumMember]
        DestinationWins = 2,

        /// <summary>
        /// Overwrite remote file
        /// </summary>
        [EnumMember]
        SourceWins = 3
    }
}
