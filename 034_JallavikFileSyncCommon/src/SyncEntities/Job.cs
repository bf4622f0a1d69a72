using System;
using System.Runtime.Serialization;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Entities
{
    /// <summary>
    /// One queued sync job of a profile. The queue service hands lists of jobs to the site, and the
    /// queue watcher runs them through the handler that fits the type of Parameters.
    /// </summary>
    [DataContract]
    [KnownType(typeof(ProfileSyncJobParams))]
    [KnownType(typeof(ContentSyncJobParams))]
    [KnownType(typeof(FolderSyncJobParams))]
    [KnownType(typeof(LoadBalanceJobParams))]
    [KnownType(typeof(PackageSyncJobParams))]
    [KnownType(typeof(MultisiteSyncJobParams))]
    public class Job
    {
        [DataMember]
        public Guid Id { get; set; }

        [DataMember]
        public long ProfileId { get; set; }

        [DataMember]
        public DateTime DateQueued { get; set; }

        [DataMember]
        public JobState State { get; set; }

        /// <summary>The job's place in the queue.</summary>
        [DataMember]
        public long Position { get; set; }

        [DataMember]
        public int RetryCount { get; set; }

        /// <summary>
        /// The job's parameters; their type (one of the *JobParams classes) selects the handler, and
        /// SerializedParameterXml holds the sync request the handler runs.
        /// </summary>
        [DataMember]
        public SyncParameters Parameters { get; set; }
    }

    /// <summary>
    /// States of a queued job. Complete and Done are the names some handlers give Completed.
    /// </summary>
    public enum JobState
    {
        Queued = 0,
        Processing,
        Failed,
        Completed,
        Complete = Completed,
        Done = Completed,
    }
}
