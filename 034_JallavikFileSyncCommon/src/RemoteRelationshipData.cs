using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// A sync relationship that the site's sync client sets up on the remote site: the remote
    /// site's database and path, the schedule's name and its trigger (as LegacyDataParser writes
    /// a schedule).
    /// </summary>
    [Serializable]
    [DataContract]
    public class RemoteRelationshipData
    {
        [DataMember]
        public string ConnectionString { get; set; }

        [DataMember]
        public string SitePath { get; set; }

        [DataMember]
        public string ScheduleName { get; set; }

        [DataMember]
        public string TriggerAction { get; set; }

        [DataMember]
        public string TriggerFrequency { get; set; }

        [DataMember]
        public string TriggerInterval { get; set; }
    }
}
