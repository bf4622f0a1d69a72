/*
 * Defines the messages a database sync service exchanges. One message carries a change batch plus
 * an untyped retriever object, and another carries destination knowledge and a batch size.
 * Conflict rows describe a failed row with key/value pairs for its local and remote versions.
 * ConflictRowList is both a plain list and a Guid-keyed store, where Add groups rows and Get hands
 * each group out once.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.Serialization;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;

using System.Text;
using System.Xml.Serialization;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// These KnownType entries let a data contract serializer resolve the object-typed
    /// DataRetriever when it holds a DataSet, DbSyncContext or SyncIdFormatGroup.
    /// </summary>
    [DataContract]
    [KnownType(typeof(DataSet))]
    [KnownType(typeof(DbSyncContext))]
    [KnownType(typeof(SyncIdFormatGroup))]
    public class GetChangesParameters
    {
        [DataMember]
        public object DataRetriever;

        [DataMember]
        public ChangeBatch ChangeBatch;
    }

    [DataContract]
    public class SyncBatchParameters
    {
        [DataMember]
        public SyncKnowledge DestinationKnowledge;

        [DataMember]
        public uint BatchSize;
    }

    [Serializable]
    [DataContract]
    public class ConflictRow
    {

        [DataMember]
        public string TableName { get; set; }
        [DataMember]
        public string ErrorMessage { get; set; }
        [DataMember]
        public string Stage { get; set; }
        [DataMember]
        public string Type { get; set; }
        [DataMember]
        public List<ConflictKeyValue> LocalChange { get; set; }
        [DataMember]
        public List<ConflictKeyValue> RemoteChange { get; set; }
    }
    [Serializable]
    [DataContract]
    public class ConflictKeyValue
    {
        [DataMember]
        public string Key { get; set; }
        [DataMember]
        public string Value { get; set; }
        /// <summary>
        /// Formats as [Key=Value], e.g. "[Id=5]"; a null key or value leaves its side empty, as in
        /// "[=5]".
        /// </summary>
        public override string ToString()
        {
            var s = new StringBuilder();
            s.Append('[');
            if (this.Key != null)
                s.Append(this.Key.ToString());
            s.Append("=");
            if (this.Value != null)
                s.Append(this.Value.ToString());
            s.Append(']');
            return s.ToString();
        }
    }

    // A list of conflict rows.
    [Serializable]
    [CollectionDataContract]
    public class ConflictRowList : List<ConflictRow>
    {
        /// <summary>
        /// Rows added through the keyed Add are kept here, not in this list's own items, so the
        /// base List does not count or enumerate them.
        /// </summary>
        private Dictionary<Guid, ConflictRowList> _conflict = new Dictionary<Guid, ConflictRowList>();

        /// <summary>
        /// Add operation
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        public void Add(Guid key, ConflictRow value)
        {
            if (null != _conflict)
            {
                ConflictRowList conflict;
                // An existing group is appended to in place; removing and re-adding the key stores
                // the same list reference again.
                if (_conflict.TryGetValue(key, out conflict))
                {
                    conflict.Add(value);
                    _conflict.Remove(key);
                    _conflict.Add(key, conflict);
                }
                else
                {
                    conflict = new ConflictRowList();
                    conflict.Add(value);
                    _conflict.Add(key, conflict);
                }
            }
        }

        /// <summary>
        /// Read operation
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public ConflictRowList Get(Guid key)
        {
            ConflictRowList conflict;
            // A found group is removed as it is returned, so a second call with the same key gets
            // a new empty list. A missing key also yields an empty list rather than null.
            if (_conflict.TryGetValue(key, out conflict))
            {
                _conflict.Remove(key);
                return conflict;
            }
            else
            {
                return new ConflictRowList();
            }
        }
        /// <summary>
        /// Delete operation
        /// </summary>
        /// <param name="key"></param>
        public void Remove(Guid key)
        {
            _conflict.Remove(key);
        }
    }
}
