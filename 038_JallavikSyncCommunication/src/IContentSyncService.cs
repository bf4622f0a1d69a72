namespace Jallavik.Sync.Communication
{
    using System;
    using Jallavik.Cloud.Common;
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Entities;
    using System.Collections.Generic;
    using System.Data;
    using System.ServiceModel;

    using Microsoft.Practices.Unity;
    /// <summary>
    /// These methods, defined under the 'SyncCommunication' namespace, provide functionality for data syncronization.
    /// </summary>
    [DataContractFormat] 
    [ServiceContract(Namespace = "http://jallavik.com/synccommunicationservice", Name = "SyncCommunicationSchedule")]
    public interface ISyncCommunicationScheduledService
    {
        /// <summary>
        /// Not an OperationContract, so WCF never exposes it. The host calls it in process to hand
        /// over the Unity container. Call it before any operation that resolves dependencies from
        /// the container.
        /// </summary>
        void Init(IUnityContainer container);

        /// <summary>
        /// This method runs the scheduled sync for content files.
        /// </summary>
        /// <param name="profileActions">Object containing syncing parameters.</param>
        [OperationContract(IsOneWay = true, Name = "Synchronize861")]
        void Synchronize(SyncProfileActions profileActions);

        /// <summary>
        /// Obsolete method, kept for backwards compatibility.
        /// </summary>
        [OperationContract]
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        void Synchronize(SyncParameters syncParams);

        /// <summary>
        /// This method runs the Manual sync for template files.
        /// </summary>
        /// <param name="parameters">Object containing syncing parameters.</param>
        [OperationContract(IsOneWay = true)]
        void SynchronizeTemplateFiles(TemplateFileSyncEnvelope parameters);

        /// <summary>
        /// No suffixed replacement shares this method name, so no Name is set. The wire name is
        /// SynchronizeFile.
        /// </summary>
        [OperationContract]
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        void SynchronizeFile(SyncFileParameters syncFileParams);

        /// <summary>
        /// Locks the call till the sync call has completed processing on the remote client and returns.
        /// </summary>
        /// <param name="sitePath">Path of the site.</param>
        /// <param name="siteName">Name of the site.</param>
        /// <returns>status</returns>
        [OperationContract]
        bool IsSyncInProgress(string sitePath, string siteName);

        /// <summary>
        /// This method syncs a content object across all sites.
        /// </summary>
        /// <param name="envelope">object containing information about the content items to be synced.</param>
        [OperationContract(IsOneWay = true, Name = "SynchronizeContent861")]
        void SynchronizeContent(ContentSyncEnvelope envelope);

        /// <summary>
        /// Same pattern as the folder pair. The plain name SynchronizeContent stays with this
        /// obsolete request-reply overload, and the one-way envelope version uses
        /// SynchronizeContent861.
        /// </summary>
        [OperationContract]
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        void SynchronizeContent(SyncContentParameters syncContentParams);

        /// <summary>
        /// One-way: the caller returns once the message is sent and gets no result or fault back.
        /// Failures inside the sync never reach the caller. Progress has to be read through
        /// IsSyncInProgress or the sync status operations.
        /// </summary>
        [OperationContract(IsOneWay = true, Name = "SynchronizeFolder861")]
        void SynchronizeFolder(FolderSyncEnvelope envelope);

        /// <summary>
        /// The obsolete overload keeps the plain operation name, so older clients still bind to it.
        /// The new overload is published as SynchronizeFolder861. Unlike the new one, this one is
        /// request-reply, so callers wait for it to finish.
        /// </summary>
        [OperationContract]
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        void SynchronizeFolder(SyncFolderParameters syncFolderParams);

        /// <summary>
        /// The explicit Name is required because SynchronizeMultiSite is overloaded. This one-way
        /// overload is SynchronizeMultiSite861 on the wire.
        /// </summary>
        [OperationContract(IsOneWay = true, Name = "SynchronizeMultiSite861")]
        void SynchronizeMultiSite(MultiSiteSyncParameters parameters);

        /// <summary>
        /// Keeps the unsuffixed wire name for older callers. It is request-reply, not one-way.
        /// </summary>
        [OperationContract]
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        void SynchronizeMultiSite(SyncMultiSiteParameters syncMultiSiteParams);

        /// <summary>
        /// One-way with no Name override, so its wire name is SynchronizePackage. Adding an
        /// overload later would force one of the two to take an explicit Name.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void SynchronizePackage(PackageSyncEnvelope envelope);

        /// <summary>
        /// Request-reply. The caller gets the answer only after the remote check finishes.
        /// </summary>
        [OperationContract]
        bool IsSyncable(string remoteUrl, string connectionString, string siteAddress, string sitePath);

        /// <summary>
        /// Returns an array of all CMS site configuration information.
        /// </summary>
        [OperationContract]
        RemoteSiteConfigurationData[] GetAllCMSSitesInformation(string remoteUrl, string siteAddress);

        /// <summary>
        /// This method gets a list of remote clients.
        /// </summary>
        [OperationContract]
        string[] GetRemoteClients();

        /// <summary>
        /// This returns true if the remote(sine) site 
        /// is a multisite; else it returns false.
        /// </summary>
        [OperationContract]
        bool AreYouMultisite(string remoteUrl, string connectionString, string siteAddress, string sitePath);

        /// <summary>
        /// Updates the remote relationship data.
        /// </summary>
        /// <param name="relationshipData">RemoteRelationshipData object.</param>
        /// <param name="siteAddress">Site address containing the client that is being requested to interact with.</param>
        /// <param name="remoteUrl">Remote URL of the client.</param>
        [OperationContract]
        long UpdateRemoteRelationshipData(RemoteRelationshipData relationshipData, string siteAddress, string remoteUrl);

        /// <summary>
        /// Gets remote sync status. This method can be used either on MDM or Remote sites.
        /// </summary>
        /// <param name="syncId">Sync id.</param>
        [OperationContract]
        SyncStatusInfo[] GetCurrentSyncStatus(string remoteUrl, string siteAddress, string remotePath, string syncId);

        /// <summary>
        /// Gets the configuration information of the remote CMS sites.
        /// </summary>
        [OperationContract]
        RemoteSiteConfigurationData[] GetAllRemoteCMSSitesInformation(string serverUrl, string siteAddress, bool isRemote);
 
        /// <summary>
        /// Not overloaded, so no Name is needed. Its parameters differ from GetCurrentSyncStatus,
        /// which also takes a remote URL.
        /// </summary>
        [OperationContract]
        SyncStatusInfo[] GetRemoteSyncStatus(string siteAddress, string sitePath, string syncId);

        /// <summary>
        /// Gets the preview data for folder/file/content changes.
        /// </summary>
        /// <param name="parameters">PreviewSyncParameters containing the client, multisite, and site information.</param>
        /// <param name="localChanges">Dataset returning the details of the local changes that are expected.</param>
        /// <param name="remoteChanges">Dataset returning the details of the remote changes that are expected.</param>
        [OperationContract(Name = "GetPreviewData861")]
        void GetPreviewData(PreviewSyncParameters parameters, out DataSet localChanges, out DataSet remoteChanges);

        /// <summary>
        /// The attribute order differs from the other obsolete members, but it has no effect. This
        /// overload keeps the plain GetPreviewData name, and the new one is GetPreviewData861. Out
        /// parameters are sent back to the caller in the reply, so this operation cannot be
        /// one-way.
        /// </summary>
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        [OperationContract]
        void GetPreviewData(SyncPreviewParameters syncPreviewParams, out DataSet localChanges, out DataSet remoteChanges);

        /// <summary>
        /// Runs a synchronization method to gather Dirty Content Cache Information
        /// </summary>
        [OperationContract(Name = "RunDCC861")]
        long RunDCC(BasicSyncProfile profile);

        /// <summary>
        /// The plain wire name RunDCC stays with this obsolete overload. The BasicSyncProfile
        /// version is RunDCC861.
        /// </summary>
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        [OperationContract]
        long RunDCC(SyncCommonParams syncPreviewParams);

        /// <summary>
        /// This method returns true if the remote(sine) site may be configured
        /// as an All To All(Only Items).
        /// </summary>
        [OperationContract]
        bool IsAllToAll(string remoteUrl, string connectionString, string siteAddress, string sitePath);
 

        /// <summary>
        /// Returns folder/file/content changes that are currently ready for propagation (so the user in the process will know what will sync at that time).
        /// Static snapshot, no state, tells change propagations ready to go as of receipt of call, and no following ones.
        /// </summary>
        [OperationContract(Name = "GetFilePreview861")]
        Dictionary<string, Dictionary<string, string>> GetFilePreview(SyncProfileActions profileActions);

        /// <summary>
        /// Obsolete method, kept for backwards compatibility.
        /// </summary>
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        [OperationContract]
        Dictionary<string, Dictionary<string, string>> GetFilePreview(SyncParameters syncParams);

        /// <summary>
        /// Published as GetMultiSiteFilePreview861 so that it does not clash with the obsolete
        /// overload, which keeps the plain name.
        /// </summary>
        [OperationContract(Name = "GetMultiSiteFilePreview861")]
        Dictionary<string, Dictionary<string, string>> GetMultiSiteFilePreview(MultiSiteSyncParameters parameters);

        /// <summary>
        /// Obsolete method, kept for backwards compatibility.
        /// </summary>
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        [OperationContract]
        Dictionary<string, Dictionary<string, string>> GetMultiSiteFilePreview(SyncMultiSiteParameters syncParams);

        /// <summary>
        /// Gets the content sync preview.
        /// </summary>
        /// <param name="envelope">ContentSyncEnvelope containing the content items and profile for the sync.</param>
        /// <returns>SyncPreviewState describing the changes expected from this sync.</returns>
        [OperationContract(Name = "GetContentSyncPreview861")]
        SyncPreviewState GetContentSyncPreview(ContentSyncEnvelope envelope);

        /// <summary>
        /// Gets the content sync preview.
        /// </summary>
        /// <param name="syncParams">SyncContentParameters containing client, multisite, and site information.</param>
        /// <returns>SyncPreviewState describing the changes expected from this sync.</returns>
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        [OperationContract]
        SyncPreviewState GetContentSyncPreview(SyncContentParameters syncParams);

        /// <summary>
        /// Get the folders changed and content ids of items changed in that package for the given package folder.
        /// </summary>
        /// <returns>Returns an instance of SyncPreviewState indicating what is happening in this sync.</returns>
        [OperationContract]
        SyncPreviewState GetPackageSyncPreview(PackageSyncEnvelope envelope);

        /// <summary>
        /// Request-reply, so the caller waits for the command. CloudDeployment is not overloaded,
        /// so its wire name is the method name.
        /// </summary>
        [OperationContract]
        void CloudDeployment(SyncProfileActions profileActions, CloudCommandType commandType, ProfileType type);

        /// <summary>
        /// The 861 name keeps this overload distinct on the wire from the obsolete
        /// RunAzureServiceCommand below it. WCF needs every operation name in a contract to be
        /// unique, and C# overloads share a method name. Renaming either overload breaks clients
        /// bound to the old name.
        /// </summary>
        [OperationContract(Name = "RunAzureServiceCommand861"), Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        void RunAzureServiceCommand(SyncProfileActions profileActions, CloudCommandType commandType);

        /// <summary>
        /// Its wire name is plain RunAzureServiceCommand. The SyncProfileActions overload above
        /// must therefore keep its 861 name.
        /// </summary>
        [OperationContract, Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        void RunAzureServiceCommand(SyncParameters syncParams, CloudCommandType commandType);

        /// <summary>
        /// Fetches LB information for parent folders in the list which is passed in
        /// </summary>
        /// <param name="parentFolderIds">List of folder id whose load balancing information is needed</param>
        /// <param name="profile">Load balancing profile</param>
        [OperationContract]
        PeerServerParentFolderStatus[] GetPeerServerParentFolderStatus(List<long> parentFolderIds, BasicSyncProfile profile);

        /// <summary>
        /// Fetches the list of files being synced in the load balancing folder
        /// </summary>
        /// <param name="pageNo">current page number of result list</param>
        /// <param name="pageSize">number of items to show in the result list</param>
        [OperationContract]
        List<LoadBalanceQueuedFile> GetCurrentlyLoadBalancingFiles(int? pageNo, int? pageSize);

        /// <summary>
        /// Fetches information on files in the Load Balancer's work queue
        /// </summary>
        /// <param name="pageNo">current page number of result list</param>
        /// <param name="pageSize">number of items to show in the result list</param>
        /// <returns>List of files in the Load Balancer's work queue</returns>
        [OperationContract]
        List<LoadBalanceQueuedFile> GetFilesInLoadBalancerWorkQueue(int? pageNo, int? pageSize);

        /// <summary>
        /// Gets the number of files in load balancer's work queue
        /// </summary>
        [OperationContract]
        int GetLoadBalancerWorkQueueFilesCount();

        /// <summary>
        /// Gets the number of files being synced in the load balancing folder
        /// </summary>
        [OperationContract]
        int GetCurrentlyLoadBalancingFileCount();
    }

    /// <summary>
    /// This interface carries no ServiceContract, so none of its members are exposed over WCF. It
    /// is only reachable in process.
    /// </summary>
    public interface ISyncCommunicationServiceCommon
    {
        /// <summary>
        /// Uses the filter and options types from Microsoft.Synchronization.Files. The hash-mode
        /// method below takes the Extended namespace types instead, and the two are not
        /// interchangeable.
        /// </summary>
        void DetectClassicChangesOnFileSystemReplica(Guid replicaId, string replicaRootPath,
                                            Microsoft.Synchronization.Files.FileSyncScopeFilter filter,
                                            Microsoft.Synchronization.Files.FileSyncOptions options,
                                            BasicSyncProfile syncParams,
                                            FolderToSync folderToSync);

        /// <summary>
        /// Same shape as the classic method, but with Microsoft.Synchronization.Files.Extended
        /// filter and options.
        /// </summary>
        void DetectHashModeChangesOnFileSystemReplica(Guid replicaId, string replicaRootPath,
                                                             Microsoft.Synchronization.Files.Extended.FileSyncScopeFilter filter,
                                                             Microsoft.Synchronization.Files.Extended.FileSyncOptions options,
                                                             BasicSyncProfile syncParams,
                                                             FolderToSync folderToSync);

        /// <summary>
        /// EndpointAddress is the WCF address type, so callers pass the endpoint actually being
        /// called.
        /// </summary>
        void RaiseServerBeingCalledEvent(EndpointAddress address, string method, DateTime time);
    }
 

    /// <summary>
    /// Namespace and Name form part of the contract identity. Changing either breaks existing
    /// clients of the load balancing service.
    /// </summary>
    [ServiceContract(Namespace = "http://jallavik.com/syncloadbalanceservice", Name = "SyncLoadBalance")]
    [DataContractFormat]
    public interface ISyncLoadBalanceService
    {
        /// <summary>
        /// Not an operation. It must be called in process with the Unity container before the
        /// service is used.
        /// </summary>
        void Init(IUnityContainer container);

        [OperationContract]
        void MakeLoadbalancedSyncCall(LoadBalancerParameters loadBalParams);

        /// <summary>
        /// Replaced by ForceLoadBalancerFileSync, which takes LoadBalancerParameters instead of
        /// LoadBalanceParams. Both stay exposed so that older peers can still call this one.
        /// </summary>
        [OperationContract, Obsolete("Only retained for backwards compatibility. Use ForceLoadBalancerFileSync instead.")]
        void ForceLoadbalancedSyncCall(LoadBalanceParams loadBalParams);

        [OperationContract]
        void ForceLoadBalancerFileSync(LoadBalancerParameters loadBalParams);

        /// <summary>
        /// Request-reply, so the sender waits until the receiving server has processed the list.
        /// </summary>
        [OperationContract]
        void UpdateServerInfoList(Guid requestId, List<SyncServerInfo> serverInfoList, string serverInfo, string senderInfo, List<SyncServerInfo> updatedServers);

        /// <summary>
        /// Enables or disables load balancing feature on this and all validated servers
        /// </summary>
        /// <param name="enable">true to enable the feature, false to disable</param>
        [OperationContract]
        SetLibraryLoadBalancingStatus EnableOrDisableLoadBalancing(bool enable, string clientName, LoadBalancingProfile profile);

        /// <summary>
        /// Sets the given libraries (list can be empty) as active/inactive for load balancing on the remote servers (List in profile) and the current server, overrides previous list for the folders in list
        /// </summary>
        /// <param name="syncParams">The profile for the sync operation</param>
        /// <param name="enable">Whether to activate or deactivate the given library list for load balancing</param>
        /// <param name="isRemote">Whether this item is coming from the remote Partner</param>
        [OperationContract]
        void SetLoadBalancingControlOnServersInProfile(SyncProfileActions syncParams, bool enable, bool isRemote, string clientName, List<FolderToSync> foldersSynced);

        /// <summary>
        /// Not an OperationContract, so it is only callable in process. It takes the
        /// ISyncProfileActions interface, whereas the exposed method takes the concrete
        /// SyncProfileActions.
        /// </summary>
        void InternalSetLoadBalancingControlOnServersInProfile(ISyncProfileActions syncParams, bool enable, bool isRemote, string clientName, List<FolderToSync> foldersSynced);

        /// <summary>
        /// Sets the given libraries (list can be empty) as active/inactive for load balancing on the given validated remote servers (List), overrides previous list for the folders in list
        /// </summary>
        /// <param name="idList">List of folders to set as active or inactive</param>
        /// <param name="enable">Whether to activate or deactivate the given library list for load balancing</param>
        [OperationContract]
        void SetLoadBalancingControlOnValidatedLBServers(List<string> idList, bool enable, LoadBalancingProfile profile);

        /// <summary>
        /// Request-reply with a bool result. A returned value shows the service answered. A caller
        /// that cannot reach it gets a communication exception rather than false.
        /// </summary>
        [OperationContract]
        bool CanConnect();
    }

    /// <summary>
    /// No access modifier, so this enum is internal to its assembly and cannot appear in the public
    /// contracts.
    /// </summary>
    enum LBFileSyncOverallStatus
    {
        /// <summary>
        /// Unknown is the first member, value 0, and therefore the default for an uninitialised
        /// field.
        /// </summary>
        Unknown,
        Success,
        WaitTimeExceededDueToConcurrency
    }

    /// <summary>
    /// Members take implicit values from 0 in declaration order. Inserting or reordering members
    /// changes the numbers of every member after the change.
    /// </summary>
    public enum LoadBalanceQueueEvent
    {
        Initialized, // Initialization
        QueueReadTimerElapsed, // Timer event based on Read time to verify if any work needs to be queued
        AllowingToQueueWorkCheck, // AllowingToQueueWork event to fire so that it can see if there is any work to add based on what is being queued right now
        AddingToLoadBalancerQueuedWaitingData,
        QueueingInput,
        QueueingPertinentInfo,
        ActivatingWorkThread,
        PausingWorkBetweenSyncs,
        ConvertingWorkQueueList, // Converting to WorkQueue list, tells if something was not synced
        GettingValidatedRemoteServerList,
        GettingNotProcessedList,
        SyncingClientWithRemoteServers,
        WaitingForNextSignal, // Sitting in Wait at the end of an iteration for a while
        ContinuingWorkBetweenSyncs,
        /// <summary>
        /// The trailing comma is allowed in C#. New events appended here keep the existing values
        /// unchanged.
        /// </summary>
        WaitingForQueueToFillUp,
        // The events 039's diagnostics handler tells apart.
        ConfigurationChangeCheck,
        ConfigurationChangeCheckUpdateCheckOnly,
        FileReadError,
        CheckFileSystemStatus,
        OtherFileSystemProblem,
        AttemptRecoveryOnBadStateScenario,
        FileRecoveryCopy,
        LoadBalanceConfigError,
        NoBadStateScenario,
        DoWorkEnd,
        DoWorkException,
        DoWorkStart,
        GracePeriodCheck,
        QueueNotEmpty,
        QueueTaskPaused,
    }

}
