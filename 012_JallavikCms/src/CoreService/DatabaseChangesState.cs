/*
 * Change counts for a database sync, both overall and per table. It records totals by kind of
 * change and by outcome, and whether the data was batched and whether this is the last batch.
 * Every member is a data member with a setter internal to the assembly.
 */
namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class DatabaseChangesState
    {
        public DatabaseChangesState()
        {
            // Only the table list starts non-null; the counts stay null until set, so an unset
            // count reads differently from zero.
            this.TableProgress = new List<DatabaseSyncTableProgress>();
        }

        [DataMember]
        public List<DatabaseSyncTableProgress> TableProgress { get; internal set; }

        [DataMember]
        public bool? IsDataBatched { get; internal set; }

        [DataMember]
        public bool? IsLastBatch { get; internal set; }

        [DataMember]
        public int? TotalChanges { get; internal set; }

        [DataMember]
        public int? TotalChangesApplied { get; internal set; }

        [DataMember]
        public int? TotalChangesFailed { get; internal set; }

        [DataMember]
        public int? TotalChangesPending { get; internal set; }

        [DataMember]
        public int? TotalDeletes { get; internal set; }

        [DataMember]
        public int? TotalInserts { get; internal set; }

        [DataMember]
        public int? TotalUpdates { get; internal set; }
    }
}
