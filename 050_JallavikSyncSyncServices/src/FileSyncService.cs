#pragma warning disable CS0432 // Ambiguity in IFileSyncService.CreateProviderForHashModeSyncSession only with "Compile with DNF" settings.
using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;
using Microsoft.Synchronization.Extended;
using Microsoft.Synchronization.Files.Extended;
using System;
using System.IO;
using System.Linq;
using System.ServiceModel;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// ConcurrencyMode.Multiple lets calls on the same session run at the same time on different
    /// threads, so the state objects must tolerate concurrent calls; PerSession gives each client
    /// session its own instance and therefore its own mode state.
    /// </summary>
    [ServiceBehavior(ConcurrencyMode = ConcurrencyMode.Multiple,    // defaults to Single
                     InstanceContextMode = InstanceContextMode.PerSession,   // defaults to PerSession
                     IncludeExceptionDetailInFaults = true)]        // if true, it will serialize CustomException, if there is any
    public class DrareZa : BaseDrareZa, IFileSyncService, IDisposable
    {
        /// <summary>
        /// Set only in the constructor when hash mode is disabled; null otherwise.
        /// </summary>
        private DrareZaClassicState _instanceClassicState;
        /// <summary>
        /// Set only in the constructor when hash mode is enabled; null otherwise.
        /// </summary>
        private DrareZaHashModeState _instanceHashModeState;                

        #region Constructor/Destructor

        /// <summary>
        /// Constructor for DrareZa
        /// </summary>
        public DrareZa()
        {
            // The mode is read once here, so only one of the two state fields is ever non-null for
            // this instance; calling a method of the other mode dereferences a null field and
            // throws NullReferenceException.
            if (CommonConfig.EnableFileSyncHashMode())
            {
                _instanceHashModeState = new DrareZaHashModeState(this);
            }
            else
            {
                _instanceClassicState = new DrareZaClassicState(this);
            }

        }


        #endregion

        #region IDisposable override (Internal use)

        protected override void DisposeProvider()
        {
            // The mode is read again rather than checking which field is set, so this assumes the
            // configuration value has not changed since construction; if it has, the null state
            // field is used and the call throws.
            if (CommonConfig.EnableFileSyncHashMode())
            {
                _instanceHashModeState.DisposeProvider();
            }
            else
            {
                _instanceClassicState.DisposeProvider();
            }            
        }

        #endregion
       
        #region METHODS: IFileSyncService

        #region Client calls (send data from client to server)

        /// <summary>
        /// Called by the client to send client data to the server in preparation for a hash based sync session.
        /// </summary>
        /// <param name="syncParams">Sync params</param>
        /// <param name="folderToSync">Folder to sync</param>
        /// <param name="fileSyncOptions">File sync options</param>
        /// <param name="localFolderPath">Local folder path</param>
        /// <param name="remoteFolderPath">Remote folder path</param>
        public void CreateProviderForHashModeSyncSession(BasicSyncProfile syncParams, FolderToSync folderToSync, FileSyncOptions fileSyncOptions, string localFolderPath, string remoteFolderPath)
        {
            // Hash mode only; throws NullReferenceException when the service was built in classic
            // mode.
            _instanceHashModeState.CreateProviderForSyncSession(syncParams, folderToSync, fileSyncOptions, localFolderPath, remoteFolderPath);
        }

        /// <summary>
        /// Called by the client to send client data to the server in preparation for a classic sync session.
        /// </summary>
        /// <param name="syncParams">Sync params</param>
        /// <param name="folderToSync">Folder to sync</param>
        /// <param name="fileSyncOptions">File sync options</param>
        /// <param name="localFolderPath">Local folder path</param>
        /// <param name="remoteFolderPath">Remote folder path</param>
        public void CreateProviderForClassicSyncSession(BasicSyncProfile syncParams, FolderToSync folderToSync, Microsoft.Synchronization.Files.FileSyncOptions fileSyncOptions, string localFolderPath, string remoteFolderPath)
        {
            // Classic mode only; throws NullReferenceException when the service was built in hash
            // mode.
            _instanceClassicState.CreateProviderForSyncSession(syncParams, folderToSync, fileSyncOptions, localFolderPath, remoteFolderPath);
        }

        /// <summary>
        /// Called by the client to request a set of hash mode id types to be used in the synchronization session.
        /// </summary>
        public SyncIdFormatGroup GetHashModeIdFormats()
        {
            // Hash mode only; the classic counterpart returns the Microsoft.Synchronization type
            // instead of the Extended one.
            return _instanceHashModeState.GetIdFormats();
        }

        /// <summary>
        /// Called by the client to request a set of classic id types to be used in the synchronization session.
        /// </summary>
        public Microsoft.Synchronization.SyncIdFormatGroup GetClassicIdFormats()
        {
            // Classic mode only; uses the Microsoft.Synchronization types, which differ from the
            // Extended types used by the hash mode methods.
            return _instanceClassicState.GetIdFormats();
        }

        /// <summary>
        /// Called by the client, signals the start of a hash mode sync session.
        /// </summary>
        public void BeginHashModeSession(SyncProviderPosition position, SyncId forgottenKnowledgeRecoveryRangeLowerBound, SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            // Hash mode only; the recovery range bounds and change applier info are passed through
            // unchanged.
            _instanceHashModeState.BeginSession(position, forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        /// <summary>
        /// Called by the client, signals the start of a classic sync session.
        /// </summary>
        public void BeginClassicSession(Microsoft.Synchronization.SyncProviderPosition position, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            // Classic mode only; the recovery range bounds and change applier info are passed
            // through unchanged.
            _instanceClassicState.BeginSession(position, forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        /// <summary>
        /// Called by the sync framework to indicate the end of a sync session.
        /// </summary>
        public void EndHashModeSession(SyncId forgottenKnowledgeRecoveryRangeLowerBound, SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            // Hash mode only; forwards the end of a one-way session.
            _instanceHashModeState.EndSession(forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        /// <summary>
        /// Called by the sync framework to indicate the end of a sync session.
        /// </summary>
        public void EndClassicSession(Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            // Classic mode only; forwards the end of a one-way session.
            _instanceClassicState.EndSession(forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        /// <summary>
        /// Called by the sync framework to indicate the end of the bidirectional sync session.
        /// </summary>
        public void BiDirectionalEndHashModeSession(SyncId forgottenKnowledgeRecoveryRangeLowerBound, SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            // Hash mode only; goes to EndBiDirectionalSession rather than EndSession, so the
            // client must pick the call that matches the session direction.
            _instanceHashModeState.EndBiDirectionalSession(forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        /// <summary>
        /// Called by the sync framework to indicate the end of the bidirectional classic sync session.
        /// </summary>
        public void BiDirectionalEndClassicSession(Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo)
        {
            // Classic mode only; goes to EndBiDirectionalSession rather than EndSession.
            _instanceClassicState.EndBiDirectionalSession(forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo);
        }

        #endregion

        #region Server calls (retrieve data from the server and send it back to the client)

        /// <summary>
        /// Client calls this to receive a change batch.
        /// </summary>
        /// <param name="batchData">HashModeGetChangeBatchData</param>
        public HashModeGetChangeBatchReturnData GetHashModeChangeBatch(HashModeGetChangeBatchData batchData)
        {
            // Hash mode only; throws NullReferenceException in classic mode.
            return _instanceHashModeState.GetChangeBatch(batchData);
        }

        /// <summary>
        /// Client calls this to receive a change batch.
        /// </summary>
        /// <param name="batchData">ClassicGetChangeBatchData</param>
        public ClassicGetChangeBatchReturnData GetClassicChangeBatch(ClassicGetChangeBatchData batchData)
        {
            // Classic mode only; throws NullReferenceException in hash mode.
            return _instanceClassicState.GetChangeBatch(batchData);
        }

        /// <summary>
        /// Called by the client to retrieve a full enumeration change batch of the files in the specific sync directory.
        /// </summary>
        /// <param name="batchSize">Batch size</param>
        /// <param name="lowerEnumerationBound">Lower enumeration bound</param>
        /// <param name="knowledgeForDataRetrieval">Knowledge for data retrieval</param>
        /// <param name="changeDataRetriever">Change data retriever</param>
        /// <returns>Full Enumeration Change Batch</returns>
        public FullEnumerationChangeBatch GetHashModeFullEnumerationChangeBatch(
            uint batchSize,
            SyncId lowerEnumerationBound,
            SyncKnowledge knowledgeForDataRetrieval,
            out HashModeCachedChangeDataRetriever changeDataRetriever)
        {            
            // Hash mode only; the retriever out parameter is filled by the state object.
            return _instanceHashModeState.GetFullEnumerationChangeBatch(batchSize, lowerEnumerationBound, knowledgeForDataRetrieval, out changeDataRetriever);
        }

        /// <summary>
        /// Called by the client to retrieve a full enumeration change batch of the files in the specific sync directory.
        /// </summary>
        /// <param name="batchSize">Batch size</param>
        /// <param name="lowerEnumerationBound">Lower enumeration bound</param>
        /// <param name="knowledgeForDataRetrieval">Knowledge for data retrieval</param>
        /// <param name="changeDataRetriever">Change data retriever</param>
        /// <returns>Full Enumeration Change Batch</returns>
        public Microsoft.Synchronization.FullEnumerationChangeBatch GetClassicFullEnumerationChangeBatch(
            uint batchSize,
            Microsoft.Synchronization.SyncId lowerEnumerationBound,
            Microsoft.Synchronization.SyncKnowledge knowledgeForDataRetrieval,
            out ClassicCachedChangeDataRetriever changeDataRetriever)
        {            
            // Classic mode only; the retriever out parameter is filled by the state object.
            return _instanceClassicState.GetFullEnumerationChangeBatch(batchSize, lowerEnumerationBound, knowledgeForDataRetrieval, out changeDataRetriever);
        }

        #endregion

        #region PROCESS CHANGE BATCH
        /// <summary>
        /// Called by the client to send data to the sync server for processing.
        /// </summary>
        /// <param name="procChangeBatchData">HashModeProcessChangeBatchData</param>
        public void ProcessHashModeChangeBatch(HashModeProcessChangeBatchData procChangeBatchData)
        {
            // Hash mode only; nothing is returned, and the client reads the outcome with
            // GetHashModeSyncStatus.
            _instanceHashModeState.ProcessChangeBatch(procChangeBatchData);            
        }

        /// <summary>
        /// Called by the client to send data to the sync server for processing.
        /// </summary>
        /// <param name="procChangeBatchData">ClassicProcessChangeBatchData</param>
        public void ProcessClassicChangeBatch(ClassicProcessChangeBatchData procChangeBatchData)
        {
            // Classic mode only; nothing is returned, and the client reads the outcome with
            // GetClassicSyncStatus.
            _instanceClassicState.ProcessChangeBatch(procChangeBatchData);            
        }

        #endregion

        #region GET SYNC STATUS

        /// <summary>
        /// Called by the client to get the sync status for batches it is sending to the server.
        /// </summary>
        public HashModeProcessChangeBatchReturnData GetHashModeSyncStatus(HashModeProcessChangeBatchData procChangeBatchData)
        {
            // Hash mode only; takes the same data object that was sent to
            // ProcessHashModeChangeBatch.
            return _instanceHashModeState.GetSyncStatus(procChangeBatchData);            
        }

        /// <summary>
        /// Called by the client to get the sync status for batches it is sending to the server.
        /// </summary>
        public ClassicProcessChangeBatchReturnData GetClassicSyncStatus(ClassicProcessChangeBatchData procChangeBatchData)
        {
            // Classic mode only; takes the same data object that was sent to
            // ProcessClassicChangeBatch.
            return _instanceClassicState.GetSyncStatus(procChangeBatchData);            
        }

        #endregion

        #region PROCESS FULL ENUMERATION CHANGE BATCH

        /// <summary>
        /// Called by the client to send a processed batch of changes to the sync server.
        /// </summary>
        /// <param name="resolutionPolicy">Conflict resolution policy</param>
        /// <param name="sourceChanges">Full enumeration change batch</param>
        /// <param name="changeDataRetriever">Change data retriever</param>
        /// <param name="sessionStatistics">Sync session statistics</param>
        public void ProcessHashModeFullEnumerationChangeBatch(
            ConflictResolutionPolicy resolutionPolicy,
            FullEnumerationChangeBatch sourceChanges,
            HashModeCachedChangeDataRetriever changeDataRetriever,
            SyncSessionStatistics sessionStatistics)
        {
            // Hash mode only; the resolution policy and statistics are passed through unchanged.
            _instanceHashModeState.ProcessFullEnumerationChangeBatch(resolutionPolicy, sourceChanges, changeDataRetriever, sessionStatistics);            
        }

        /// <summary>
        /// Called by the client to send a processed batch of changes to the sync server.
        /// </summary>
        /// <param name="resolutionPolicy">Conflict resolution policy</param>
        /// <param name="sourceChanges">Full enumeration change batch</param>
        /// <param name="changeDataRetriever">Change data retriever</param>
        /// <param name="sessionStatistics">Sync session statistics</param>
        public void ProcessClassicFullEnumerationChangeBatch(
            Microsoft.Synchronization.ConflictResolutionPolicy resolutionPolicy,
            Microsoft.Synchronization.FullEnumerationChangeBatch sourceChanges,
            ClassicCachedChangeDataRetriever changeDataRetriever,
            Microsoft.Synchronization.SyncSessionStatistics sessionStatistics)
        {
            // Classic mode only; the resolution policy and statistics are passed through
            // unchanged.
            _instanceClassicState.ProcessFullEnumerationChangeBatch(resolutionPolicy, sourceChanges, changeDataRetriever, sessionStatistics);
        }

        #endregion

        #region GET SYNC BATCH PARAMETERS

        /// <summary>
        /// Called by the client to request a set of batch parameters.
        /// </summary>
        /// <param name="batchSize">Batch Size</param>
        /// <param name="knowledge">Sync Knowledge</param>
        public void GetHashModeSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            // Hash mode only; both out values come from the state object.
            _instanceHashModeState.GetSyncBatchParameters(out batchSize, out knowledge);
        }

        /// <summary>
        /// Called by the client to request a set of batch parameters.
        /// </summary>
        /// <param name="batchSize">Batch Size</param>
        /// <param name="knowledge">Sync Knowledge</param>
        public void GetClassicSyncBatchParameters(out uint batchSize, out Microsoft.Synchronization.SyncKnowledge knowledge)
        {
            // Classic mode only; both out values come from the state object.
            _instanceClassicState.GetSyncBatchParameters(out batchSize, out knowledge);
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Called by the client when they are finished with this class.
        /// </summary>
        public void Dispose()
        {
            // InternalDispose runs before the mode state is disposed, so base class cleanup
            // happens while the state object is still usable.
            InternalDispose();
            // The same assumption as in DisposeProvider holds here: the branch must match the one
            // taken in the constructor, or the null field is dereferenced.
            if (CommonConfig.EnableFileSyncHashMode())
            {
                _instanceHashModeState.Dispose();
            }
            else
            {
                _instanceClassicState.Dispose();
            }
        }

        #endregion

        #endregion        

        #region PROPERTIES

        /// <summary>
        /// Returns null instead of throwing when the service runs in hash mode, so callers must
        /// check for null.
        /// </summary>
        internal ClassicFileSyncServiceEventHandler ClassicEventHandler 
        {
            get
            {
                if (_instanceClassicState == null) { return null; }
                return _instanceClassicState.ClassicEventHandler;
            }
        }
        
        /// <summary>
        /// Returns null instead of throwing when the service runs in classic mode, so callers must
        /// check for null.
        /// </summary>
        internal HashModeFileSyncServiceEventHandler HashModeEventHandler
        {
            get
            {
                if (_instanceHashModeState == null) { return null; }
                return _instanceHashModeState.HashModeEventHandler;
            }
        }

        /// <summary>
        /// Null when the service runs in hash mode.
        /// </summary>
        internal DrareZaClassicState InstanceClassicState 
        { 
            get { return _instanceClassicState; }             
        }

        /// <summary>
        /// Null when the service runs in classic mode.
        /// </summary>
        internal DrareZaHashModeState InstanceHashModeState 
        { 
            get { return _instanceHashModeState; } 
        }

        #endregion
    }

    /// <summary>
    /// Schedule record with trigger type and interval kept as strings; ScheduleId and
    /// ParentScheduleId default to 0 and StartTime to DateTime.MinValue when not set.
    /// </summary>
    public class ScheduleData
    {
        private string triggerType;
        private string triggerInterval;
        private DateTime startTime;
        private long scheduleId;
        private long parentScheduleId;

        public string TriggerType
        {
            get { return triggerType; }
            set { triggerType = value; }
        }
        public string TriggerInterval
        {
            get { return triggerInterval; }
            set { triggerInterval = value; }
        }
        public long ScheduleId
        {
            get { return scheduleId; }
            set { scheduleId = value; }
        }
        public long ParentScheduleId
        {
            get { return parentScheduleId; }
            set { parentScheduleId = value; }
        }
        public DateTime StartTime
        {
            get { return startTime; }
            set { startTime = value; }
        }
    }

    
}
#pragma warning restore CS0432 // Ambiguity in IFileSyncService.CreateProviderForHashModeSyncSession only with "Compile with DNF" settings.
