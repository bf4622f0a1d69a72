using System.Runtime.Serialization;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Entities
{
    /// <summary>A job that runs a profile's sync (SyncProfileActions in the parameter XML).</summary>
    [DataContract]
    public class ProfileSyncJobParams : SyncParameters { }

    /// <summary>A job that syncs content (ContentSyncEnvelope in the parameter XML).</summary>
    [DataContract]
    public class ContentSyncJobParams : SyncParameters { }

    /// <summary>A job that syncs a folder (FolderSyncEnvelope in the parameter XML).</summary>
    [DataContract]
    public class FolderSyncJobParams : SyncParameters { }

    /// <summary>A load-balancing job.</summary>
    [DataContract]
    public class LoadBalanceJobParams : SyncParameters { }

    /// <summary>A job that syncs a package (PackageSyncEnvelope in the parameter XML).</summary>
    [DataContract]
    public class PackageSyncJobParams : SyncParameters { }

    /// <summary>A multi-site sync job (MultiSiteSyncParameters in the parameter XML).</summary>
    [DataContract]
    public class MultisiteSyncJobParams : SyncParameters { }
}
