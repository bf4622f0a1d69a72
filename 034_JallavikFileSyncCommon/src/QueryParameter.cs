/*
 * Holds the optional version, row-limit and connection-name settings carried by query parameters,
 * plus a subclass that adds a list of folder ids.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    #region Parameters

    [Serializable]
    [DataContract]
    public class QueryParameter
    {
        /// <summary>
        /// All three base members are nullable, so unset values stay null instead of taking a
        /// default.
        /// </summary>
        [DataMember(IsRequired = false)]
        public long? Version { get; set; }

        [DataMember(IsRequired = false)]
        public int? MaxRows { get; set; }

        [DataMember(IsRequired = false)]
        public string ConnectionStringName { get; set; }
    }

    [Serializable]
    [DataContract]
    public class CheckFolderIdExistenceParameter : QueryParameter
    {
        [DataMember]
        public List<long> FolderIds { get; set; }
    }

    #endregion
}
