using System;
using System.Runtime.Serialization;

namespace Jallavik.DbSync.Core.Enum
{
    /// <summary>
    /// Marked for both binary and data-contract serialization, so renaming or reordering members
    /// changes the values other processes read and write.
    /// </summary>
    [Serializable]
    [DataContract]
    public enum ScriptType
    {
        [EnumMember]
        CreateSyncScopeTables,
        [EnumMember]
        CreateSyncTrackingTables,
        [EnumMember]
        CreateSyncStoredProcs,
        [EnumMember]
        CreateSyncBaseTableTriggers,
        [EnumMember]
        PopulateSyncTrackingTables,
        [EnumMember]
        Recovery,
        [EnumMember]
        Truncate,
        [EnumMember]
        TruncateTracking,
        [EnumMember]
        DeleteSchedulerRows
    }
}
