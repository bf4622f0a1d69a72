/*
 * A serializable description of one stored procedure parameter, marked for both binary and
 * DataContract serialization, carrying name, type, value, direction, size and source column
 * mapping.
 */
using System;
using System.Data;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class StoredProcParam
    {
        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public DataRowVersion DRVersion { get; set; }

        [DataMember]
        public string SourceColumn { get; set; }

        [DataMember]
        public DbType DatabaseType { get; set; }

        [DataMember]
        public object Value { get; set; }

        [DataMember]
        public ParameterDirection Direction { get; set; }

        [DataMember]
        public int Size { get; set; }
    }
}
