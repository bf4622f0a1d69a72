/*
 * Acts as the server side of a hash-mode peer file sync. It builds a local file sync provider over
 * the remote folder path, runs change detection, and answers the client's session and batch calls.
 * ProcessChangeBatch resets the shared return data and queues InternalProcessChangeBatch on a
 * long-running task. The first queued batch builds a remote provider from the client's serialized
 * changes, plus a SyncOrchestrator and a foreground thread that runs Sync. Each batch then blocks
 * until the remote provider's ParentThread event is set, and the client polls GetSyncStatus for
 * the result. CreateProviderForSyncSession must run first, because it stores the profile, folders
 * and options that every later provider rebuild reads from the service.
 */
#region

using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Synchronization.Extended;
using Microsoft.Synchronization.Files.Extended;

#endregion

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// Keeps the per-service provider, orchestrator and retriever cache between the client's
    /// separate calls. The client-facing flags live on the shared ServiceSyncStatus and on the
    /// service object, not on this instance.
    /// </summary>
    public class DrareZaHashModeState : BaseDrareZaState
    {
        /// <summary>
        /// Null until CreateProviderInstance runs, and null again after DisposeProvider.
        /// CreateProviderForSyncSession, GetIdFormats and InternalProcessChangeBatch treat null as
        /// the signal to build a fresh provider.
        /// </summary>
        private HashModePeerServerLocalFileSyncProvider _internalFileSyncProvider;
        /// <summary>
        /// Created alongside the provider in CreateProviderForSyncSession and released by Dispose.
        /// </summary>
        private SyncCallbacks _syncCallbacks;
        private SyncSessionStatistics _statistics;
        /// <summary>
        /// A non-null orchestrator means a sync is already under way, so InternalProcessChangeBatch
        /// only feeds it new batches instead of building a new session.
        /// </summary>
        private SyncOrchestrator _syncAgent;
        /// <summary>
        /// Wraps the client's deserialized change batch; its InstanceState carries the ParentThread
        /// and SyncProgress events and the SyncComplete flag that coordinate the batch thread with
        /// the sync thread.
        /// </summary>
        private HashModePeerServerRemoteFileSyncProvider _remoteProvider;
        /// <summary>
        /// Written by Sync on the sync thread when Synchronize returns, and read only after
        /// AfterSyncThreadCompletedActions has joined that thread.
        /// </summary>
        private SyncOperationStatistics _operationStatistics;
        /// <summary>
        /// Must be set before CreateProviderInstance, because SetDelegatesToProvider tests its
        /// ExplicitDetectChanges bit to choose which remote callbacks to install.
        /// </summary>
        private FileSyncOptions _fileSyncOptions;

        /// <summary>
        /// Accumulates file data retrievers across batches keyed by SyncId, so that data from
        /// earlier batches stays reachable; AssignSourceStream fills it and Dispose empties it.
        /// </summary>
        private Dictionary<SyncId, HashModeFileDataRetriever>
            _fileDataRetrieverLookUp = new Dictionary<SyncId, HashModeFileDataRetriever>();

        /// <summary>
        /// Shared result object: ProcessChangeBatch replaces it, InternalProcessChangeBatch and the
        /// completion helpers fill it, and GetSyncStatus hands it back to the polling client.
        /// </summary>
        private HashModeProcessChangeBatchReturnData _sessionReturnData = null;
        private HashModeFileSyncServiceEventHandler _hashModeEventHandler;

        /// <summary>
        /// Static and declared with new, so it hides the base event and is shared by every
        /// instance; subscribers receive the remote server name, the event arguments and a
        /// timestamp.
        /// </summary>
        public static new event Action
            <string, SyncOrchestratorStateChangedEventArgs, DateTime> SyncOrchestratorStateChangedEvent;

        public static new event Action<string, SyncStagedProgressEventArgs, DateTime> SyncStagedProgressEvent;

        /// <summary>
        /// Any exception thrown by a subscriber is logged and swallowed, so a failing listener
        /// cannot abort the sync that raised the event. Subscribers later in the invocation list
        /// are skipped once one throws.
        /// </summary>
        internal void RaiseSyncOrchestratorStateChangedEvent(string remoteServerName,
            SyncOrchestratorStateChangedEventArgs args, DateTime time)
        {
            if (SyncOrchestratorStateChangedEvent != null) //If there are listeners
            {
                try
                {
                    SyncOrchestratorStateChangedEvent(remoteServerName, args, time);

                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine("Error in SyncOrchestratorStateChangedEvent().", ex);
                }
            }
        }

        /// <summary>
        /// Same pattern as RaiseSyncOrchestratorStateChangedEvent: an exception from a listener is
        /// logged and does not reach the sync code.
        /// </summary>
        internal void RaiseSyncStagedProgressEvent(string remoteServerName, SyncStagedProgressEventArgs args,
            DateTime time)
        {
            if (SyncStagedProgressEvent != null) //If there are listeners
            {
                try
                {
                    SyncStagedProgressEvent(remoteServerName, args, time);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine("Error in SyncStagedProgressEvent().", ex);
                }
            }
        }

        /// <summary>
        /// The event handler is bound to the owning service here, so the handlers attached during
        /// detection report through that service.
        /// </summary>
        internal DrareZaHashModeState(DrareZa service)
            : base(service)
        {
            _hashModeEventHandler = new HashModeFileSyncServiceEventHandler(service);
        }

        /// <summary>
        /// Can be called repeatedly; it does nothing once the field is null. Clearing the field
        /// makes the next GetIdFormats or InternalProcessChangeBatch build a new provider.
        /// </summary>
        internal void DisposeProvider()
        {
            DebugWriter.MarkMethodEntry("filesync", 3);
            if (_internalFileSyncProvider != null)
            {
                _internalFileSyncProvider.Dispose();
                _internalFileSyncProvider = null;
                DebugWriter.WriteLine("remfilesync", "Provider has been set to NULL now.");
            }

        }

        /// <summary>
        /// Requires an existing provider. The detection handlers are attached only for this run and
        /// removed in finally, so repeated calls never stack duplicate subscriptions.
        /// </summary>
        internal void ExecuteDetectChanges()
        {
            DebugWriter.WriteLine("filesync", "Going to: DetectChanges()");
            try
            {
                _internalFileSyncProvider.Provider.DetectedChanges += HashModeEventHandler.OnDetectedChanges;
                _internalFileSyncProvider.Provider.SkippedFileDetect += HashModeEventHandler.OnSkippedFileDetect;
                // The detecting-changes event fires before detection starts, so listeners see it
                // even if the detection task then throws.
                _service.RaiseDetectingChangesEvent(_service.GetRemoteServerName(), DateTime.UtcNow);
                _internalFileSyncProvider.RunDetectChangesTask();
            }
            finally
            {
                DebugWriter.WriteLine("filesync", "Completed: DetectChanges()");
                _internalFileSyncProvider.Provider.DetectedChanges -= HashModeEventHandler.OnDetectedChanges;
                _internalFileSyncProvider.Provider.SkippedFileDetect -= HashModeEventHandler.OnSkippedFileDetect;
            }

            // Runs only when detection returned normally; if RunDetectChangesTask throws, the
            // exception leaves after the finally block and nothing is saved.
            if (_service.DetectingChangeList != null)
            {
                _service.DetectingChangeList.Save(_service.SyncProfile.SyncID);
            }
        }

        /// <summary>
        /// Builds the provider and runs detection only when none exists yet; if a provider is
        /// already present, only the local and remote paths on the service change. Any failure is
        /// logged and rethrown to the caller.
        /// </summary>
        internal void CreateProviderForSyncSession(BasicSyncProfile syncParams, FolderToSync folderToSync,
            FileSyncOptions fileSyncOptions, string localFolderPath, string remoteFolderPath)
        {
            try
            {
                // Cleared first so that observers of the service see the creation as in progress
                // until the finally block.
                _service.SyncSessionProviderCreated = false;
                _service.LocalFolderPath = localFolderPath;
                _service.RemoteFolderPath = remoteFolderPath;
                if (_internalFileSyncProvider == null)
                {
                    // A fresh list for this detection run, which ExecuteDetectChanges saves under
                    // the profile's SyncID afterwards.
                    _service.DetectingChangeList = new FileSyncStatusInfoList(OperationType.DetectingChange,
                        DateTime.UtcNow);

                    DebugWriter.WriteLine("remfilesync",
                        string.Format("The file path is: {0}",
                            ReadSafe.GetString(remoteFolderPath)));

                    // The remote folder is created when missing, because the provider's file,
                    // metadata and staging paths are derived from it.
                    if (!Directory.Exists(remoteFolderPath))
                    {
                        Directory.CreateDirectory(remoteFolderPath);
                        DebugWriter.WriteLine("remfilesync",
                            string.Format("Created folder: {0}",
                                ReadSafe.GetString(remoteFolderPath)));
                    }
                    // Profile, meta path, folder and options are all stored before
                    // CreateProviderInstance, which reads every one of them from the service and
                    // from _fileSyncOptions.
                    _service.SyncProfile = syncParams;
                    _service.MetaFolderPath = FileSyncUtils.GetPathTypeFromFolderPath(remoteFolderPath,
                        syncParams, folderToSync, SyncPathType.MetaPath);
                    _syncCallbacks = new SyncCallbacks();
                    _statistics = new SyncSessionStatistics();
                    _service.FolderToSync = folderToSync;
                    _fileSyncOptions = fileSyncOptions;
                    CreateProviderInstance(_service.MetaFolderPath, _service.FolderToSync);
                    
                    ExecuteDetectChanges();
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex,"Log Policy");
                ConsoleWriter.WriteLine("CreateProviderForSyncSession() threw exception.", ex);
                throw ex;
            }
            finally
            {
                // Set in finally, so the flag turns true after a failure as well; it marks that
                // the attempt finished, not that a provider exists.
                _service.SyncSessionProviderCreated = true;
            }
        }

        /// <summary>
        /// Builds the provider on demand from the MetaFolderPath and FolderToSync already stored on
        /// the service. Any failure disposes the provider, so the next call starts from scratch.
        /// </summary>
        public SyncIdFormatGroup GetIdFormats()
        {
            try
            {
                if (_internalFileSyncProvider == null)
                {
                    CreateProviderInstance(_service.MetaFolderPath, _service.FolderToSync);
                }
                return (_internalFileSyncProvider.IdFormats);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine( ex, new object[] { this });
                ExceptionPolicy.HandleException(ex,"Log Policy");
                DisposeProvider();
                throw;
            }
        }

        /// <summary>
        /// The knowledge recovery bounds and changeApplierInfo are only logged; the provider
        /// session is opened with the given position and a context built from GetIdFormats.
        /// </summary>
        public void BeginSession(SyncProviderPosition position, SyncId forgottenKnowledgeRecoveryRangeLowerBound,
            SyncId forgottenKnowledgeRecoveryRangeUpperBound, Byte[] changeApplierInfo)
        {
            try
            {
                // The flags read as ended and not started while the provider session opens. The
                // finally block flips them to started whether or not BeginSession succeeded.
                ServiceSyncStatus.ServerSessionEnded = true;
                ServiceSyncStatus.ServerSessionStarted = false;
                _internalFileSyncProvider.BeginSession(position, new SyncSessionContext(GetIdFormats(), null));
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine( ex, new object[] { position, forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo });
                ExceptionPolicy.HandleException(ex,"Log Policy");
                DisposeProvider();
                throw;
            }
            finally
            {
                ServiceSyncStatus.ServerSessionStarted = true;
                ServiceSyncStatus.ServerSessionEnded = false;
            }
        }

        /// <summary>
        /// Closes the provider session when one exists, passing true as its second argument. The
        /// finally block marks the server session as ended even if EndSession threw.
        /// </summary>
        public void EndSession(SyncId forgottenKnowledgeRecoveryRangeLowerBound,
            SyncId forgottenKnowledgeRecoveryRangeUpperBound, Byte[] changeApplierInfo)
        {
            try
            {
                ServiceSyncStatus.ServerSessionEnded = false;
                if (_internalFileSyncProvider != null)
                {
                    _internalFileSyncProvider.EndSession(new SyncSessionContext(GetIdFormats(), null), true);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine( ex, new object[] { forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo });
                ExceptionPolicy.HandleException(ex,"Log Policy");
                DisposeProvider();
                throw;
            }
            finally
            {
                ServiceSyncStatus.ServerSessionEnded = true;
                ServiceSyncStatus.ServerSessionStarted = false;
            }
        }

        /// <summary>
        /// Has the same body as EndSession: the provider session is closed and the status flags end
        /// in the ended, not-started state.
        /// </summary>
        public void EndBiDirectionalSession(SyncId forgottenKnowledgeRecoveryRangeLowerBound,
            SyncId forgottenKnowledgeRecoveryRangeUpperBound, Byte[] changeApplierInfo)
        {
            try
            {
                ServiceSyncStatus.ServerSessionEnded = false;
                if (_internalFileSyncProvider != null)
                {
                    _internalFileSyncProvider.EndSession(new SyncSessionContext(GetIdFormats(), null), true);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine( ex, new object[] { forgottenKnowledgeRecoveryRangeLowerBound, forgottenKnowledgeRecoveryRangeUpperBound, changeApplierInfo });
                ExceptionPolicy.HandleException(ex,"Log Policy");
                DisposeProvider();
                throw;
            }
            finally
            {
                ServiceSyncStatus.ServerSessionEnded = true;
                ServiceSyncStatus.ServerSessionStarted = false;
            }
        }

        /// <summary>
        /// Asks the provider for up to BatchSize changes against the client's DestinationKnowledge
        /// and serializes the batch for transport. A retriever that is not a
        /// HashModeCachedChangeDataRetriever makes the cast throw, which goes through the catch and
        /// disposes the provider.
        /// </summary>
        public HashModeGetChangeBatchReturnData GetChangeBatch(HashModeGetChangeBatchData batchData)
        {
            try
            {
                object changeDataRetriever;
                return new HashModeGetChangeBatchReturnData
                {
                    ChangeBatch =
                        _internalFileSyncProvider
                            .GetChangeBatch(batchData.BatchSize, batchData.DestinationKnowledge,
                                out changeDataRetriever)
                            .Serialize(),
                    ChangeDataRetriever = (HashModeCachedChangeDataRetriever)changeDataRetriever
                };
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine( ex, new object[] { batchData });
                ExceptionPolicy.HandleException(ex,"Log Policy");
                DisposeProvider();
                throw;
            }
        }

        /// <summary>
        /// Wraps the provider's retriever in a cached retriever together with the batch, the remote
        /// folder path and a clone of the profile. If the retriever does not implement
        /// IChangeDataRetriever, the as cast passes null to that wrapper.
        /// </summary>
        public FullEnumerationChangeBatch GetFullEnumerationChangeBatch(uint batchSize, SyncId lowerEnumerationBound, 
            SyncKnowledge knowledgeForDataRetrieval, out HashModeCachedChangeDataRetriever changeDataRetriever)
        {
            try
            {
                object retriever;
                var batch = _internalFileSyncProvider.GetFullEnumerationChangeBatch(batchSize, lowerEnumerationBound, 
                    knowledgeForDataRetrieval, out retriever);

                changeDataRetriever = new HashModeCachedChangeDataRetriever(retriever as IChangeDataRetriever,
                    batch, _service.RemoteFolderPath, _service.SyncProfile.Clone(_service.SyncProfile.RequestState) as BasicSyncProfile);

                return batch;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine( ex, new object[] { batchSize, lowerEnumerationBound, knowledgeForDataRetrieval });
                ExceptionPolicy.HandleException(ex,"Log Policy");
                DisposeProvider();
                throw;
            }
        }

        /// <summary>
        /// Returns as soon as the work is queued; the client learns the outcome by polling
        /// GetSyncStatus. The catch only covers the abort and the queuing, since the queued
        /// InternalProcessChangeBatch handles its own exceptions.
        /// </summary>
        public void ProcessChangeBatch(HashModeProcessChangeBatchData procChangeBatchData)
        {
            try
            {
                DebugWriter.WriteLine("remfilesync", "Received ProcessChangeBatch() WCF call on server.");
                ServiceSyncStatus.CurrentlySyncingForClient = true;
                // Reset before queuing, so a poll that arrives before the task finishes sees
                // ProcessChangeBatchCompleted as false and no statistics.
                _sessionReturnData = new HashModeProcessChangeBatchReturnData
                {
                    InternalException = null,
                    SessionStatistics = null,
                    SkippedChangeList = null,
                    ProcessChangeBatchCompleted = false
                };
                // When the client asks to restart, the base class's AbortSyncThread runs before
                // the new batch is queued, so the new batch does not start on top of the old sync.
                if (procChangeBatchData.AbortSyncBeforeStartingNew)
                {
                    DebugWriter.WriteLine("remfilesync", "Request wants to abort current sync and start new");
                    AbortSyncThread();
                }
                // LongRunning suits InternalProcessChangeBatch, which can block on the
                // ParentThread event for the whole time a batch is being applied. The returned
                // task is never awaited.
                var task = Task.Factory.StartNew(() =>
                {
                  InternalProcessChangeBatch(procChangeBatchData);
                }, TaskCreationOptions.LongRunning);

                DebugWriter.WriteLine("remfilesync", ">>>>>>>>> Queued Sync() on server. <<<<<<<<<<<<");
            }
            catch (Exception ex)
            {
                ServiceSyncStatus.CurrentlySyncingForClient = false;
                ConsoleWriter.WriteLine( ex, new object[] { procChangeBatchData });
                ExceptionPolicy.HandleException(ex,"Log Policy");
                DisposeProvider();
                throw;
            }
        }

        /// <summary>
        /// Acts as the client's poll. The extra check catches a sync that finished only after
        /// InternalProcessChangeBatch returned: for example, the last batch returns with
        /// SyncComplete false, and a later poll sees it true. That poll joins the sync thread,
        /// fills fresh statistics and runs the completion actions. An exception stored in
        /// SyncException is rethrown from here to the caller.
        /// </summary>
        public HashModeProcessChangeBatchReturnData GetSyncStatus(HashModeProcessChangeBatchData procChangeBatchData)
        {
            if (!_service.SyncActuallyCompleted && _service.InternalProcessChangeBatchCompleted)
            {
                DebugWriter.WriteLine("remfilesync", "_syncActuallyCompleted == false && _internalProcessChangeBatchCompleted == true");

                // Completion is only acted on once the remote provider itself reports
                // SyncComplete; until then the poll just returns the current return data.
                if (_remoteProvider != null && _remoteProvider.InstanceState.SyncComplete)
                {
                    DebugWriter.WriteLine("remfilesync", "_remoteProvider != null && _remoteProvider.SyncComplete == true");
                    var sessionStatistics = new SyncSessionStatistics();
                    AfterSyncThreadCompletedActions(sessionStatistics);
                    SetSessionReturnData(sessionStatistics);
                    // AfterSyncThreadCompletedActions has just set this flag, so the completion
                    // actions run only for a sync this poll saw finish.
                    if (_service.SyncActuallyCompleted)
                    {
                        DebugWriter.WriteLine("remfilesync", "_syncActuallyCompleted == true");
                        PerformSyncCompletedActions(procChangeBatchData);
                    }
                }
            }
            return _sessionReturnData;
        }

        /// <summary>
        /// Passes the client's full-enumeration batch straight to the provider, with null as its
        /// fourth argument. Unlike most methods here, a failure is rethrown without disposing the
        /// provider.
        /// </summary>
        public void ProcessFullEnumerationChangeBatch(ConflictResolutionPolicy resolutionPolicy,
            FullEnumerationChangeBatch sourceChanges, HashModeCachedChangeDataRetriever changeDataRetriever, 
            SyncSessionStatistics sessionStatistics)
        {
            try
            {
                _internalFileSyncProvider.ProcessFullEnumerationChangeBatch(resolutionPolicy, sourceChanges, changeDataRetriever, 
                    null, sessionStatistics);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine( ex, new object[] { resolutionPolicy, sourceChanges, changeDataRetriever, sessionStatistics });
                ExceptionPolicy.HandleException(ex,"Log Policy");
                throw;
            }
        }

        /// <summary>
        /// On failure the out values are set to 1000 and null before the exception is rethrown, and
        /// the caller still receives the exception.
        /// </summary>
        public void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            try
            {
                _internalFileSyncProvider.GetSyncBatchParameters(out batchSize, out knowledge);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine( ex, new object[] { this });
                ExceptionPolicy.HandleException(ex,"Log Policy");
                batchSize = 1000;
                knowledge = null;
                ConsoleWriter.WriteLine(string.Format("OnError, batchSize={0}", batchSize), ex);
                throw;
            }
            finally
            {
                // RemoteProvider is null means this is a single master mode sync, so we will just end session here.
                if (_internalFileSyncProvider != null && _remoteProvider == null)
                {
                    // This runs in finally, so the single master session is ended even when
                    // GetSyncBatchParameters failed, as long as a provider exists.
                    _internalFileSyncProvider.EndSession(null, true);
                }
            }
        }

        /// <summary>
        /// Drops the orchestrator, callbacks and statistics and disposes every cached file data
        /// retriever. The provider itself is left to DisposeProvider.
        /// </summary>
        public void Dispose()
        {
            try
            {
                if (_syncAgent != null)
                {
                    _syncAgent = null;
                }
                _syncCallbacks = null;
                _statistics = null;

                // If one retriever's Dispose throws, the remaining ones are skipped and the lookup
                // is not cleared; the exception is logged and rethrown.
                foreach (var fileDataRetriever in _fileDataRetrieverLookUp.Values)
                {
                    fileDataRetriever.Dispose();
                }
                _fileDataRetrieverLookUp.Clear();
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                ExceptionPolicy.HandleException(ex,"Log Policy");
                throw;
            }
        }
        
        /// <summary>
        /// Derives the replica id from the id file in the meta folder and the knowledge file name
        /// from that id. Under a process-wide lock it refuses a knowledge file that another sync
        /// already holds, then builds the provider and registers the name as locked. Doing the
        /// check and the registration inside one lock stops two syncs from both passing the check.
        /// </summary>
        protected override void CreateProviderInstance(string metaDataPath, FolderToSync folderToSync)
        {
            var replicaId = Guid.Empty;

            try
            {
                replicaId = Jallavik.FileSync.Common.FileSyncUtils.GetReplicaId(
                      Path.Combine(metaDataPath,
                      KnowledgeFileHelper.GetIdFileName(_service.LocalFolderPath, _service.RemoteFolderPath,
                                      _service.SyncProfile)));

                lock (BaseDrareZa.FileSyncKnowledgeUsageSyncLock)
                {
                    _service.KnowledgeFileName = KnowledgeFileHelper.GetKnowledgeFileName(replicaId);

                    // The check is given this service's own lock guid along with the name; a true
                    // result aborts before any provider is built or any lock is added.
                    if (EwsMemoryState.ExistsInLockedFileSyncKnowledgeFileNames(_service.KnowledgeFileName, _service.KnowledgeFileNameLockGuid))
                    {
                        throw new TargetKnowledgeFileAlreadyLockedByAnotherSyncException(
                            string.Format("Knowledge File '{0}' is already locked by another file sync.",
                            _service.KnowledgeFileName));
                    }

                    // default(FileAttributes) is the empty flag set, so no files are excluded by
                    // attribute, only by the profile's name and subdirectory rules.
                    var fileSyncScopeFilter =
                        new FileSyncScopeFilter(_service.SyncProfile.ScopeFilter.FileNameExcludes,
                            _service.SyncProfile.ScopeFilter.SubdirectoryExcludes, default(FileAttributes),
                            _service.SyncProfile.ScopeFilter.FileNameIncludes);

                    // The metadata, file and staging paths are each derived from RemoteFolderPath,
                    // the profile and the folder, using the matching SyncPathType.
                    _internalFileSyncProvider = new HashModePeerServerLocalFileSyncProvider(replicaId,
                        _service.RemoteFolderPath, fileSyncScopeFilter, _fileSyncOptions,
                        FileSyncUtils.GetPathTypeFromFolderPath(_service.RemoteFolderPath,
                            _service.SyncProfile, folderToSync, SyncPathType.MetaPath),
                        _service.KnowledgeFileName,
                        FileSyncUtils.GetPathTypeFromFolderPath(_service.RemoteFolderPath,
                            _service.SyncProfile, folderToSync, SyncPathType.FilePath),
                        FileSyncUtils.GetPathTypeFromFolderPath(_service.RemoteFolderPath,
                            _service.SyncProfile, folderToSync, SyncPathType.StagingPath),
                        _service.SyncProfile, false);

                    // Delegates can only be installed once the provider exists, and they must be
                    // in place before detection or synchronization calls back through them.
                    SetDelegatesToProvider();
                    _internalFileSyncProvider.Provider.PreviewMode = _service.SyncProfile.PreviewMode;
                    // In preview mode the ApplyingChange handler is attached here;
                    // InternalProcessChangeBatch later removes and re-adds it so it ends up
                    // attached only once.
                    if (_service.SyncProfile.PreviewMode)
                    {
                        _internalFileSyncProvider.Provider.ApplyingChange += _service.HashModeEventHandler.OnApplyingChange;
                    }

                    // The guid is generated once and kept on the service, so every provider
                    // rebuilt by the same service registers its lock under the same guid.
                    if (_service.KnowledgeFileNameLockGuid == Guid.Empty)
                    {
                        _service.KnowledgeFileNameLockGuid = Guid.NewGuid();
                    }

                    EwsMemoryState.AddToLockedFileSyncKnowledgeFileNames(_service.KnowledgeFileName, _service.KnowledgeFileNameLockGuid);   
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine( ex, new object[] { metaDataPath });
                ExceptionPolicy.HandleException(ex,"Log Policy");
                throw;
            }
        }

        /// <summary>
        /// Builds the callbacks the provider uses to reach the peer. Each callback packs its
        /// arguments into an object array, sends them under a named action through a new
        /// SiteCommunicationService, and deserializes the typed result. Only one pair is created,
        /// hash codes or file attributes, and the other pair is passed to the provider as null.
        /// </summary>
        protected override void SetDelegatesToProvider()
        {
            Func<List<FileHashCode>, ActionResult<FileHashCode>> remoteHashCodeRetrieverFunction = null;
            Func<List<SyncedFileAttributes>, ActionResult<SyncedFileAttributes>> remoteFileAttributesRetrieverFunction =
                null;
            Action<List<string>, List<FileHashCode>, List<string>> setHashCodesForRemoteFilesAction = null;
            Action<List<string>, List<SyncedFileAttributes>, List<string>> setFileAttributesForRemoteFilesAction = null;
            Func<String, ActionResultBoolean> isRemotePathFolder = null;
            Func<BaseFileDataRetriever, Stream> getRemoteFileStream = null;

            // The mask isolates a single bit, so options that combine ExplicitDetectChanges with
            // other flags still pick the hash-code callbacks.
            if ((_fileSyncOptions & FileSyncOptions.ExplicitDetectChanges) ==
                FileSyncOptions.ExplicitDetectChanges)
            {
                remoteHashCodeRetrieverFunction = hashCodes =>
                    BinaryObjectSerializer<ActionResult<FileHashCode>>.Deserialize(
                        new SiteCommunicationService().ExecuteActionOnPeerService("GetHashCodesForFileSync",
                            BinaryObjectSerializer<object>.Serialize(new object[] { hashCodes })));

                // The arguments travel as one object array in a fixed order: temporary names, hash
                // codes, then the real full file names.
                setHashCodesForRemoteFilesAction = (tempFileFullNames, hashCodes, realFullFileNames) =>
                    BinaryObjectSerializer<ActionResultBoolean>.Deserialize(
                        new SiteCommunicationService().ExecuteActionOnPeerService

                            ("SetHashCodesForRemoteFiles",
                                BinaryObjectSerializer<object>.Serialize

                                    (new object[] { tempFileFullNames, hashCodes, realFullFileNames })));
            }
            else
            {
                remoteFileAttributesRetrieverFunction = fileAttributes =>
                    BinaryObjectSerializer<ActionResult<SyncedFileAttributes>>.Deserialize(
                        new SiteCommunicationService().ExecuteActionOnPeerService("GetFileAttributesForFileSync",
                            BinaryObjectSerializer<object>.Serialize(new object[] { fileAttributes })));

                setFileAttributesForRemoteFilesAction =
                    (tempFileFullNames, fileAttributes, realFullFileNames) =>
                        BinaryObjectSerializer<ActionResultBoolean>.Deserialize(
                            new SiteCommunicationService().ExecuteActionOnPeerService
                                ("SetFileAttributesForRemoteFilesAction",
                                    BinaryObjectSerializer<object>.Serialize
                                        (new object[] { tempFileFullNames, fileAttributes, realFullFileNames })));
            }

            // This folder check is installed in both modes, unlike the hash-code and attribute
            // callbacks.
            isRemotePathFolder = fullPath =>
                BinaryObjectSerializer<ActionResultBoolean>.Deserialize(
                    new SiteCommunicationService().ExecuteActionOnPeerService("IsRemotePathFolder",
                        BinaryObjectSerializer<object>.Serialize(new object[] { fullPath })));

            _internalFileSyncProvider.InstanceState.RemoteHashCodeRetrieverFunction = remoteHashCodeRetrieverFunction;
            _internalFileSyncProvider.InstanceState.RemoteFileAttributesRetrieverFunction =
                remoteFileAttributesRetrieverFunction;
            _internalFileSyncProvider.InstanceState.SetHashCodesForRemoteFilesAction =
                setHashCodesForRemoteFilesAction;
            _internalFileSyncProvider.InstanceState.SetFileAttributesForRemoteFilesAction =
                setFileAttributesForRemoteFilesAction;
            _internalFileSyncProvider.InstanceState.IsRemotePathFolder = isRemotePathFolder;

            _internalFileSyncProvider.GetRemoteFileStream = getRemoteFileStream;
        }

        /// <summary>
        /// Cancels only while the orchestrator is uploading, downloading or doing both. In any
        /// other state, or with no orchestrator, nothing is cancelled and false tells the caller
        /// that no cancel was issued.
        /// </summary>
        protected override bool CancelSyncAgent()
        {
            var syncAgentCancelCalled = false;
            if (_syncAgent != null)
            {
                DebugWriter.WriteLine("remfilesync", "Calling _syncAgent.Cancel().");
                if (_syncAgent.State == SyncOrchestratorState.Uploading ||
                                _syncAgent.State == SyncOrchestratorState.Downloading
                                || _syncAgent.State == SyncOrchestratorState.UploadingAndDownloading)
                {
                    _syncAgent.Cancel();
                    syncAgentCancelCalled = true;
                }
            }
            return syncAgentCancelCalled;
        }

        /// <summary>
        /// The service-level lock serializes queued batches, so two ProcessChangeBatch calls cannot
        /// feed the orchestrator at the same time. Every outcome ends in the finally block, which
        /// removes handlers, may complete the sync, and finally marks the batch as done for
        /// GetSyncStatus.
        /// </summary>
        protected void InternalProcessChangeBatch(object stateInfo)
        {
            lock (_service.InternalProcessChangeBatchSyncLock)
            {
                DebugWriter.WriteLine("remfilesync", string.Format("ProcessChangeBatchData has hashcode: {0}.", stateInfo.GetHashCode()));
                _service.SyncActuallyCompleted = false;
                _service.InternalProcessChangeBatchCompleted = false;
                ServiceSyncStatus.CurrentlySyncingForClient = true;
                var procChangeBatchData = stateInfo as HashModeProcessChangeBatchData;
                try
                {
                    // The streams for this batch are loaded and merged with earlier ones before
                    // the provider or orchestrator sees the retriever.
                    AssignSourceStream(procChangeBatchData.ChangeDataRetriever);
                    DebugWriter.WriteLine("remfilesync", "Completed AssignSourceStream()");
                    var resolutionPolicy = procChangeBatchData.ResolutionPolicy;
                    var sourceChanges = procChangeBatchData.SourceChanges;
                    var changeDataRetriever = procChangeBatchData.ChangeDataRetriever;
                    var sessionStatistics = new SyncSessionStatistics();

                    if (_syncAgent == null) // We must create the sync agent as it does not exist yet.
                    {
                        // The provider can be null here after a DisposeProvider triggered by an
                        // earlier failure; it is then rebuilt and detection is run again.
                        if (_internalFileSyncProvider == null)
                        {
                            DebugWriter.WriteLine("remfilesync", "_internalFileSyncProvider is NULL and will be created new.");
                            CreateProviderInstance(_service.MetaFolderPath, _service.FolderToSync);
                            ExecuteDetectChanges();
                        }
                        else
                        {
                            DebugWriter.WriteLine("remfilesync",
                                "_internalFileSyncProvider is NOT NULL and will be reused.");
                        }

                        // The client's serialized batch is decoded with the same IdFormats as the
                        // local provider, so the ids on both sides use one format.
                        _remoteProvider = new HashModePeerServerRemoteFileSyncProvider(_internalFileSyncProvider.IdFormats, 
                            ChangeBatch.Deserialize(_internalFileSyncProvider.IdFormats, sourceChanges),
                            changeDataRetriever);

                        _syncAgent = new SyncOrchestrator();
                        _syncAgent.SessionProgress += _service.HashModeEventHandler.SyncAgent_SessionProgress;
                        _syncAgent.StateChanged += _service.HashModeEventHandler.SyncAgent_StateChanged;

                        // sychronization conflict rules
                        _remoteProvider.Configuration.ConflictResolutionPolicy = ConflictResolutionPolicy.ApplicationDefined;
                        // With both providers set to ApplicationDefined, every conflict is routed
                        // to the OnItemConflicting handlers attached just below.
                        _internalFileSyncProvider.Configuration.ConflictResolutionPolicy = ConflictResolutionPolicy.ApplicationDefined;


                        _internalFileSyncProvider.DestinationCallbacks.ItemConflicting += _service.HashModeEventHandler.OnItemConflicting;
                        _remoteProvider.DestinationCallbacks.ItemConflicting += _service.HashModeEventHandler.OnItemConflicting;

                        // Each new orchestrator starts with empty status lists, so counts from an
                        // earlier sync do not leak into this one.
                        _service.ApplyingChangeList = new FileSyncStatusInfoList(OperationType.ApplyingChange,
                            DateTime.UtcNow);
                        _service.SkippedChangeList = new FileSyncStatusInfoList(OperationType.SkippedChange,
                            DateTime.UtcNow);
                        _service.AppliedChangeList = new FileSyncStatusInfoList(OperationType.ChangeApplied,
                            DateTime.UtcNow);
                        _service.DetectedChangeList = new FileSyncStatusInfoList(OperationType.DetectedChange,
                            DateTime.UtcNow);
                        _service.DetectingChangeList = new FileSyncStatusInfoList(OperationType.DetectingChange,
                            DateTime.UtcNow);

                        // The local provider is the server's own, so the download phase applies
                        // the client's changes here; the statistics later read the download
                        // counters for that reason.
                        _syncAgent.Direction = SyncDirectionOrder.DownloadAndUpload;
                        _syncAgent.LocalProvider = _internalFileSyncProvider;
                        _syncAgent.RemoteProvider = _remoteProvider;

                        HashModeFileSyncProcessChangeBatchHelper.CreateProviderEventHandlers(_internalFileSyncProvider, _service);
                        // Removing the handler before adding it guards against a second
                        // subscription when CreateProviderInstance already attached it; removing a
                        // handler that is not attached has no effect.
                        if (_service.SyncProfile.PreviewMode)
                        {
                            _internalFileSyncProvider.Provider.ApplyingChange -= _service.HashModeEventHandler.OnApplyingChange;
                            _internalFileSyncProvider.Provider.ApplyingChange += _service.HashModeEventHandler.OnApplyingChange;
                        }
                        _internalFileSyncProvider.Provider.PreviewMode = _service.SyncProfile.PreviewMode;
                
                        // A foreground thread, so the process does not end mid-sync; Synchronize
                        // runs on it for the whole session while batches keep arriving.
                        _service.SyncThread = new Thread(Sync) { IsBackground = false, Priority = ThreadPriority.Lowest };
                        _service.SyncThread.Start();
                        DebugWriter.WriteLine("remfilesync", "Initiated Sync() method thread.");

                        // Blocks this batch until the remote provider sets ParentThread. Sync's
                        // catch also sets that event, so a failing Synchronize does not leave this
                        // wait hanging.
                        _remoteProvider.InstanceState.ParentThread.WaitOne();
                    }
                    else
                    {
                        DebugWriter.WriteLine("remfilesync", "_syncAgent is NOT NULL");
                        // For a later batch, the new source changes are swapped into the running
                        // remote provider and SyncProgress releases the waiting orchestrator, then
                        // this thread waits again.
                        if (_remoteProvider != null)
                        {
                            DebugWriter.WriteLine("remfilesync", "Refreshing source changes.");
                            _remoteProvider.RefreshSourceChanges(ChangeBatch.Deserialize(_internalFileSyncProvider.IdFormats, 
                                sourceChanges), changeDataRetriever);

                            DebugWriter.WriteLine("remfilesync", "Set sync progress.");
                            _remoteProvider.InstanceState.SyncProgress.Set();
                            DebugWriter.WriteLine("remfilesync", "Waiting on parent thread.");
                            _remoteProvider.InstanceState.ParentThread.WaitOne();
                        }
                        else
                        {
                            // Nothing is refreshed in this case; AfterSyncThreadCompletedActions
                            // below also finds no remote provider and only logs.
                            DebugWriter.WriteLine("remfilesync", "The _remoteProvider is NULL");
                        }
                    }

                    // Reached once the remote provider has released this thread; whether the whole
                    // sync is done is decided from SyncComplete inside.
                    AfterSyncThreadCompletedActions(sessionStatistics);
                    SetSessionReturnData(sessionStatistics);

                }
                catch (Exception ex)
                {
                    // Failures are handed to the helper together with the current return data and
                    // every live sync object.
                    HashModeFileSyncProcessChangeBatchHelper.HandleInternalProcessChangeBatchException(ex, _sessionReturnData,
                        _internalFileSyncProvider, _remoteProvider, _syncAgent, _service.SyncProfile, _service);
                }
                finally
                {
                    // Handlers are removed after every batch, whether it succeeded or failed;
                    // ProcessChangeBatchCompleted is set last, so a poll sees completion only
                    // after the completion actions have run.
                    HashModeFileSyncProcessChangeBatchHelper.RemoveEventHandlersAfterInternalProcessChangeBatch(_syncAgent, _internalFileSyncProvider,
                        _remoteProvider, _service.SyncProfile, _service);

                    if (_service.SyncActuallyCompleted)
                    {
                        PerformSyncCompletedActions(procChangeBatchData);
                    }
                    _sessionReturnData.ProcessChangeBatchCompleted = true;
                    _service.InternalProcessChangeBatchCompleted = true;
                }
            }
        }

        /// <summary>
        /// Returns at once when the incoming cache is empty. Otherwise it loads the file streams
        /// and then merges in both directions, and an entry already present on either side keeps
        /// its value. For example, with A in the lookup and B in the incoming cache, the cache
        /// gains A, the lookup gains B, and both then hold A and B.
        /// </summary>
        protected void AssignSourceStream(HashModeCachedChangeDataRetriever cachedChangeDataRetriever)
        {
            DebugWriter.MarkMethodEntry("remfilesync");

            if (cachedChangeDataRetriever.CacheData.Values == null ||
                cachedChangeDataRetriever.CacheData.Values.Count == 0)
            {
                DebugWriter.WriteLine("remfilesync",
                    "cachedChangeDataRetriever.CacheData.Values.Count is NULL or EMPTY.");
                return;
            }

            DebugWriter.WriteLine("remfilesync",
                string.Format("cachedChangeDataRetriever.CacheData.Values.Count is NOT NULL or EMPTY. It has {0} values.",
                    cachedChangeDataRetriever.CacheData.Values.Count));

            // Streams are loaded before the merge, so the retrievers copied into the lookup
            // already carry their data.
            ParallelFileStreamLoader.LoadHashModeFileStreams(cachedChangeDataRetriever);

            foreach (var syncId in _fileDataRetrieverLookUp.Keys)
            {
                if (!cachedChangeDataRetriever.CacheData.ContainsKey(syncId))
                {
                    cachedChangeDataRetriever.CacheData.Add(syncId, _fileDataRetrieverLookUp[syncId]);
                }
            }
            foreach (var syncId in cachedChangeDataRetriever.CacheData.Keys)
            {
                if (!_fileDataRetrieverLookUp.ContainsKey(syncId))
                {
                    _fileDataRetrieverLookUp.Add(syncId, cachedChangeDataRetriever.CacheData[syncId]);
                }
            }
            DebugWriter.MarkMethodCompletion("remfilesync");
        }

        /// <summary>
        /// Runs on SyncThread and blocks in Synchronize across all batches of the session. On
        /// failure it releases the batch thread waiting on ParentThread and stores the exception in
        /// SyncException, which AfterSyncThreadCompletedActions rethrows.
        /// </summary>
        protected void Sync()
        {
            try
            {
                _service.RaiseSyncStartedEvent(_service.GetRemoteServerName(), DateTime.UtcNow);
                DebugWriter.WriteLine("remfilesync", "******************* Initiated _syncAgent.Synchronize(). *******************");
                // This flag is cleared only by PerformSyncCompletedActions, not when Synchronize
                // throws.
                ServiceSyncStatus.SyncOrchestratorSyncInProgress = true;
                _operationStatistics = _syncAgent.Synchronize();
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine("Sync() threw error: " + ex, 1);
                ExceptionPolicy.HandleException(ex,"Log Policy");
                if (_remoteProvider != null && _remoteProvider.InstanceState.ParentThread != null)
                {
                    _remoteProvider.InstanceState.ParentThread.Set();
                }
                _service.SyncException = ex;
            }
        }

        /// <summary>
        /// When the remote provider reports SyncComplete, it waits for the sync thread, rethrows
        /// any stored exception, copies the download counts and marks the sync as completed.
        /// Otherwise it records the current session's ChangeApplierInfo and leaves the sync marked
        /// incomplete, so the client can send the next batch.
        /// </summary>
        protected void AfterSyncThreadCompletedActions(SyncSessionStatistics sessionStatistics)
        {
            if (_remoteProvider != null)
            {
                if (_remoteProvider.InstanceState.SyncComplete)
                {
                    // The Stopped bit is clear while the thread is still running, so Join waits
                    // for Synchronize to return before _operationStatistics is read.
                    if (_service.SyncThread != null && ((_service.SyncThread.ThreadState & ThreadState.Stopped) == 0))
                    {
                        _service.SyncThread.Join();
                        DebugWriter.WriteLine("remfilesync",
                            "********** Joined with Sync Thread. Sync is effectively complete. **********");
                    }

                    if (_service.SyncException != null)
                    {
                        ConsoleWriter.WriteLine(_service.SyncException, new object[] { sessionStatistics });
                        throw _service.SyncException;
                    }
                    if (_operationStatistics != null)
                    {
                        DebugWriter.WriteLine("remfilesync",
                            string.Format("The Operation Statistics are: {0}.",
                                StateExtractor.GetPropertyValues(_operationStatistics)));
                        // Only the download counters are reported, since the download phase
                        // applies the client's changes to the local provider.
                        sessionStatistics.ChangesApplied = (uint)_operationStatistics.DownloadChangesApplied;
                        sessionStatistics.ChangesFailed = (uint)_operationStatistics.DownloadChangesFailed;
                    }
                    else
                    {
                        DebugWriter.WriteLine("remfilesync", "The _operationStatistics is NULL");
                    }
                    _sessionReturnData.ChangeApplierInfo = _internalFileSyncProvider.InstanceState.ChangeApplierInfo;
                    _service.SyncActuallyCompleted = true;
                }
                else
                {
                    // While the sync is still running, the applier info comes from the live
                    // session instead of the final InstanceState copy.
                    _sessionReturnData.ChangeApplierInfo = _internalFileSyncProvider.Session.ChangeApplierInfo;
                    DebugWriter.WriteLine("remfilesync",
                        "++++++++++ The sync is not complete on the _remoteProvider. ++++++++++");
                    _service.SyncActuallyCompleted = false;
                }
            }
            else
            {
                DebugWriter.WriteLine("remfilesync", "The _remoteProvider is NULL");
            }
        }

        /// <summary>
        /// Statistics are stored even when null. The skipped list is serialized only when it has
        /// entries; otherwise the field keeps the null set when ProcessChangeBatch reset the return
        /// data.
        /// </summary>
        protected void SetSessionReturnData(SyncSessionStatistics sessionStatistics)
        {
            if (sessionStatistics != null)
            {
                DebugWriter.WriteLine("remfilesync",
                    string.Format("The Session Statistics are: {0}.", StateExtractor.GetPropertyValues(sessionStatistics)));
            }
            else
            {
                DebugWriter.WriteLine("remfilesync", "The sessionStatistics are NULL");
            }
            _sessionReturnData.SessionStatistics = sessionStatistics;
            if (_service.SkippedChangeList != null && _service.SkippedChangeList.Count > 0)
            {
                var skippedList = new List<FileSyncStatusInfo>();
                // The entries are copied into a plain List so that the serializer receives the
                // type it is declared for.
                skippedList.AddRange(_service.SkippedChangeList.ToArray());
                _sessionReturnData.SkippedChangeList =
                                BinaryObjectSerializer<List<FileSyncStatusInfo>>.Serialize(skippedList);
            }
        }

        /// <summary>
        /// Clears the in-progress flags, raises the finished event, and hands every sync object to
        /// the helper for disposal. It is reached from InternalProcessChangeBatch's finally block,
        /// or from GetSyncStatus right after that poll marked the sync as completed.
        /// </summary>
        protected void PerformSyncCompletedActions(HashModeProcessChangeBatchData procChangeBatchData)
        {
            ServiceSyncStatus.SyncOrchestratorSyncInProgress = false;
            ServiceSyncStatus.CurrentlySyncingForClient = false;
            _service.RaiseSyncFinishedEvent(_service.GetRemoteServerName(), DateTime.UtcNow);
            DebugWriter.WriteLine("remfilesync", "******************* Finished _syncAgent.Synchronize(). *******************");
            HashModeFileSyncProcessChangeBatchHelper.DisposeObjectsAfterLastInternalProcessChangeBatchCall(procChangeBatchData, _syncAgent, _internalFileSyncProvider,
                _remoteProvider, _service.SyncProfile, _service);
        }

        /// <summary>
        /// Exposes the handler created in the constructor; ExecuteDetectChanges attaches its
        /// detection handlers through this property.
        /// </summary>
        internal HashModeFileSyncServiceEventHandler HashModeEventHandler
        {
            get { return _hashModeEventHandler; }
        }
    }
}
