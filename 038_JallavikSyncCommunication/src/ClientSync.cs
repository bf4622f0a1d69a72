/*
 * Declares the contracts and enums that sync components share: a load-balance queue, a generic
 * entity sync manager bound to an envelope type and its criteria type, and a load-balance syncer
 * that exposes file system watchers. Only signatures are given. The type of EntitySyncStatusIds
 * links the before-run and after-run update methods, because the value returned by one is a
 * parameter of the other.
 */
namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using System;
    using System.Collections.Generic;
    using System.IO;

    /// <summary>
    /// Started is the first member, so it is the value an unassigned FileSyncStatus field holds.
    /// </summary>
    public enum FileSyncStatus
    {
        Started,
        Errored,
        Ended
    }

    /// <summary>
    /// None is the default (0), so a result that was never set reads as None rather than any
    /// proceed or cancel choice.
    /// </summary>
    public enum EntitySyncValidationResult
    {
        None,
        CancelEntitySync,
        ProceedWithReducedEntityRows,
        ProceedNormally
    }

    /// <summary>
    /// Delete is 0, so a default-initialized FileChangeType reads as Delete, not CreateOrUpdate.
    /// </summary>
    public enum FileChangeType
    {
        Delete,
        CreateOrUpdate
    }

    public interface ILoadBalanceQueue
    {
        bool QueueHasItems();

        void EmptyQueue(ILoadBalancingProfile detail);
    }

    /// <summary>
    /// T must derive from BaseSyncEnvelope&lt;C&gt; and have a parameterless constructor, and C
    /// must be a class with one, so implementations can create both with new().
    /// </summary>
    public interface IEntitySyncProcessManager<T, C>
        where T : BaseSyncEnvelope<C>, new()
        where C : class, new()
    {
        EntitySyncValidationResult ValidateBeforeEntitySync(T envelope);

        /// <summary>
        /// The returned ids are meant to be passed to UpdateSyncDetailsInDatabaseAfterSyncRun for
        /// the same profile.
        /// </summary>
        EntitySyncStatusIds UpdateSyncDetailsInDatabaseBeforeSyncRun(BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData, bool updateSyncStatus = false);

        void UpdateSyncDetailsInDatabaseAfterSyncRun(BasicSyncProfile profile, EntitySyncStatusIds entitySyncStatusIds, ISiteDBCommonData siteDbCommonData, bool updateSyncStatus = false);

        void UpdateSyncDetailsInDatabaseOnError(BasicSyncProfile profile, Exception ex, bool updateSyncStatus = false);

        /// <summary>
        /// The two ref flags let an implementation set values that the caller then sees.
        /// </summary>
        void ExecuteSyncActivities(T envelope, bool? hasJallavikScope, SiteConfigurationData remoteSiteConfigData, SiteConfigurationData siteConfigData, ref bool enableLoadBalanceWatchersExecuted, ref bool pauseContinueIndexingExecuted, bool executePreSyncLoadBalancerActions = false);

        void ExecutePostSyncLoadBalancerActions(SyncProfileActions profile, List<C> criteria, bool syncsFiles, SyncDirection originalSyncDirection);

        void ExecuteContentScheduleRefresh(SyncCommunicationScheduledService service, SyncProfileActions profileActions);
    }

    public interface ILoadBalanceSync
    {
        ValidatedRemoteServerListResponse GetValidatedRemoteServerList(List<LoadBalanceQueuedFile> queDatList);

        /// <summary>
        /// The dictionaries are get-only, but callers can still add or remove entries.
        /// </summary>
        Dictionary<string, FileSystemWatcher> UploadedImagesWatchers { get; }

        Dictionary<string, FileSystemWatcher> UploadedFilesWatchers { get; }

        Dictionary<string, FileSystemWatcher> AssetWatchers { get; }

        Dictionary<string, FileSystemWatcher> PrivateAssetWatchers { get; }

        LoadBalancerQueueWorkHandler.ClientSyncStatus SyncLoadBalancerWorkQueue(string serverId, Dictionary<string, SiteConfigurationData> siteConfigDataLookUpByFolderPath, List<LoadBalanceQueuedFile> queDatList, LoadBalancingProfile profile);

        void StartFileSystemWatchers();
    }
}
