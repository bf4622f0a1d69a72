using System;
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Data;
namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A storage container for a sync data transform operation.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncDataTransformContext
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public SyncDataTransformContext()
        {
            // The nested objects are created up front so that internal setters never leave them
            // null for callers. RowContext starts with zero row counters.
            TableRowCounts = new List<SyncedTableRowCount>();
            Profile = new SyncProfile();
            RowContext = new SyncDataRowContext();
        }

        /// <summary>
        /// Evaluates the TotalDataTables against the index of the current table.
        /// </summary>
        /// <param name="tableIndex">int</param>
        /// <returns>bool</returns>
        public bool IsLastTable(int tableIndex)
        {
            // tableIndex is 1-based, like TableIndex. With TotalDataTables null this is always
            // false.
            return (tableIndex == TotalDataTables);
        }

        /// <summary>
        /// Sync profile information about the content being synced.
        /// </summary>
        [DataMember]
        public SyncProfile Profile { get; internal set; }

        /// <summary>
        /// Information about the current sync row being transformed.
        /// </summary>
        [DataMember]
        public SyncDataRowContext RowContext { get; internal set; }

        /// <summary>
        /// Number of data tables being transformed, calculated by: DataSet.Tables.Count.
        /// </summary>
        [DataMember]
        public int? TotalDataTables { get; internal set; }

        /// <summary>
        /// List of all data tables and row counts before the sync operation.
        /// </summary>
        [DataMember]
        public List<SyncedTableRowCount> TableRowCounts { get; internal set; }
    }
}
