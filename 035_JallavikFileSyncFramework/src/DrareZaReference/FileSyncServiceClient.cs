/*
 * A client for a remote file-sync service built on WCF's ClientBase, where every operation
 * forwards to the channel exposed by base.Channel. The operations come in parallel pairs, one
 * using Microsoft.Synchronization types (Classic) and one using the
 * Microsoft.Synchronization.Extended equivalents (HashMode). Most pairs pass their arguments
 * straight through. The change-batch and status operations instead use request and reply message
 * objects: a public overload packs loose arguments into a request, calls the explicit interface
 * member, and unpacks the reply into the return value and out or ref parameters. The class has no
 * fields of its own, so everything beyond the channel and endpoint held by ClientBase is outside
 * this type.
 */
namespace Jallavik.FileSync.Framework.DrareZaReference
{
    /// <summary>
    /// With this attribute the debugger steps over these members instead of into them, so stepping
    /// from a caller moves past each forwarded call.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class FileSyncServiceClient : System.ServiceModel.ClientBase<IFileSyncService>, IFileSyncService
    {
        /// <summary>
        /// With no arguments, ClientBase looks up the endpoint for the IFileSyncService contract in
        /// the application configuration, and construction fails if it finds none or more than one.
        /// </summary>
        public FileSyncServiceClient()
        {
        }
        /// <summary>
        /// Selects a configured endpoint by name, taking binding and address from configuration.
        /// </summary>
        public FileSyncServiceClient(string endpointConfigurationName) : base(endpointConfigurationName)
        {
        }

        /// <summary>
        /// Uses the named configured endpoint but replaces its address with the given string.
        /// </summary>
        public FileSyncServiceClient(string endpointConfigurationName, string remoteAddress) : base(endpointConfigurationName, remoteAddress)
        {
        }

        public FileSyncServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : base(endpointConfigurationName, remoteAddress)
        {
        }

        /// <summary>
        /// Needs no configuration at all, because the binding and address are supplied in code.
        /// </summary>
        public FileSyncServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// The Classic and HashMode variants take the same parameters, except that options come
        /// from Microsoft.Synchronization.Files here and from its Extended namespace in the
        /// HashMode variant.
        /// </summary>
        public void CreateProviderForClassicSyncSession(Jallavik.FileSync.Common.BasicSyncProfile syncParams, Jallavik.FileSync.Common.FolderToSync folderToSync, Microsoft.Synchronization.Files.FileSyncOptions options, string localFolderPath, string remoteFolderPath)
        {
            base.Channel.CreateProviderForClassicSyncSession(syncParams, folderToSync, options, localFolderPath, remoteFolderPath);
        }

        public void CreateProviderForHashModeSyncSession(Jallavik.FileSync.Common.BasicSyncProfile syncParams, Jallavik.FileSync.Common.FolderToSync folderToSync, Microsoft.Synchronization.Files.Extended.FileSyncOptions options, string localFolderPath, string remoteFolderPath)
        {
            base.Channel.CreateProviderForHashModeSyncSession(syncParams, folderToSync, options, localFolderPath, remoteFolderPath);
        }

        /// <summary>
        /// The boolean comes back from the service unchanged; this client adds no checks of its
        /// own.
        /// </summary>
        public bool CreateProviderForSyncSessionCallCompleted(Jallavik.FileSync.Common.BasicSyncProfile syncParams)
        {
            return base.Channel.CreateProviderForSyncSessionCallCompleted(syncParams);
        }

        public Microsoft.Synchronization.SyncIdFormatGroup GetClassicIdFormats()
        {
            return base.Channel.GetClassicIdFormats();
        }

        public Microsoft.Synchronization.Extended.SyncIdFormatGroup GetHashModeIdFormats()
        {
            return base.Channel.GetHashModeIdFormats();
        }

        /// <summary>
        /// The position, the lower and upper SyncId bounds, and the changeApplierInfo bytes are all
        /// sent as given, with no validation on this side.
        /// </summary>
        public void BeginClassicSession(Microsoft.Synchronization.SyncProviderPosition position, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            base.Channel.BeginClassicSession(position, forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        public void BeginHashModeSession(Microsoft.Synchronization.Extended.SyncProviderPosition position, Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            base.Channel.BeginHashModeSession(position, forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        /// <summary>
        /// EndClassicSession and BiDirectionalEndClassicSession have identical signatures but are
        /// separate contract operations, so the caller decides which one a session ends with.
        /// </summary>
        public void EndClassicSession(Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            base.Channel.EndClassicSession(forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        public void EndHashModeSession(Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            base.Channel.EndHashModeSession(forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        public void BiDirectionalEndClassicSession(Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            base.Channel.BiDirectionalEndClassicSession(forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        public void BiDirectionalEndHashModeSession(Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            base.Channel.BiDirectionalEndHashModeSession(forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        /// <summary>
        /// This is the contract operation itself, taking the whole request message. Explicit
        /// implementation plus EditorBrowsable Advanced hide it from ordinary callers, who use the
        /// unpacked overload below.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.FileSync.Common.ClassicGetChangeBatchReturnData IFileSyncService.GetClassicChangeBatch(Jallavik.FileSync.Common.ClassicGetChangeBatchData request)
        {
            return base.Channel.GetClassicChangeBatch(request);
        }

        /// <summary>
        /// Builds a request from BatchSize and DestinationKnowledge and sends it. The reply is then
        /// split: its ChangeDataRetriever goes to the out parameter and its ChangeBatch bytes
        /// become the return value.
        /// </summary>
        public byte[] GetClassicChangeBatch(uint BatchSize, Microsoft.Synchronization.SyncKnowledge DestinationKnowledge, out Jallavik.FileSync.Common.ClassicCachedChangeDataRetriever ChangeDataRetriever)
        {
            Jallavik.FileSync.Common.ClassicGetChangeBatchData inValue = new Jallavik.FileSync.Common.ClassicGetChangeBatchData();
            inValue.BatchSize = BatchSize;
            inValue.DestinationKnowledge = DestinationKnowledge;
            // The cast to IFileSyncService is what reaches the explicit implementation above,
            // because that member cannot be called through the class type directly.
            Jallavik.FileSync.Common.ClassicGetChangeBatchReturnData retVal = ((IFileSyncService)(this)).GetClassicChangeBatch(inValue);
            // The out parameter is assigned from the reply before returning, so callers get both
            // parts of the same response.
            ChangeDataRetriever = retVal.ChangeDataRetriever;
            return retVal.ChangeBatch;
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.FileSync.Common.HashModeGetChangeBatchReturnData IFileSyncService.GetHashModeChangeBatch(Jallavik.FileSync.Common.HashModeGetChangeBatchData request)
        {
            return base.Channel.GetHashModeChangeBatch(request);
        }

        /// <summary>
        /// Works the same way as the Classic overload, using the HashMode request, reply and
        /// retriever types.
        /// </summary>
        public byte[] GetHashModeChangeBatch(uint BatchSize, Microsoft.Synchronization.Extended.SyncKnowledge DestinationKnowledge, out Jallavik.FileSync.Common.HashModeCachedChangeDataRetriever ChangeDataRetriever)
        {
            Jallavik.FileSync.Common.HashModeGetChangeBatchData inValue = new Jallavik.FileSync.Common.HashModeGetChangeBatchData();
            inValue.BatchSize = BatchSize;
            inValue.DestinationKnowledge = DestinationKnowledge;
            Jallavik.FileSync.Common.HashModeGetChangeBatchReturnData retVal = ((IFileSyncService)(this)).GetHashModeChangeBatch(inValue);
            ChangeDataRetriever = retVal.ChangeDataRetriever;
            return retVal.ChangeBatch;
        }

        /// <summary>
        /// The out knowledge and the uint result are both passed through directly from the channel
        /// call.
        /// </summary>
        public uint GetClassicSyncBatchParameters(out Microsoft.Synchronization.SyncKnowledge knowledge)
        {
            return base.Channel.GetClassicSyncBatchParameters(out knowledge);
        }

        public uint GetHashModeSyncBatchParameters(out Microsoft.Synchronization.Extended.SyncKnowledge knowledge)
        {
            return base.Channel.GetHashModeSyncBatchParameters(out knowledge);
        }

        /// <summary>
        /// A void contract operation that takes the complete request message; callers normally go
        /// through the overload that takes separate arguments.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        void IFileSyncService.ProcessClassicChangeBatch(Jallavik.FileSync.Common.ClassicProcessChangeBatchData request)
        {
            base.Channel.ProcessClassicChangeBatch(request);
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        void IFileSyncService.ProcessHashModeChangeBatch(Jallavik.FileSync.Common.HashModeProcessChangeBatchData request)
        {
            base.Channel.ProcessHashModeChangeBatch(request);
        }

        /// <summary>
        /// Copies all six arguments into a ClassicProcessChangeBatchData request and returns
        /// nothing. GetClassicSyncStatus sends the same request type and is the member of this pair
        /// that returns statistics.
        /// </summary>
        public void ProcessClassicChangeBatch(int ResolutionPolicy, bool AbortSyncBeforeStartingNew, byte[] ChangeApplierInfo, Jallavik.FileSync.Common.ClassicCachedChangeDataRetriever ChangeDataRetriever, System.Guid RequestId, byte[] SourceChanges)
        {
            // The request is filled field by field, and its ChangeApplierInfo is sent as given.
            Jallavik.FileSync.Common.ClassicProcessChangeBatchData inValue = new Jallavik.FileSync.Common.ClassicProcessChangeBatchData();
            inValue.ResolutionPolicy = ResolutionPolicy;
            inValue.AbortSyncBeforeStartingNew = AbortSyncBeforeStartingNew;
            inValue.ChangeApplierInfo = ChangeApplierInfo;
            inValue.ChangeDataRetriever = ChangeDataRetriever;
            inValue.RequestId = RequestId;
            inValue.SourceChanges = SourceChanges;
            ((IFileSyncService)(this)).ProcessClassicChangeBatch(inValue);
        }

        /// <summary>
        /// The HashMode counterpart of ProcessClassicChangeBatch, with the same six fields and the
        /// same void result.
        /// </summary>
        public void ProcessHashModeChangeBatch(int ResolutionPolicy, bool AbortSyncBeforeStartingNew, byte[] ChangeApplierInfo, Jallavik.FileSync.Common.HashModeCachedChangeDataRetriever ChangeDataRetriever, System.Guid RequestId, byte[] SourceChanges)
        {
            Jallavik.FileSync.Common.HashModeProcessChangeBatchData inValue = new Jallavik.FileSync.Common.HashModeProcessChangeBatchData();
            inValue.ResolutionPolicy = ResolutionPolicy;
            inValue.AbortSyncBeforeStartingNew = AbortSyncBeforeStartingNew;
            inValue.ChangeApplierInfo = ChangeApplierInfo;
            inValue.ChangeDataRetriever = ChangeDataRetriever;
            inValue.RequestId = RequestId;
            inValue.SourceChanges = SourceChanges;
            ((IFileSyncService)(this)).ProcessHashModeChangeBatch(inValue);
        }

        /// <summary>
        /// Reuses the process-batch request type as input but returns a reply message carrying
        /// statistics, applier info, an exception and skipped changes.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.FileSync.Common.ClassicProcessChangeBatchReturnData IFileSyncService.GetClassicSyncStatus(Jallavik.FileSync.Common.ClassicProcessChangeBatchData request)
        {
            return base.Channel.GetClassicSyncStatus(request);
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.FileSync.Common.HashModeProcessChangeBatchReturnData IFileSyncService.GetHashModeSyncStatus(Jallavik.FileSync.Common.HashModeProcessChangeBatchData request)
        {
            return base.Channel.GetHashModeSyncStatus(request);
        }

        /// <summary>
        /// ChangeApplierInfo is passed by ref. Its current value goes out in the request, and after
        /// the reply the caller's variable is replaced with the reply's ChangeApplierInfo. For
        /// example, a caller passing array X ends up holding the array from the reply, not X.
        /// </summary>
        public Microsoft.Synchronization.SyncSessionStatistics GetClassicSyncStatus(int ResolutionPolicy, bool AbortSyncBeforeStartingNew, ref byte[] ChangeApplierInfo, Jallavik.FileSync.Common.ClassicCachedChangeDataRetriever ChangeDataRetriever, System.Guid RequestId, byte[] SourceChanges, out System.Exception InternalException, out byte[] SkippedChangeList)
        {
            Jallavik.FileSync.Common.ClassicProcessChangeBatchData inValue = new Jallavik.FileSync.Common.ClassicProcessChangeBatchData();
            inValue.ResolutionPolicy = ResolutionPolicy;
            inValue.AbortSyncBeforeStartingNew = AbortSyncBeforeStartingNew;
            inValue.ChangeApplierInfo = ChangeApplierInfo;
            inValue.ChangeDataRetriever = ChangeDataRetriever;
            inValue.RequestId = RequestId;
            inValue.SourceChanges = SourceChanges;
            Jallavik.FileSync.Common.ClassicProcessChangeBatchReturnData retVal = ((IFileSyncService)(this)).GetClassicSyncStatus(inValue);
            // Overwrites the caller's ref variable, so whatever array the service returns,
            // including null, replaces the one that was sent.
            ChangeApplierInfo = retVal.ChangeApplierInfo;
            // An exception carried in the reply is handed back as a value through this out
            // parameter. It is not thrown here, so callers must inspect it themselves.
            InternalException = retVal.InternalException;
            // The skipped-change list comes back as raw bytes, exactly as the reply holds them.
            SkippedChangeList = retVal.SkippedChangeList;
            return retVal.SessionStatistics;
        }

        /// <summary>
        /// Mirrors GetClassicSyncStatus with the HashMode types, including the same ref replacement
        /// of ChangeApplierInfo and the unthrown InternalException.
        /// </summary>
        public Microsoft.Synchronization.Extended.SyncSessionStatistics GetHashModeSyncStatus(int ResolutionPolicy, bool AbortSyncBeforeStartingNew, ref byte[] ChangeApplierInfo, Jallavik.FileSync.Common.HashModeCachedChangeDataRetriever ChangeDataRetriever, System.Guid RequestId, byte[] SourceChanges, out System.Exception InternalException, out byte[] SkippedChangeList)
        {
            Jallavik.FileSync.Common.HashModeProcessChangeBatchData inValue = new Jallavik.FileSync.Common.HashModeProcessChangeBatchData();
            inValue.ResolutionPolicy = ResolutionPolicy;
            inValue.AbortSyncBeforeStartingNew = AbortSyncBeforeStartingNew;
            inValue.ChangeApplierInfo = ChangeApplierInfo;
            inValue.ChangeDataRetriever = ChangeDataRetriever;
            inValue.RequestId = RequestId;
            inValue.SourceChanges = SourceChanges;
            Jallavik.FileSync.Common.HashModeProcessChangeBatchReturnData retVal = ((IFileSyncService)(this)).GetHashModeSyncStatus(inValue);
            ChangeApplierInfo = retVal.ChangeApplierInfo;
            InternalException = retVal.InternalException;
            SkippedChangeList = retVal.SkippedChangeList;
            return retVal.SessionStatistics;
        }

        /// <summary>
        /// Returns the string-to-string dictionary exactly as the channel call delivers it.
        /// </summary>
        public System.Collections.Generic.Dictionary<string, string> GetPreview()
        {
            return base.Channel.GetPreview();
        }

        /// <summary>
        /// Calls a service operation only. It does not close this client's channel, so ClientBase's
        /// Close or Dispose is still needed to release it.
        /// </summary>
        public void CloseSession()
        {
            base.Channel.CloseSession();
        }
    }
}
