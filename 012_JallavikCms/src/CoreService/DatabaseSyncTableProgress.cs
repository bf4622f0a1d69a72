/*
 * Progress for one table in a database sync: its name, its row position and row total, and counts
 * of inserts, updates, deletes and retried batched deletes. It also counts changes applied, failed
 * or pending. Every count is nullable with an internal setter, so an unset value reads as null,
 * not zero.
 */
namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class DatabaseSyncTableProgress
    {
        [DataMember]
        public int? BatchedDeletesRetried { get; internal set; }

        [DataMember]
        public int? ChangesApplied { get; internal set; }

        [DataMember]
        public int? ChangesFailed { get; internal set; }

        [DataMember]
        public int? ChangesPending { get; internal set; }

        [DataMember]
        public int? Deletes { get; internal set; }

        [DataMember]
        public int? Inserts { get; internal set; }

        [DataMember]
        public int? TotalRows { get; internal set; }

        [DataMember]
        public int? RowIndex { get; internal set; }

        [DataMember]
        public string TableName { get; internal set; }

        [DataMember]
        public int? TotalChanges { get; internal set; }

        [DataMember]
        public int? Updates { get; internal set; }
    }
}
