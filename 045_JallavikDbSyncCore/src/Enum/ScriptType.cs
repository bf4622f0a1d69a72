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
        DeleteSchedulerRows,

        // The names 033 (Jallavik.DbSync.Framework) gives the same scripts. Its script lists run
        // the provisioning steps in this enum's order, and its DataLossProtector names the base
        // table truncation (RemoteTruncate) and the scheduler and tracking table deletes
        // (LocalDelete, RemoteDelete) that the receiving database's lists hold.
        DeleteCMSContentData = CreateSyncScopeTables,
        DeleteContentData = CreateSyncTrackingTables,
        DeleteMetadataData = CreateSyncStoredProcs,
        CreateAppTrigger = CreateSyncBaseTableTriggers,
        DeleteModelData = PopulateSyncTrackingTables,
        RemoteTruncate = Truncate,
        DeleteContentFolder = Truncate,
        RemoteDelete = TruncateTracking,
        UpdateFolderStructurePaths = TruncateTracking,
        LocalDelete = DeleteSchedulerRows,
        CreateFolderStructure = DeleteSchedulerRows
    }
}
