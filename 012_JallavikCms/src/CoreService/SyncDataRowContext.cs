using System;
using System.Runtime.Serialization;
using System.Data;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A storage container for a sync data row.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncDataRowContext
    {
        /// <summary>
        /// Default constuctor
        /// </summary>
        public SyncDataRowContext()
        {
            RowIndex = 0;
            TotalRows = 0;
        }

        /// <summary>
        /// Clears the row counters between tables. TableIndex and TableName are left untouched so
        /// the current table position survives.
        /// </summary>
        internal void Reset()
        {
            RowIndex = 0;
            TotalRows = 0;
            ActualRowState = null;; 
        }

        /// <summary>
        /// Keeps TotalRows, unlike Reset, so the row count for the current table is preserved.
        /// </summary>
        internal void ResetRow()
        {
            RowIndex = 0;
            ActualRowState = null; ;
        }
        /// <summary>
        /// Tests the row context to determine if the current table is the first table.
        /// </summary>
        public bool IsFirstTable()
        {
            // Indexes are 1-based. An unset (null) TableIndex is never the first table.
            return (TableIndex == 1);
        }

        /// <summary>
        /// Tests the row context to determine if the current row is the first row in the data table.
        /// </summary>
        public bool IsFirstRow()
        {
            return (RowIndex == 1);
        }

        /// <summary>
        /// Tests the row context to determine if the current row is the last row in the table.
        /// </summary>
        public bool IsLastRow()
        {
            // Before a table is set up both values are 0, so this returns true. After ResetRow,
            // RowIndex 0 matches only an empty table. For example, RowIndex 5 with TotalRows 5 is
            // the last row.
            return (RowIndex == TotalRows);
        }

        /// <summary>
        /// Index of the current row being transformed, calculated by: SelectedRows.IndexOf(row) + 1
        /// </summary>
        [DataMember]
        public int? RowIndex { get; internal set; }

        /// <summary>
        /// Index of the current table being transformed, calculated by: TablesByScope.IndexOf(tableName) + 1
        /// </summary>
        [DataMember]
        public int? TableIndex { get; internal set; }

        /// <summary>
        /// Value of the SelectedRows.Count.
        /// </summary>
        [DataMember]
        public int? TotalRows { get; internal set; }

        /// <summary>
        /// Name of the source datatable.
        /// </summary>
        [DataMember]
        public string TableName { get; internal set; }

        /// <summary>
        /// This should only be populated when the row being transformed is being deleted.
        /// </summary>
        [DataMember]
        public DataRowState? ActualRowState { get; internal set; }
    }
}
