/*
 * Direction and conflict-resolution policy for a sync. Both are nullable and publicly settable, so
 * either may be left null.
 */
namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class SyncConfiguration
    {
        [DataMember]
        public SyncDirection? Direction { get; set; }

        [DataMember]
        public SyncConflictResolutionPolicy? ConflictResolutionPolicy { get; set; }
    }
}
