/*
 * Wraps a local FileSyncProvider as the knowledge sync provider that a SyncOrchestrator drives.
 * Each session, batch and parameter call is forwarded to the inner provider, with start and end
 * events raised around it, failures logged and file events counted. SetUp builds the inner
 * provider with a per-replica knowledge file and records that file in a shared lock registry,
 * which Dispose clears again. Before the first session the local folder is scanned for changes
 * once. Outgoing batches have their change data retriever wrapped in a hash-mode cached retriever.
 * For incoming batches, the cached per-file retrievers are merged into a lookup kept across
 * batches and given the remote hash, attribute and stream delegates before the inner provider
 * applies them.
 */
using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Synchronization.Extended;
using Microsoft.Synchronization.Files.Extended;
using System.Threading;
using System.IO;

namespace Jallavik.FileSync.Framework
{
    public sealed class HashModeInitiatingServerLocalFileSyncProvider : KnowledgeSyncProvider, IDisposable
    {
        #region Members
        /// <summary>
        /// Remote stream source for file data. SetDelegates hands it to every cached file retriever
        /// just before a batch is applied, so those retrievers only get it if it is assigned before
        /// ProcessChangeBatch.
        /// </summary>
        [NonSerialized]
        public Func<BaseFileDataRetriever, Stream> GetRemoteFileStream;
        /// <summary>
        /// Per-instance bookkeeping: root path, sync profile, knowledge file name and lock guid,
        /// initialization flags, recorded preview changes and the remote delegates that are copied
        /// onto retrievers.
        /// </summary>
        private InitiatingServerLocalFileSyncProviderState _instanceState = new InitiatingServerLocalFileSyncProviderState();
        /// <summary>
        /// Created by the constructor or by SetUp, which replaces it. It stays null with the
        /// parameterless constructor until SetUp runs, and is null again after Dispose.
        /// </summary>
        private FileSyncProvider _internalProvider;
        /// <summary>
        /// Gets one entry for each incoming batch that was applied without an exception, in arrival
        /// order.
        /// </summary>
        private List<SyncSessionStatistics> _sessionStatistics = new List<SyncSessionStatistics>();
        /// <summary>
        /// Null until SetUp runs. Keyed by sync id, it collects every cached file retriever seen
        /// across batches so later batches can reuse them and Dispose can dispose them all.
        /// </summary>
        private Dictionary<SyncId, HashModeFileDataRetriever> _fileDataRetrieverLookUp = null;
        #endregion

        #region Constructor
        /// <summary>
        /// Builds an inner provider with default metadata locations. Unlike SetUp, it does not
        /// record the knowledge file lock or create the retriever lookup, so ProcessChangeBatch
        /// needs SetUp to have run first.
        /// </summary>
        public HashModeInitiatingServerLocalFileSyncProvider(Guid replicaId, string rootDirectoryPath, bool previewMode = false)
        {
            // The true/false pair brackets the work, and the finally makes sure the closing event
            // is raised even if provider creation throws.
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, true);
            try
            {
                _instanceState.RootDirectoryPath = rootDirectoryPath;
                _internalProvider = new FileSyncProvider(replicaId, rootDirectoryPath);
                _internalProvider.PreviewMode = previewMode;
                // In preview mode, OnApplyingChange records each change the inner provider is
                // about to apply into the instance state.
                if (previewMode)
                {
                    AttachPreviewEvents();
                }
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Leaves the inner provider null, so SetUp has to be called before the instance can take
        /// part in a session.
        /// </summary>
        public HashModeInitiatingServerLocalFileSyncProvider()
        {
        }

        #endregion

        #region SetUp

        /// <summary>
        /// SetUp method that uses fileSyncOptions to do FileSyncProvider.
        /// </summary>
        /// <param name="replicaId">Replica Id of this instance of the driver for the local provider.</param>
        /// <param name="rootDirectoryPath">Root directory of the replica.</param>
        /// <param name="scopeFilter">Filter to apply to this provider instance. If no filter is applied, leave null.</param>
        /// <param name="fileSyncOptions">Options that specify the way the file system told by the replicaId and rootDirectoryPath will be enumerated.</param>
        /// <param name="syncParams">sync params</param>
        public void SetUp(Guid replicaId, string rootDirectoryPath, FileSyncScopeFilter scopeFilter,
                  FileSyncOptions fileSyncOptions, ISyncProfile syncParams, FolderToSync folderToSync)
        {
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, true);
            try
            {
                _instanceState.SyncProfile = syncParams;
                _instanceState.RootDirectoryPath = rootDirectoryPath;
                DebugWriter.WriteLine("filesync", "*****************************************************************************", 1, 78);
                DebugWriter.WriteLine("filesync", String.Format("Creating FileSyncProvider with parameters: replicaId={0}, rootDirectoryPath={1}, scopeFilter={2}, fileSyncOptions={3}",
                    ReadSafe.GetString(replicaId), ReadSafe.GetString(rootDirectoryPath), ReadSafe.GetString(scopeFilter), ReadSafe.GetString(fileSyncOptions)), 1, 79);
                DebugWriter.WriteLine("filesync", "*****************************************************************************", 1, 84);

                // The static lock makes the check and the later registration of the knowledge file
                // name one step across instances, so two setups in this process cannot both pass
                // the check for the same name.
                lock (InitiatingServerLocalFileSyncProviderState.FileSyncKnowledgeUsageSyncLock)
                {
                    // The knowledge file name is computed from the replica id.
                    _instanceState.KnowledgeFileName = KnowledgeFileHelper.GetKnowledgeFileName(replicaId);
                    // If the registry reports the file as locked for this name and lock guid,
                    // setup stops here. The exception passes through the catch below, which logs
                    // it and rethrows it.
                    if (EwsMemoryState.ExistsInLockedFileSyncKnowledgeFileNames(_instanceState.KnowledgeFileName, _instanceState.KnowledgeFileNameLockGuid))
                    {
                        throw new TargetKnowledgeFileAlreadyLockedByAnotherSyncException("Knowledge File '" + _instanceState.KnowledgeFileName + "' is already locked by another file sync.");
                    }
                    // The metadata, tombstone and temp-file directories are each resolved by
                    // FileSyncUtils from the root path, profile and folder, and the knowledge file
                    // name chosen above is passed alongside them.
                    _internalProvider = new FileSyncProvider(replicaId, rootDirectoryPath,
                        scopeFilter, fileSyncOptions, FileSyncUtils.GetPathTypeFromFolderPath(rootDirectoryPath, syncParams, folderToSync, SyncPathType.Metadata), _instanceState.KnowledgeFileName,
                        FileSyncUtils.GetPathTypeFromFolderPath(rootDirectoryPath, syncParams, folderToSync, SyncPathType.ReplicaTombstone), FileSyncUtils.GetPathTypeFromFolderPath(rootDirectoryPath, syncParams, folderToSync, SyncPathType.FileTempDir));
                    // Here preview mode comes from the sync profile, not from a parameter.
                    _internalProvider.PreviewMode = syncParams.PreviewMode;
                    if (syncParams.PreviewMode)
                    {
                        AttachPreviewEvents();
                    }
                    // A fresh, empty lookup is created on every SetUp.
                    _fileDataRetrieverLookUp = new Dictionary<SyncId, HashModeFileDataRetriever>();
                    // The lock guid is generated only once per instance, so repeated SetUp calls
                    // register the file under the same guid.
                    if (_instanceState.KnowledgeFileNameLockGuid == Guid.Empty)
                    {
                        _instanceState.KnowledgeFileNameLockGuid = Guid.NewGuid();
                    }
                    // Registered last, after the provider is built. Dispose removes this entry
                    // again.
                    EwsMemoryState.AddToLockedFileSyncKnowledgeFileNames(_instanceState.KnowledgeFileName, _instanceState.KnowledgeFileNameLockGuid);
                }
            }
            catch (Exception ex)
            {
                // Removes any registry entry for this name and guid so a failed setup does not
                // leave the knowledge file marked as locked. The exception is then rethrown to the
                // caller.
                EwsMemoryState.RemoveFromLockedFileSyncKnowledgeFileNames(_instanceState.KnowledgeFileName, _instanceState.KnowledgeFileNameLockGuid);
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, false);
            }
        } 
        #endregion

        #region Properties

        public InitiatingServerLocalFileSyncProviderState InstanceState
        {
            get
            {
                return this._instanceState;
            }
        }

        /// <summary>
        /// Returns the live list rather than a snapshot, so callers also see entries that later
        /// batches add.
        /// </summary>
        public List<SyncSessionStatistics> SessionStatistics
        {
            get
            {
                return this._sessionStatistics;
            }
        }

        public FileSyncProvider Provider
        {
            get
            {
                return _internalProvider;
            }
        }
        #endregion

        #region Preview Methods

        /// <summary>
        /// Subscribes OnApplyingChange only when a provider exists and is in preview mode.
        /// DetachPreviewEvents checks the same two conditions, so the pair stays balanced as long
        /// as PreviewMode does not change in between.
        /// </summary>
        private void AttachPreviewEvents()
        {
            if (_internalProvider != null)
            {
                if (_internalProvider.PreviewMode)
                {
                    _internalProvider.ApplyingChange += OnApplyingChange;
                }
            }
        }

        private void DetachPreviewEvents()
        {
            if (_internalProvider != null)
            {
                if (_internalProvider.PreviewMode)
                {
                    _internalProvider.ApplyingChange -= OnApplyingChange;
                }
            }
        }

        /// <summary>
        /// Records each change as a path plus a label. A create uses the new file's path, a delete
        /// or update uses the current path, and a rename records both, for example "a.txt as
        /// b.txt". Any other change type is ignored.
        /// </summary>
        private void OnApplyingChange(object sender, ApplyingChangeEventArgs e)
        {
            switch (e.ChangeType)
            {
                case ChangeType.Create:
                    _instanceState.AddChanges(e.NewFileData.RelativePath, "New");
                    break;
                case ChangeType.Delete:
                    _instanceState.AddChanges(e.CurrentFileData.RelativePath, "Delete");
                    break;
                case ChangeType.Update:
                    _instanceState.AddChanges(e.CurrentFileData.RelativePath, "Overwrite");
                    break;
                case ChangeType.Rename:
                    _instanceState.AddChanges(string.Format("{0} as {1}", e.CurrentFileData.RelativePath, e.NewFileData.RelativePath), "Rename");
                    break;
            }
        }


        #endregion

        /// <summary>
        /// Merges the batch's cached retrievers and those gathered from earlier batches in both
        /// directions, never overwriting an existing key. Example: the lookup maps id 1 to r1 and
        /// id 3 to r3, and the cache maps id 1 to r1' and id 2 to r2. The cache keeps r1' and gains
        /// id 3, while the lookup keeps r1 and gains id 2. Needs the lookup that SetUp creates.
        /// </summary>
        private void StoreCachedChangeDataRetrievers(HashModeCachedChangeDataRetriever changeDataRetriever)
        {
            foreach (SyncId id in _fileDataRetrieverLookUp.Keys)
            {
                if (changeDataRetriever.CacheData.ContainsKey(id) == false)
                {
                    changeDataRetriever.CacheData.Add(id, _fileDataRetrieverLookUp[id]);
                }
            }
            foreach (SyncId id in changeDataRetriever.CacheData.Keys)
            {
                if (_fileDataRetrieverLookUp.ContainsKey(id) == false)
                {
                    _fileDataRetrieverLookUp.Add(id, changeDataRetriever.CacheData[id]);
                }
            }
        }

        #region Providers KnowledgeSyncProvider Interface to SyncOrchestrator

        // called by SyncOrchestrator
        public override void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext)
        {
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Starting Session", DateTime.UtcNow, true);
            // Local change detection runs here, at most once per instance, before the inner
            // session starts.
            Initialize();
            try
            {
                DebugWriter.WriteLine("filesync", "Going to _internalProvider.BeginSession()", 1, 247);
                _internalProvider.BeginSession(position, syncSessionContext);
                DebugWriter.WriteLine("filesync", "Completed _internalProvider.BeginSession()", 1, 249);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, position, syncSessionContext);
                // Logged through the "Log Policy" exception policy and rethrown, so the
                // orchestrator sees the failure.
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Starting Session", DateTime.UtcNow, false);
            }
        }

        // called by SyncOrchestrator
        public override void EndSession(SyncSessionContext syncSessionContext)
        {
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, true);
            try
            {
                if (syncSessionContext != null)
                {
                    if (syncSessionContext.SyncSessionStatus != null)
                    {
                        ConsoleWriter.WriteLine(syncSessionContext.SyncSessionStatus);
                    }
                }
                DebugWriter.WriteLine("filesync", "Going to _internalProvider.EndSession()", 1, 273);
                _internalProvider.EndSession(syncSessionContext);
                // Counted only after the inner EndSession returns, so a failed end leaves the
                // count unchanged.
                _instanceState.SyncCountForBiDirSync++;
                DebugWriter.WriteLine("filesync", "Completed _internalProvider.EndSession()", 1, 276);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, syncSessionContext);
                // Unlike BeginSession, a failure here is logged but not rethrown, so ending the
                // session never throws to the orchestrator.
                ExceptionPolicy.HandleException(ex, "Log Policy");
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, false);
            }
        }

        // called by SyncOrchestrator
        public override ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever)
        {
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Change Batch", DateTime.UtcNow, true);
            try
            {
                DebugWriter.WriteLine("filesync", "Going to _internalProvider.GetChangeBatch()", 1, 297);
                object obtainedChangeDataRetriever;
                var toReturn = _internalProvider.GetChangeBatch(batchSize, destinationKnowledge, out obtainedChangeDataRetriever);
                DebugWriter.WriteLine("filesync", "Completed _internalProvider.GetChangeBatch()", 1, 301);
                // The wrapper, not the inner retriever, is what the orchestrator receives. The
                // "as" casts give null when the inner objects are not of those types.
                changeDataRetriever =
                    new HashModeCachedChangeDataRetriever(
                        obtainedChangeDataRetriever as IChangeDataRetriever,
                        toReturn as ChangeBatchBase,
                        _instanceState.RootDirectoryPath, SyncProfileHelper.GetBasicSyncProfileCopy(_instanceState.SyncProfile));
                return toReturn;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, batchSize, destinationKnowledge);
                throw;
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Change Batch", DateTime.UtcNow, false);
            }
        }

        // called by SyncOrchestrator
        public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(
            uint batchSize, SyncId lowerEnumerationBound, SyncKnowledge knowledgeForDataRetrieval, out object changeDataRetriever)
        {
            // Full-enumeration batches are rejected: the exception goes through the log policy and
            // is then thrown to the orchestrator.
            var toThrow = new NotImplementedException();
            ExceptionPolicy.HandleException(toThrow, "Log Policy");
            throw toThrow;
        }

        // called by SyncOrchestrator
        public override void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Sync Batch Parameters", DateTime.UtcNow, true);
            try
            {
                DebugWriter.WriteLine("filesync", "Going to _internalProvider.GetSyncBatchParameters()", 1, 336);
                _internalProvider.GetSyncBatchParameters(out batchSize, out knowledge);
                DebugWriter.WriteLine("filesync", "Completed _internalProvider.GetSyncBatchParameters()", 1, 338);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                // On failure the method does not rethrow. It falls back to a batch size of 100 and
                // null knowledge.
                batchSize = 100;
                knowledge = null;
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Sync Batch Parameters", DateTime.UtcNow, false);
            }
        }

        // called by SyncOrchestrator
        public override void ProcessChangeBatch(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Processing Change Batch", DateTime.UtcNow, true);
            try
            {
                // Any other retriever type throws InvalidCastException here. The outer catch logs
                // it and throws it on, so the batch is not applied.
                HashModeCachedChangeDataRetriever hashModeCachedChangeDataRetriever = (HashModeCachedChangeDataRetriever)changeDataRetriever;
                // Merging happens first, so the retrievers that SetDelegates updates below include
                // those kept from earlier batches.
                StoreCachedChangeDataRetrievers(hashModeCachedChangeDataRetriever);
                DebugWriter.WriteLine("filesync", "<<<<<<< Going to _internalProvider.ProcessChangeBatch() >>>>>>>", 1, 362);
                try
                {
                    // Handlers are attached only for this batch and detached in the finally, so
                    // each call starts with one subscription per event and the counters are not
                    // bumped twice on later batches. In preview mode, ApplyingChange also reaches
                    // OnApplyingChange.
                    _internalProvider.AppliedChange += _internalProvider_AppliedChange;
                    _internalProvider.ApplyingChange += _internalProvider_ApplyingChange;
                    _internalProvider.CopyingFile += _internalProvider_CopyingFile;
                    _internalProvider.DetectedChanges += _internalProvider_DetectedChanges;
                    _internalProvider.DetectingChanges += _internalProvider_DetectingChanges;
                    _internalProvider.SkippedChange += _internalProvider_SkippedChange;
                    _internalProvider.SkippedFileDetect += _internalProvider_SkippedFileDetect;
                    // The delegates are set before the inner provider processes the batch, so any
                    // file data it requests through the retrievers can already use them.
                    SetDelegates(hashModeCachedChangeDataRetriever);
                    // The object passed on is the same instance as the cast variable above.
                    _internalProvider.ProcessChangeBatch(resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics);
                    // Reached only when processing returns without an exception.
                    _sessionStatistics.Add(sessionStatistics);
                }
                finally
                {
                    _internalProvider.AppliedChange -= _internalProvider_AppliedChange;
                    _internalProvider.ApplyingChange -= _internalProvider_ApplyingChange;
                    _internalProvider.CopyingFile -= _internalProvider_CopyingFile;
                    _internalProvider.DetectedChanges -= _internalProvider_DetectedChanges;
                    _internalProvider.DetectingChanges -= _internalProvider_DetectingChanges;
                    _internalProvider.SkippedChange -= _internalProvider_SkippedChange;
                    _internalProvider.SkippedFileDetect -= _internalProvider_SkippedFileDetect;
                }
                DebugWriter.WriteLine("filesync", "<<<<<<< Completed _internalProvider.ProcessChangeBatch() >>>>>>>", 1, 390);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Processing Change Batch", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Copies the remote hash and attribute functions and the profile onto the batch retriever.
        /// Each cached file retriever gets the two functions, the remote-folder flag and this
        /// provider's GetRemoteFileStream. A null retriever or null cache is skipped. The foreach
        /// casts each cache value to HashModeFileDataRetriever.
        /// </summary>
        private void SetDelegates(HashModeCachedChangeDataRetriever cachedRetriever)
        {
            if (cachedRetriever != null)
            {
                cachedRetriever.RemoteHashCodeRetrieverFunction = _instanceState.RemoteHashCodeRetrieverFunction;
                cachedRetriever.RemoteFileAttributesRetrieverFunction = _instanceState.RemoteFileAttributesRetrieverFunction;
                cachedRetriever.Profile = _instanceState.Profile;
                if (cachedRetriever.CacheData != null)
                {
                    foreach (HashModeFileDataRetriever hashModeFileDataRetriever in cachedRetriever.CacheData.Values)
                    {
                        BaseFileDataRetriever fileDataRetriever = hashModeFileDataRetriever;
                        fileDataRetriever.RemoteHashCodeRetrieverFunction = _instanceState.RemoteHashCodeRetrieverFunction;
                        fileDataRetriever.RemoteFileAttributesRetrieverFunction = _instanceState.RemoteFileAttributesRetrieverFunction;
                        fileDataRetriever.IsRemotePathFolder = _instanceState.IsRemotePathFolder;
                        fileDataRetriever.GetRemoteFileStream = GetRemoteFileStream;
                    }
                }
            }
        }

        // called by SyncOrchestrator
        public override void ProcessFullEnumerationChangeBatch(
            ConflictResolutionPolicy resolutionPolicy, FullEnumerationChangeBatch sourceChanges,
            object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
            var toThrow = new NotImplementedException();
            ExceptionPolicy.HandleException(toThrow, "Log Policy");
            throw toThrow;
        }
        #endregion

        #region Events for internal provider

        /// <summary>
        /// Counts the event and logs the path and skip reason. When an exception is attached, it is
        /// wrapped in InternalFileSyncException and written to the console. Nothing is thrown, so
        /// the sync goes on.
        /// </summary>
        private void _internalProvider_SkippedFileDetect(object sender, SkippedFileDetectEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncSkippedFileDetectedCounter();
            string msg = "SkippedFileDetect: FilePath=" + ReadSafe.GetString(e.FilePath) + ", SkipReason=" + e.SkipReason;
            DebugWriter.WriteUnformattedLine("filesync", msg, 1);
            if (e.Exception != null)
            {
                ConsoleWriter.WriteLine(new InternalFileSyncException(msg + ". " + e.Exception.ToString()));
            }
        }

        /// <summary>
        /// Same pattern as the skipped-file handler, with the change type and both the current and
        /// new paths in the message.
        /// </summary>
        private void _internalProvider_SkippedChange(object sender, SkippedChangeEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncSkippedChangeCounter();
            string msg = "SkippedChange: ChangeType=" + e.ChangeType
                + ", CurrentFilePath=" + ReadSafe.GetString(e.CurrentFilePath)
                + ", NewFilePath=" + ReadSafe.GetString(e.NewFilePath)
                + ", SkipReason=" + e.SkipReason;
            DebugWriter.WriteUnformattedLine("filesync", msg, 1);
            if (e.Exception != null)
            {
                ConsoleWriter.WriteLine(new InternalFileSyncException(msg + ". " + e.Exception.ToString()));
            }
        }

        /// <summary>
        /// This and the remaining handlers only increment performance counters.
        /// </summary>
        private void _internalProvider_DetectingChanges(object sender, DetectingChangesEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncDetectingChangeCounter();
        }

        private void _internalProvider_DetectedChanges(object sender, DetectedChangesEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncDetectedChangeCounter();
        }

        private void _internalProvider_CopyingFile(object sender, CopyingFileEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncCopyingFileCounter();
        }

        private void _internalProvider_ApplyingChange(object sender, ApplyingChangeEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncApplyingChangeCounter();
        }

        private void _internalProvider_AppliedChange(object sender, AppliedChangeEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncAppliedChangeCounter();
        }
        #endregion

        #region Detect Changes Methods
        /// <summary>
        /// Cleans the metadata file, named by the inner provider's directory path joined directly
        /// to its file name, then scans the replica. LocalClientDetectingChanges is true only
        /// during the scan, and the finally clears it even when detection throws.
        /// </summary>
        private void DetectChangesTask()
        {
            DebugWriter.MarkMethodEntry("filesync", 1, false, 189);
            try
            {
                KnowledgeFileCleaner.CleanMetadataFiles(new List<string>() { _internalProvider.MetadataDirectoryPath + _internalProvider.MetadataFileName });
                DebugWriter.WriteLine("filesync", "Completed CleanMetadataFiles()", 1, 194);
                ServiceSyncStatus.LocalClientDetectingChanges = true;
                JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncDetectingChangeCounter();
                _internalProvider.DetectChanges();
                DebugWriter.WriteLine("filesync", "Completed DetectChanges()", 1, 199);
            }
            finally
            {
                ServiceSyncStatus.LocalClientDetectingChanges = false;
                DebugWriter.MarkMethodCompletion("filesync", 1, false, 204);
            }
        }

        /// <summary>
        /// Runs detection once. Initialized is set in the finally, so even a failed detection marks
        /// the instance as initialized and later calls return at once. Initializing makes a call
        /// that arrives while a run is under way return without scanning.
        /// </summary>
        public void Initialize()
        {
            if (_instanceState.Initializing || _instanceState.Initialized)
            {
                return;
            }
            try
            {
                _instanceState.Initializing = true;
                RunDetectChangesTask();
            }
            finally
            {
                _instanceState.Initializing = false;
                _instanceState.Initialized = true;
            }
        }

        /// <summary>
        /// Checks no flags, so each call scans again. DetectChangesTask is handed to
        /// WorkParallelizer.ExecuteWithWait at highest thread priority, between the detection start
        /// and end events.
        /// </summary>
        public void RunDetectChangesTask()
        {
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, true);
            try
            {
                WorkParallelizer.ExecuteWithWait(DetectChangesTask, ThreadPriority.Highest);
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, false);
            }
        }


        #endregion

        #region IDisposable Members

        /// <summary>
        /// Has three independent try blocks: lock release, inner provider teardown and retriever
        /// disposal. Each logs and swallows its own error, so a failure in one step does not skip
        /// the others.
        /// </summary>
        public void Dispose()
        {
            DebugWriter.MarkMethodEntry("filesync", 3, false, 513);
            try
            {
                EwsMemoryState.RemoveFromLockedFileSyncKnowledgeFileNames(_instanceState.KnowledgeFileName, _instanceState.KnowledgeFileNameLockGuid);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }

            try
            {
                if (_internalProvider != null)
                {
                    // Detached while the provider reference is still set, since
                    // DetachPreviewEvents does nothing once it is null.
                    DetachPreviewEvents();
                    _internalProvider.Dispose();
                    // Nulling the field makes a second Dispose skip this block and makes IdFormats
                    // return null.
                    _internalProvider = null;
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
            try
            {
                if (_fileDataRetrieverLookUp != null)
                {
                    // Disposes every retriever gathered across batches, then empties the lookup so
                    // a repeated Dispose does not dispose any of them twice.
                    foreach (HashModeFileDataRetriever fileRetriever in _fileDataRetrieverLookUp.Values)
                    {
                        fileRetriever.Dispose();
                    }
                    _fileDataRetrieverLookUp.Clear();
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }
        #endregion

        #region KnowledgeSyncProvider

        public override SyncIdFormatGroup IdFormats
        {
            get
            {
                // Null when no inner provider exists, that is, after the parameterless constructor
                // without SetUp, or after Dispose.
                return (_internalProvider != null) ? _internalProvider.IdFormats : null;
            }
        }
        #endregion


    }
}
