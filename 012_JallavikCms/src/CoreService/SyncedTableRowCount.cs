using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A storage container to handle the number of rows in a table before a sync operation.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncedTableRowCount
    {
        /// <summary>
        /// Name of the table being transformed.
        /// </summary>
        [DataMember]
        public string TableName { get; internal set; }

        /// <summary>
        /// Number of rows in a table at the beginning of an api sync operation.
        /// </summary>
        [DataMember]
        public int? TotalRows { get; internal set; }
    }
}
