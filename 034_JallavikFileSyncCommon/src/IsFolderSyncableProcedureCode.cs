/*
 * Data contracts for the sync_IsFolderSyncable and sync_CheckFolderIdExistence procedures.
 * IsFolderSyncableParameter carries the folder, the profile and a status to the first procedure.
 * IsFolderSyncableResult holds the impediments it returns and turns its raw execution result into
 * IsFolderSyncableExecutionResult.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>Parameters of sync_IsFolderSyncable.</summary>
    [Serializable]
    [DataContract]
    public class IsFolderSyncableParameter : QueryParameter
    {
        [DataMember]
        public long? FolderId { get; set; }

        [DataMember]
        public long? ProfileId { get; set; }

        /// <summary>Sent to the procedure as its number.</summary>
        [DataMember]
        public Packages.EntitySyncStatusCode EntitySyncStatus { get; set; }
    }

    /// <summary>The impediments sync_IsFolderSyncable finds.</summary>
    [Serializable]
    [DataContract]
    public class IsFolderSyncableResult : QueryResult<ContentOrFolderSync.ImpedimentDetail>
    {
        public IsFolderSyncableExecutionResult GetExecutionResult()
        {
            IsFolderSyncableExecutionResult result;
            // The raw value's text is parsed by member name, ignoring case, or as a number; a
            // numeric text parses even when no member has that number, and any other failed parse
            // yields UnParseable.
            return Enum.TryParse(this.RawExecutionResult.ToString(), true, out result) ? result : IsFolderSyncableExecutionResult.UnParseable;
        }
    }

    /// <summary>One row of sync_CheckFolderIdExistence: a folder id and whether it exists.</summary>
    [Serializable]
    [DataContract]
    public class CheckFolderIdExistenceEntity
    {
        [DataMember]
        public long? FolderId { get; set; }

        [DataMember]
        public int? ExistsRawValue { get; set; }
    }
}
