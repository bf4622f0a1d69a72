/*
 * Serializable table description: a name plus its ordered columns, the input ScriptLogic turns
 * into tracking tables, triggers and procedures. Column order within each group sets the order of
 * every generated list.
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
    public class ScopeTable
    {
        [
        DataMember
        ]
        public string Name = string.Empty;
        [
        DataMember
        ]
        public ScopeColumnCollection Columns = new ScopeColumnCollection();
    }

    [
    Serializable(),
    CollectionDataContract
    ]
    public class ScopeTableCollection : List<ScopeTable>
    { }
}
