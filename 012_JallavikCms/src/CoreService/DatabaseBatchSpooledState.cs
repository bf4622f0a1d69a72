/*
 * Spool details kept as nullable values with internal setters. Each stays null until code in this
 * assembly sets it, and all of them are data members.
 */
namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class DatabaseBatchSpooledState
    {
        [DataMember]
        public string BatchFileName { get; internal set; }

        [DataMember]
        public int? CurrentBatchNumber { get; internal set; }

        [DataMember]
        public long? DataCacheSize { get; internal set; }

        [DataMember]
        public int? TotalBatchesSpooled { get; internal set; }
    }
}
