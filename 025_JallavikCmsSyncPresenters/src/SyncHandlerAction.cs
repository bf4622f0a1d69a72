/*
 * Actions a sync handler can be asked to perform, from relationship and profile management to
 * synchronization, status queries and conflict resolution.
 */
namespace Jallavik.Cms.Sync.Presenters
{
    public enum SyncHandlerAction
    {
        None,
        DeleteRelationship,
        DeleteProfile,
        Pause,
        Resume,
        GetStatus,
        Synchronize,
        Certificates,
        GetFiles,
        Sites,
        CreateRelationship,
        ResolveConflicts,
        GetProfiles,
        ContentFolderSync,
        IsSyncInProgress,
        SyncFiles,
        CreateCloudRelationship,
        SynchronizePackage,
        ForceSynchronize,
        CanSyncBeTriggered
    }
}
