namespace Jallavik.Sync.SyncServices
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;

    using Microsoft.Synchronization;
    using Microsoft.Synchronization.Files;

    using mse = Microsoft.Synchronization.Extended;

    using Jallavik.FileSync.Common;

    [ServiceContract(SessionMode = SessionMode.Required, Namespace = "http://jallavik.com/filesyncservice")]
    [ServiceKnownType(typeof(SyncIdFormatGroup))]
    [ServiceKnownType(typeof(SyncId))]
    [ServiceKnownType(typeof(mse.SyncIdFormatGroup))]
    [ServiceKnownType(typeof(mse.SyncId))]
    [ServiceKnownType(typeof(BasicSyncProfile))]
    [ServiceKnownType(typeof(FileSyncFaultException))]
    public interface IFileSyncService
    {
        /// <summary>
        /// Creates classic file sync provider
        /// </summary>
        /// <param name="syncParams"></param>
        /// <param name="folderToSync"></param>
        /// <param name="options"></param>
        /// <param name="localFolderPath"></param>
        /// <param name="remoteFolderPath"></param>
        [OperationContract(IsInitiating = true, IsTerminating = false, IsOneWay = true)]
        void CreateProviderForClassicSyncSession(BasicSyncProfile syncParams, FolderToSync folderToSync, FileSyncOptions options, string localFolderPath, string remoteFolderPath);

        /// <summary>
        /// Creates hash mode file sync provider
        /// </summary>
        /// <param name="syncParams"></param>
        /// <param name="folderToSync"></param>
        /// <param name="options"></param>
        /// <param name="localFolderPath"></param>
        /// <param name="remoteFolderPath"></param>
        [OperationContract(IsInitiating = true, IsTerminating = false, IsOneWay = true)]
        void CreateProviderForHashModeSyncSession(BasicSyncProfile syncParams, FolderToSync folderToSync, Microsoft.Synchronization.Files.Extended.FileSyncOptions options, string localFolderPath, string remoteFolderPath);

        /// <summary>
        /// Verifies if the provider has been successfully instantiated.
        /// </summary>
        /// <param name="syncParams"></param>
        /// <returns>Boolean indicating the result of the call</returns>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        bool CreateProviderForSyncSessionCallCompleted(BasicSyncProfile syncParams);

        /// <summary>
        /// The GetIdFormats message retrieves the format of the ChangeUnit Id.
        /// This method executes on the remote endpoint's KnowledgeSyncProvider.
        /// </summary>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        SyncIdFormatGroup GetClassicIdFormats();

        /// <summary>
        /// Gets id formats for hash mode sync.
        /// </summary>
        /// <returns>Returns id formats.</returns>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        mse.SyncIdFormatGroup GetHashModeIdFormats();

        /// <summary>
        /// The BeginSession message notifies the remote endpoint that a synchronization sessionn has begun.
        /// This method executes on the remote endpoint's KnowledgeSyncProvider.
        /// </summary>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        void BeginClassicSession(SyncProviderPosition position, SyncId forgottenKnowledgeRecoveryRangeLowerBound, SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);

        /// <summary>
        /// Notifies server on remote node that synchronization session has begin
        /// </summary>
        /// <param name="position"></param>
        /// <param name="forgottenKnowledgeRecoveryRangeLowerBound"></param>
        /// <param name="forgottenKnowledgeRecoveryRangeUpperBound"></param>
        /// <param name="changeApplierInfo"></param>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        void BeginHashModeSession(mse.SyncProviderPosition position, mse.SyncId forgottenKnowledgeRecoveryRangeLowerBound, mse.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);

        /// <summary>
        /// NotifyServer on local node that synchronization session has ended
        /// </summary>
        /// <param name="forgottenKnowledgeRecoveryRangeLowerBound"></param>
        /// <param name="forgottenKnowledgeRecoveryRangeUpperBound"></param>
        /// <param name="changeApplierInfo"></param>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        void EndClassicSession(SyncId forgottenKnowledgeRecoveryRangeLowerBound, SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);

        /// <summary>
        /// Notifies server that end of session has happened.
        /// </summary>
        /// <param name="forgottenKnowledgeRecoveryRangeLowerBound"></param>
        /// <param name="forgottenKnowledgeRecoveryRangeUpperBound"></param>
        /// <param name="changeApplierInfo"></param>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        void EndHashModeSession(mse.SyncId forgottenKnowledgeRecoveryRangeLowerBound, mse.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);

        /// <summary>
        /// Called when the sessions are to be ended in the reverse case. 
        /// </summary>
        /// <param name="forgottenKnowledgeRecoveryRangeLowerBound"></param>
        /// <param name="forgottenKnowledgeRecoveryRangeUpperBound"></param>
        /// <param name="changeApplierInfo"></param>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        void BiDirectionalEndClassicSession(SyncId forgottenKnowledgeRecoveryRangeLowerBound, SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);

        /// <summary>
        /// Called when the sessions are to be ended in the reverse case.
        /// </summary>
        /// <param name="forgottenKnowledgeRecoveryRangeLowerBound"></param>
        /// <param name="forgottenKnowledgeRecoveryRangeUpperBound"></param>
        /// <param name="changeApplierInfo"></param>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        void BiDirectionalEndHashModeSession(Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);

        /// <summary>
        ///The GetChangeBatch message retrieves a batch of sync operations representing changes on the remote endpoint's KnowledgeSyncProvider.
        /// This method executes on the remote endpoint's KnowledgeSyncProvider.
        /// </summary>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        ClassicGetChangeBatchReturnData GetClassicChangeBatch(ClassicGetChangeBatchData changeData);

        /// <summary>
        /// Gets a batch of changes
        /// </summary>
        /// <param name="changeData">Change batch request data</param>
        /// <returns>The batch of changes</returns>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        HashModeGetChangeBatchReturnData GetHashModeChangeBatch(HashModeGetChangeBatchData changeData);

        /// <summary>
        /// Gets sync batch size and knowledge.
        /// </summary>
        /// <param name="batchSize">Gets batch size from the server.</param>
        /// <param name="knowledge">Gets knowledge from the server.</param>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        void GetClassicSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge);

        /// <summary>
        /// Gets hash mode sync batch parameter.
        /// </summary>
        /// <param name="batchSize">Gets batch size from server.</param>
        /// <param name="knowledge">Gets knowledge from the server.</param>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        void GetHashModeSyncBatchParameters(out uint batchSize, out Microsoft.Synchronization.Extended.SyncKnowledge knowledge);

        /// <summary>
        /// The ProcessChangeBatch message applies a batch of sync operations representing changes to KnowledgeSyncProvider on the remote Node.
        /// This method executes on the remote endpoint's KnowledgeSyncProvider.
        /// </summary>
        [OperationContract(IsInitiating = false, IsTerminating = false, IsOneWay = true)]
        void ProcessClassicChangeBatch(ClassicProcessChangeBatchData procChangeBatchData);

        /// <summary>
        /// Process a change batch.
        /// </summary>
        /// <param name="procChangeBatchData">Change data</param>
        [OperationContract(IsInitiating = false, IsTerminating = false, IsOneWay = true)]
        void ProcessHashModeChangeBatch(HashModeProcessChangeBatchData procChangeBatchData);

        /// <summary>
        /// Gets change status.
        /// </summary>
        /// <param name="procChangeBatchData">Change data</param>
        /// <returns>Processed changes.</returns>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        ClassicProcessChangeBatchReturnData GetClassicSyncStatus(ClassicProcessChangeBatchData procChangeBatchData);

        /// <summary>
        /// Gets change status.
        /// </summary>
        /// <param name="procChangeBatchData">Change data</param>
        /// <returns>Processed changes.</returns>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        HashModeProcessChangeBatchReturnData GetHashModeSyncStatus(HashModeProcessChangeBatchData procChangeBatchData);

        /// <summary>
        /// Returns the preview of the data to be synced
        /// </summary>
        /// <returns>dictionary containing the fileName, fileFolder and remote node where will synchronize file.</returns>
        [OperationContract(IsInitiating = false, IsTerminating = false)]
        [FaultContract(typeof(FileSyncFaultException))]
        Dictionary<string, string> GetPreview();

        /// <summary>
        /// The CloseSession message notifies the remote endpoint that a synchroni
        /// zation session has ended.
        /// This method executes on the remote endpoint's KnowledgeSyncProvider.
        /// </summary>
        [OperationContract(IsInitiating = false, IsTerminating = true)]
        [FaultContract(typeof(FileSyncFaultException))]
        void CloseSession();
    }
}
