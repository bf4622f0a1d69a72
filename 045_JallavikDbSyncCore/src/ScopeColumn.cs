/*
 * Serializable description of one column that ScriptLogic reads to build sync scripts. Primary
 * columns become keys, and Foreign columns that are not keys join the tracking table. A new column
 * defaults to NVarChar with length 1.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.DbSync.Core
{
    [
        Serializable(),
        DataContract
    ]
    public class ScopeColumn
    {
        [
        DataMember
        ]
        public string Name = string.Empty;
        [
        DataMember
        ]
        public EkSqlDbType Type = EkSqlDbType.NVarChar;
        [
        DataMember
        ]
        public int Length = 1;
        [
        DataMember
        ]
        public bool Primary = false;
        [
        DataMember
        ]
        public bool Foreign = false;
    }
    [
    Serializable(),
    CollectionDataContract
    ]
    public class ScopeColumnCollection : List<ScopeColumn>
    { }
}
