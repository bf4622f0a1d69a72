namespace Jallavik.FileSync.Framework
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using System.Threading;
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
    using Microsoft.Synchronization;
    using Microsoft.Synchronization.Files;
    using Jallavik.FileSync.Common;
    using Jallavik.WindowsServices.Common;
    
    /// <summary>
    /// Local file sync provider at the initiating end when using file sync
    /// initiated by the client using FileSyncCommander
    /// </summary>
    public sealed class ClassicInitiatingServerLocalFileSyncProvider : KnowledgeSyncProvider, IDisposable
    {
        #region Member variables

        /// <summary>
        /// Internal file sync provider
        /// </summary>
        private FileSyncProvider _internalProvider;

        /// <summary>
        /// List of Session statistics objects from each session
        /// </summary>
        private List<SyncSessionStatistics> _sessionStatistics = new List<SyncSessionStatistics>();

        /// <summary>
        /// Lookup for FileDataRetrievers (our classic client)
        /// </summary>
        private Dictionary<SyncId, ClassicFileDataRetriever> _fileDataRetrieverLookUp;

        /// <summary>
        /// Delegate to get Source File Stream
        /// </summary>
        [NonSerialized]
        public Func<BaseFileDataRetriever, System.IO.Stream> GetRemoteFileStream;

        private InitiatingServerLocalFileSyncProviderState _instanceState = new InitiatingServerLocalFileSyncProviderState();

        #endregion Member variables


        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ClassicInitiatingServerLocalFileSyncProvider class.
        /// </summary>
        /// <param name="replicaId">Unique id of Replica</param>
        /// <param name="rootDirectoryPath">Root directory path</param>
        public ClassicInitiatingServerLocalFileSyncProvider(Guid replicaId, string rootDirectoryPath, bool previewMode = false)
        {
            // The start and end events are raised in pairs, with the end raised in finally, so
            // listeners see the phase close even when construction throws.
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, true);
            try
            {
                // Save the RootDirectoryPath for future use.
                this._instanceState.RootDirectoryPath = rootDirectoryPath;

                // Assign to member
                this._internalProvider = new FileSyncProvider(replicaId, rootDirectoryPath);
                // PreviewMode must be set before AttachPreviewEvents, because that method only
                // subscribes when the provider already reports preview mode.
                this._internalProvider.PreviewMode = previewMode;

                if (previewMode)
                {
                    // In preview mode the provider reports the changes it would make, and
                    // OnApplyingChange records them.
                    AttachPreviewEvents();

                }
                
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Initializes a new instance of the ClassicInitiatingServerLocalFileSyncProvider class.
        /// </summary>
        public ClassicInitiatingServerLocalFileSyncProvider()
        {
            //see SetUp
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        /// Setup the Provider
        /// </summary>
        /// <param name="replicaId">Unique id of Replica</param>
        /// <param name="rootDirectoryPath">Root directory path</param>
        /// <param name="scopeFilter">Filter describing the scope of the synchronization</param>
        /// <param name="fileSyncOptions">File Sync options</param>
        /// <param name="syncParams">Sync Profile</param>
        public void SetUp(
            Guid replicaId, 
            string rootDirectoryPath, 
            FileSyncScopeFilter scopeFilter,
            FileSyncOptions fileSyncOptions,
            ISyncProfile syncParams,
            FolderToSync folderToSync)
        {
            // The end event for this phase is raised in finally, so it follows the start event
            // even when SetUp throws, including when the knowledge file is already locked.
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, true);
            try
            {
                // The profile is stored before the provider is built, because GetChangeBatch later
                // sends a basic copy of it with each batch.
                this._instanceState.SyncProfile = syncParams;
                this._instanceState.RootDirectoryPath = rootDirectoryPath;

                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "*****************************************************************************");
                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    string.Format(
                        "Creating FileSyncProvider with parameters: " +
                        "replicaId={0}, rootDirectoryPath={1}, scopeFilter={2}, fileSyncOptions={3}",
                        ReadSafe.GetString(replicaId), 
                        ReadSafe.GetString(rootDirectoryPath), 
                        ReadSafe.GetString(scopeFilter), 
                        ReadSafe.GetString(fileSyncOptions)));
                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "*****************************************************************************");

                // Limit to synchronization of one client at a time.
                lock (InitiatingServerLocalFileSyncProviderState.FileSyncKnowledgeUsageSyncLock)
                {
                    // The knowledge file name depends only on the replica id, so two providers for
                    // the same replica compete for the same lock entry.
                    this._instanceState.KnowledgeFileName = KnowledgeFileHelper.GetKnowledgeFileName(replicaId);

                    // Check if the Knowledge File Name is already locked by another File Sync Provider
                    if (EwsMemoryState.ExistsInLockedFileSyncKnowledgeFileNames(
                        this._instanceState.KnowledgeFileName,
                        this._instanceState.KnowledgeFileNameLockGuid))
                    {
                        // The check and the add below run under one static lock, so two SetUp
                        // calls cannot both pass the check for the same knowledge file.
                        throw new TargetKnowledgeFileAlreadyLockedByAnotherSyncException(
                            string.Format(
                                "Knowledge File '{0}' is already locked by another file sync.",
                                this._instanceState.KnowledgeFileName));
                    }

                    // Assign to member
                    this._internalProvider = new FileSyncProvider(
                        replicaId,
                        rootDirectoryPath,
                        scopeFilter,
                        fileSyncOptions,
                        FileSyncUtils.GetPathTypeFromFolderPath(rootDirectoryPath, syncParams, folderToSync),
                        this._instanceState.KnowledgeFileName,
                        FileSyncUtils.GetPathTypeFromFolderPath(rootDirectoryPath, syncParams, folderToSync, SyncPathType.FolderTunnelPathType),
                        FileSyncUtils.GetPathTypeFromFolderPath(rootDirectoryPath, syncParams, folderToSync, SyncPathType.FileTunnelPathType));

                    // Explicitely assign preview mode.
                    //--- By default during the construction, it should take the preview mode.
                    //--- However I m explicitly setting the preview mode for the moment because
                    //--- of lack of clarity around its behaviour
                    this._internalProvider.PreviewMode = syncParams.PreviewMode;

                    // This repeats the constructor's preview wiring, because an instance built
                    // with the parameterless constructor only gets its provider here.
                    if (syncParams.PreviewMode)
                    {
                        AttachPreviewEvents();
                    }

                    // Assign to member
                    this._fileDataRetrieverLookUp = new Dictionary<SyncId, ClassicFileDataRetriever>();

                    // The lock guid is created once per instance. A second SetUp on the same
                    // instance reuses it, so its lock entry keeps the same identity.
                    if (this._instanceState.KnowledgeFileNameLockGuid == Guid.Empty)
                    {
                        //Create the guid for the first time
                        this._instanceState.KnowledgeFileNameLockGuid = Guid.NewGuid();
                    }

                    // Add to the list of locked Knowledge File Names
                    EwsMemoryState.AddToLockedFileSyncKnowledgeFileNames(
                        this._instanceState.KnowledgeFileName,
                        this._instanceState.KnowledgeFileNameLockGuid);
                }
            }
            catch (Exception ex)
            {
                // This runs for any failure in SetUp. It removes the entry under this instance's
                // file name and guid, which may be empty if the failure came before they were
                // assigned.
                EwsMemoryState.RemoveFromLockedFileSyncKnowledgeFileNames(
                    this._instanceState.KnowledgeFileName,
                    this._instanceState.KnowledgeFileNameLockGuid);

                ConsoleWriter.WriteLine(ex);

                // The exception is rethrown after logging, so callers know the provider was not
                // set up.
                throw;
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Subscription depends on PreviewMode, so this must run after PreviewMode is assigned. It
        /// does nothing before a provider exists.
        /// </summary>
        private void AttachPreviewEvents()
        {
            if (this._internalProvider != null && this._internalProvider.PreviewMode)
            {
                this._internalProvider.ApplyingChange += new EventHandler<ApplyingChangeEventArgs>(this.OnApplyingChange);
            }
        }

        /// <summary>
        /// This unsubscribes with a new delegate instance. That works because delegates compare
        /// equal by target and method. The same PreviewMode test as in attach keeps the two calls
        /// paired.
        /// </summary>
        private void DetachPreviewEvents()
        {
            if (this._internalProvider != null && this._internalProvider.PreviewMode)
            {
                this._internalProvider.ApplyingChange -= new EventHandler<ApplyingChangeEventArgs>(this.OnApplyingChange);
            }
        }

        /// <summary>
        /// Custom Event to filter notification of Change Events to certain types and collect the changes.
        /// This will be used for file sync preview.
        /// </summary>
        /// <param name="sender">Event Sender</param>
        /// <param name="e">Custom Event Args</param>
        private void OnApplyingChange(object sender, ApplyingChangeEventArgs e)
        {
            // Any change type not listed here is not recorded in the preview.
            switch (e.ChangeType)
            {
                case ChangeType.Create:
                    // A created file has no current data, so its path comes from the new file
                    // data.
                    _instanceState.AddChanges(e.NewFileData.RelativePath, "New");
                    break;
                case ChangeType.Delete:
                    // A deleted file has no new data, so its path comes from the current file
                    // data.
                    _instanceState.AddChanges(e.CurrentFileData.RelativePath, "Delete");
                    break;
                case ChangeType.Update:
                    _instanceState.AddChanges(e.CurrentFileData.RelativePath, "Overwrite");
                    break;
                case ChangeType.Rename:
                    // A rename from a.txt to b.txt is recorded as "a.txt as b.txt".
                    string changeDesc = e.CurrentFileData.RelativePath + " as " + e.NewFileData.RelativePath;
                    _instanceState.AddChanges(changeDesc, "Rename");
                    break;
            }
        }

        /// <summary>
        /// Move newly created retrievers to permanent storage
        /// </summary>
        /// <param name="changeDataRetriever">newly created retrievers</param>
        private void StoreCachedChangeDataRetrievers(
            ClassicCachedChangeDataRetriever changeDataRetriever)
        {
            // Retrievers are created on Server,
            // Add to the _fileDataRetrieverLookUp collection to allow us to release
            // or more correctly, allow FileSyncProvider to release it.
            foreach (SyncId syncId in _fileDataRetrieverLookUp.Keys)
            {
                //Check to see if the _fileDataRetrieverLookUp entry mathces the changeDataRetriever (which is where we search first)
                if (!changeDataRetriever.CacheData.ContainsKey(syncId))
                {
                    // This fills the incoming retriever with entries it lacks from the lookup.
                    // Existing keys are never overwritten, so entries sent by the client take
                    // precedence over stored ones.
                    changeDataRetriever.CacheData.Add(syncId, _fileDataRetrieverLookUp[syncId]);
                }
            }
            // Retrievers are created on Client
            // we get back changeDataRetrievers from the client in the format:
            // <ChangeDataRetriever><CacheData><ClassicCachedfileDataRetriever>
            // The lists of things to synchronize are retrieved and put in changeDataRetriever.
            // But the cachedFileDataRetrievers are on the client, so the lists need to be updated when they
            // come back for processing.
            // Therefore the changeDataRetriever.CacheData needs to be grabbed and broken out.
            foreach (SyncId syncId in changeDataRetriever.CacheData.Keys)
            {
                // This keeps every retriever first seen in an incoming batch. Later batches can
                // then reuse it, and Dispose can release it. On a duplicate id, the first stored
                // entry is kept.
                if (!_fileDataRetrieverLookUp.ContainsKey(syncId))
                {
                    _fileDataRetrieverLookUp.Add(syncId, changeDataRetriever.CacheData[syncId]);
                }
            }
        }

        /// <summary>
        /// Run detect changes task on the provider
        /// </summary>
        private void DetectChangesTask()
        {
            // This runs on a worker thread through WorkParallelizer and blocks the caller until it
            // finishes.
            DebugWriter.MarkMethodEntry(DebugCategory.FileSync);
            try
            {
                // The metadata file is cleaned before DetectChanges, which reads and updates it.
                KnowledgeFileCleaner.CleanMetadataFiles(new List<string>() 
                    { 
                        _internalProvider.MetadataDirectoryPath + _internalProvider.MetadataFileName
                    });

                // The path is built by plain string concatenation of the metadata directory and
                // file name.
                DebugWriter.WriteLine(DebugCategory.FileSync, "Completed CleanMetadataFiles()");

                // Set flag
                ServiceSyncStatus.LocalClientDetectingChanges = true;

                // Increment counter
                JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncDetectingChangeCounter();

                // Detect the changes.
                _internalProvider.DetectChanges();

                // Once DetectChanges has completed, the provider knows the local changes that
                // GetChangeBatch enumerates.
                DebugWriter.WriteLine(DebugCategory.FileSync, "Completed DetectChanges()");
                
            }
            finally
            {
                // The flag is reset in finally, so a failed detection does not leave the service
                // marked as still detecting.
                ServiceSyncStatus.LocalClientDetectingChanges = false;
                DebugWriter.MarkMethodCompletion(DebugCategory.FileSync);
            }
        }

        /// <summary>
        /// Initializes (once) the sync adapter before the synchronization as per the 
        /// algorithm.
        /// </summary>
        public void Initialize()
        {
            // Double member check
            if (this._instanceState.Initializing || this._instanceState.Initialized)
            {
                // Detection runs at most once per instance, even though BeginSession calls
                // Initialize at every session.
                return;
            }

            try
            {
                // Initializing guards against re-entry while detection is still running.
                this._instanceState.Initializing = true;

                // Detect Changes
                RunDetectChangesTask();
            }
            finally
            {
                this._instanceState.Initializing = false;
                // Initialized is set in finally, so a failed detection is never retried by later
                // Initialize calls on this instance.
                this._instanceState.Initialized = true;
            }
        }

        /// <summary>
        /// This can be called directly to detect changes again, without going through Initialize's
        /// once-only check.
        /// </summary>
        public void RunDetectChangesTask()
        {
            // This start event and the end event raised in finally bracket the whole blocking
            // detection.
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, true);
            try
            {
                // Run Detect Changes           
                WorkParallelizer.ExecuteWithWait(DetectChangesTask, ThreadPriority.Highest);
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, false);
            }
        }

        #region KnowledgeSyncProvider Override

        /// <summary>
        /// Begins a synchronization session with a remote provider.
        /// </summary>
        /// <param name="position">A SyncProviderPosition instance that specifies whether 
        /// the source or the destination provider is the one calling BeginSession at the start 
        /// of synchronization</param>
        /// <param name="syncSessionContext">A SyncSessionContext that contains the context when 
        /// the source or the destination provider is the one calling 
        /// IChangeDataRetriever.LoadChangeData</param>
        public override void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext)
        {
            // Initialize runs outside the try below, so a failure while detecting changes is
            // thrown to the caller rather than passed to the log policy.
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Starting Session", DateTime.UtcNow, true);

            // Initialize (Detect changes)
            this.Initialize();

            try
            {
                // Detection must be complete before the internal provider begins its session.
                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "Going to _internalProvider.BeginSession()");

                // Call the base class to do the actual begin session
                // This assumes that the source knowledge has already been read. If
                // not, the GetSyncBatchParameters must be explicitly called before calling
                // BeginSession
                this._internalProvider.BeginSession(position, syncSessionContext);

                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "Completed _internalProvider.BeginSession()");

            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, position, syncSessionContext);

                // Errors are handed to the "Log Policy" and then thrown on, so the session does
                // not go on with an inner provider that did not begin.
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Starting Session", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Ends a synchronization session with a remote provider.
        /// </summary>
        /// <param name="syncSessionContext">A SyncSessionContext that contains the context when 
        /// the source or the destination provider is the one calling 
        /// IChangeDataRetriever.LoadChangeData</param>
        public override void EndSession(SyncSessionContext syncSessionContext)
        {
            // The end event is raised in finally, so it is sent even when EndSession fails.
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, true);
            try
            {
                // A null context or status is tolerated here and only skips the status log.
                if (syncSessionContext != null && syncSessionContext.SyncSessionStatus != null)
                {
                    ConsoleWriter.WriteLine(syncSessionContext.SyncSessionStatus);
                }

                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "Going to _internalProvider.EndSession()");

                // Pass the call on to the underlying provider classes.
                this._internalProvider.EndSession(syncSessionContext);

                // The count goes up only when the internal EndSession returned without throwing.
                this._instanceState.SyncCountForBiDirSync++;

                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "Completed _internalProvider.EndSession()");
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, syncSessionContext);

                ExceptionPolicy.HandleException(ex, "Log Policy");
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Retrieves changes from the source provider.
        /// </summary>
        /// <param name="batchSize">Number of changes that you want to obtain for 
        /// application to the destination.</param>
        /// <param name="destinationKnowledge">Knowledge of the destination provider</param>
        /// <param name="changeDataRetriever">Data Retriever</param>
        /// <returns>Batch of Changes</returns>
        /// <remarks>Called at the source provider.</remarks>
        public override ChangeBatch GetChangeBatch(
            uint batchSize, 
            SyncKnowledge destinationKnowledge,
            out object changeDataRetriever)
        {
            // The end event is raised in finally, so it is sent on both the success path and the
            // failure path.
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Change Batch", DateTime.UtcNow, true);
            try
            {
                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "Going to _internalProvider.GetChangeBatch()");

                // Call underlying method
                object outputChangeDataRetriever;
                // The internal retriever is wrapped below, not returned as is, because the batch
                // and retriever are sent to the remote side together with the root path and
                // profile.
                var rv = this._internalProvider.GetChangeBatch(
                                                    batchSize, 
                                                    destinationKnowledge, 
                                                    out outputChangeDataRetriever);

                // Logging marks that the internal call finished before the retriever is wrapped.
                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "Completed _internalProvider.GetChangeBatch()");

                // By this time, the _fileDataRetrieverLookUp lookup has been updated (hopefully)
                // Sent to client later
                changeDataRetriever = new ClassicCachedChangeDataRetriever(
                    outputChangeDataRetriever as IChangeDataRetriever,
                    rv,
                    this._instanceState.RootDirectoryPath,
                    SyncProfileHelper.GetBasicSyncProfileCopy(this._instanceState.SyncProfile));

                // The wrapper carries the batch, the root directory and a basic copy of the sync
                // profile, so the remote side has all it needs to fetch file data.
                return rv;
            }
            catch (Exception ex)
            {
                // Exceptions here are logged and thrown on to the orchestrator.
                ConsoleWriter.WriteLine(ex, batchSize, destinationKnowledge);
                throw;
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Change Batch", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// This is unimplemented because we do not use the feature covered
        /// by this method in this project.
        /// </summary>
        /// <param name="batchSize">Not Implemented</param>
        /// <param name="lowerEnumerationBound">Not Implemented</param>
        /// <param name="knowledgeForDataRetrieval">Not Implemented</param>
        /// <param name="changeDataRetriever">Not Implemented</param>
        /// <returns>Not Implemented</returns>
        public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(
            uint batchSize, 
            SyncId lowerEnumerationBound,
            SyncKnowledge knowledgeForDataRetrieval, 
            out object changeDataRetriever)
        {
            // Full enumeration is not supported by this provider. The exception is logged through
            // the policy and then always thrown.
            var ex = new NotImplementedException();

            ExceptionPolicy.HandleException(ex, "Log Policy");

            throw ex;
        }

        /// <summary>
        /// Gets the simple sync batch parameters.
        /// </summary>
        /// <param name="batchSize">out parm Batch size</param>
        /// <param name="knowledge">out parm knowledge</param>
        public override void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            // The end event is raised in finally, so it is sent whether or not the internal call
            // fails.
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Sync Batch Parameters", DateTime.UtcNow, true);
            try
            {
                // BeginSession relies on the knowledge having been read here first.
                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "Going to _internalProvider.GetSyncBatchParameters()");

                // Call underlying method
                this._internalProvider.GetSyncBatchParameters(out batchSize, out knowledge);

                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "Completed _internalProvider.GetSyncBatchParameters()");
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);

                ExceptionPolicy.HandleException(ex, "Log Policy");
                // On failure the caller gets a batch size of 100 and null knowledge instead of an
                // exception.
                batchSize = 100;
                knowledge = null;
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Sync Batch Parameters", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Detects conflicts and saves changes to the provider.
        /// </summary>
        /// <param name="resolutionPolicy">The conflict resolution policy to use in case of conflicts.</param>
        /// <param name="sourceChanges">IChangeBatch changes from remote</param>
        /// <param name="changeDataRetriever">IChangeDataRetriever changedataretriever from remote</param>
        /// <param name="syncCallbacks">SyncCallbacks that were passed from the source.</param>
        /// <param name="sessionStatistics">A placeholder of statistics for this
        /// synchronization session.</param>
        public override void ProcessChangeBatch(
            ConflictResolutionPolicy resolutionPolicy,
            ChangeBatch sourceChanges, 
            object changeDataRetriever,
            SyncCallbacks syncCallbacks, 
            SyncSessionStatistics sessionStatistics)
        {
            // The end event is raised in finally, so it is sent even when processing fails.
            InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Processing Change Batch", DateTime.UtcNow, true);
            try
            {
                // A direct cast is used, so a retriever of any other type throws
                // InvalidCastException. That exception is then passed to the log policy below.
                ClassicCachedChangeDataRetriever cachedRetriever = (ClassicCachedChangeDataRetriever)changeDataRetriever;

                // Move newly created retrievers to permanent storage
                StoreCachedChangeDataRetrievers(cachedRetriever);

                // Stored retrievers have been merged in before this point, so the internal
                // provider sees them when it applies the batch.
                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "<<<<<<< Going to _internalProvider.ProcessChangeBatch() >>>>>>>");

                try
                {
                    // The counter handlers are attached for this batch only and removed in
                    // finally. Without the removal, each batch would add another subscription and
                    // counters would be counted more than once.
                    _internalProvider.AppliedChange += new EventHandler<AppliedChangeEventArgs>(_internalProvider_AppliedChange);
                    _internalProvider.ApplyingChange += new EventHandler<ApplyingChangeEventArgs>(_internalProvider_ApplyingChange);
                    _internalProvider.CopyingFile += new EventHandler<CopyingFileEventArgs>(_internalProvider_CopyingFile);
                    _internalProvider.DetectedChanges += new EventHandler<DetectedChangesEventArgs>(_internalProvider_DetectedChanges);
                    _internalProvider.DetectingChanges += new EventHandler<DetectingChangesEventArgs>(_internalProvider_DetectingChanges);
                    _internalProvider.SkippedChange += new EventHandler<SkippedChangeEventArgs>(_internalProvider_SkippedChange);
                    _internalProvider.SkippedFileDetect += new EventHandler<SkippedFileDetectEventArgs>(_internalProvider_SkippedFileDetect);

                    // Set Callbacks
                    SetDelegates(cachedRetriever);

                    // Call underlying method
                    this._internalProvider.ProcessChangeBatch(
                        resolutionPolicy, 
                        sourceChanges, 
                        changeDataRetriever,
                        syncCallbacks, 
                        sessionStatistics);

                    // Add to an archived session statistics collection.
                    _sessionStatistics.Add(sessionStatistics);
                }
                finally
                {
                    // The handlers are removed even when processing fails, so no handler stays
                    // attached between batches.
                    this._internalProvider.AppliedChange -= new EventHandler<AppliedChangeEventArgs>(_internalProvider_AppliedChange);
                    this._internalProvider.ApplyingChange -= new EventHandler<ApplyingChangeEventArgs>(_internalProvider_ApplyingChange);
                    this._internalProvider.CopyingFile -= new EventHandler<CopyingFileEventArgs>(_internalProvider_CopyingFile);
                    this._internalProvider.DetectedChanges -= new EventHandler<DetectedChangesEventArgs>(_internalProvider_DetectedChanges);
                    this._internalProvider.DetectingChanges -= new EventHandler<DetectingChangesEventArgs>(_internalProvider_DetectingChanges);
                    this._internalProvider.SkippedChange -= new EventHandler<SkippedChangeEventArgs>(_internalProvider_SkippedChange);
                    this._internalProvider.SkippedFileDetect -= new EventHandler<SkippedFileDetectEventArgs>(_internalProvider_SkippedFileDetect);
                }
                // This completion line is only logged when processing returned normally.
                DebugWriter.WriteLine(
                    DebugCategory.FileSync,
                    "<<<<<<< Completed _internalProvider.ProcessChangeBatch() >>>>>>>");
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(
                    ex, 
                    resolutionPolicy, 
                    sourceChanges,
                    changeDataRetriever, 
                    syncCallbacks, 
                    sessionStatistics);

                // Errors are passed to the "Log Policy" and then thrown on, so a failed batch is
                // not taken for an applied one.
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                InitiatingServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Processing Change Batch", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// This copies this instance's remote callbacks, profile and file stream delegate onto the
        /// wrapper and each cached retriever. Retrievers that crossed from the client need them set
        /// again on this side.
        /// </summary>
        private void SetDelegates(ClassicCachedChangeDataRetriever cachedRetriever)
        {
            if (cachedRetriever != null)
            {
                cachedRetriever.RemoteHashCodeRetrieverFunction = this._instanceState.RemoteHashCodeRetrieverFunction;

                cachedRetriever.RemoteFileAttributesRetrieverFunction = this._instanceState.RemoteFileAttributesRetrieverFunction;

                cachedRetriever.Profile = this._instanceState.Profile;

                if (cachedRetriever.CacheData != null)
                {
                    foreach (ClassicFileDataRetriever classicFileDataRetriever in cachedRetriever.CacheData.Values)
                    {
                        // Every cache entry is used through the BaseFileDataRetriever members, so
                        // each one is expected to be of that type.
                        BaseFileDataRetriever retriever = classicFileDataRetriever as BaseFileDataRetriever;

                        retriever.RemoteHashCodeRetrieverFunction = this._instanceState.RemoteHashCodeRetrieverFunction;

                        retriever.RemoteFileAttributesRetrieverFunction = this._instanceState.RemoteFileAttributesRetrieverFunction;

                        retriever.IsRemotePathFolder = this._instanceState.IsRemotePathFolder;

                        retriever.GetRemoteFileStream = this.GetRemoteFileStream;
                    }
                }
            }
        }

        /// <summary>
        /// This is unimplemented because we do not use the feature covered
        /// by this method in this project.
        /// </summary>
        /// <param name="resolutionPolicy">Not Implemented</param>
        /// <param name="sourceChanges">Not Implemented</param>
        /// <param name="changeDataRetriever">Not Implemented</param>
        /// <param name="syncCallbacks">Not Implemented</param>
        /// <param name="sessionStatistics">Not Implemented</param>
        public override void ProcessFullEnumerationChangeBatch(
            ConflictResolutionPolicy resolutionPolicy,
            FullEnumerationChangeBatch sourceChanges, 
            object changeDataRetriever,
            SyncCallbacks syncCallbacks, 
            SyncSessionStatistics sessionStatistics)
        {
            // Full enumeration batches are not supported here. The exception is logged through the
            // policy and then always thrown.
            var ex = new NotImplementedException();
            ExceptionPolicy.HandleException(ex, "Log Policy");

            throw ex;
        }

        /// <summary>
        /// This handler is attached only while a change batch is being processed.
        /// </summary>
        private void _internalProvider_SkippedFileDetect(
            object sender,
            SkippedFileDetectEventArgs e)
        {
            // Increment counter 
            JallavikWinServicePerfCounters.Default.
                IncrementInitiatingServerLocalFileSyncSkippedFileDetectedCounter();

            // ReadSafe.GetString is used to format the path safely even when it is null.
            string message = string.Format(
                "SkippedFileDetect: FilePath={0}, SkipReason={1}",
                ReadSafe.GetString(e.FilePath), 
                e.SkipReason);

            DebugWriter.WriteUnformattedLine(
                DebugCategory.FileSync,
                message);

            // Skips that carry an exception are also written to the console. Skips without one are
            // only counted and written to the debug log.
            if (e.Exception != null)
            {
                // Let me err on the side of caution and show it for now.
                ConsoleWriter.WriteLine(
                    // Not strongly typed per se
                    new InternalFileSyncException(message + ". " + e.Exception.ToString()));
            }
        }

        /// <summary>
        /// This handler is attached only while a change batch is being processed.
        /// </summary>
        private void _internalProvider_SkippedChange(
            object sender,
            SkippedChangeEventArgs e)
        {
            // Increment counter 
            JallavikWinServicePerfCounters.Default.
                IncrementInitiatingServerLocalFileSyncSkippedChangeCounter();

            // Both paths go through ReadSafe.GetString, because a change may have only a current
            // path or only a new path.
            string message = string.Format(
                "SkippedChange: ChangeType={0}, CurrentFilePath={1}, NewFilePath={2}, SkipReason={3}",
                e.ChangeType,
                ReadSafe.GetString(e.CurrentFilePath), 
                ReadSafe.GetString(e.NewFilePath), 
                e.SkipReason);

            DebugWriter.WriteUnformattedLine(
                DebugCategory.FileSync,
                message);

            // Skips that carry an exception are also written to the console. Skips without one are
            // only counted and written to the debug log.
            if (e.Exception != null)
            {
                // Let me err on the side of caution and show it for now.
                ConsoleWriter.WriteLine(
                    // Not strongly typed per se
                    new InternalFileSyncException(message + ". " + e.Exception.ToString()));
            }
        }

        /// <summary>
        /// This is the same counter that DetectChangesTask increments before it calls
        /// DetectChanges.
        /// </summary>
        private void _internalProvider_DetectingChanges(
            object sender,
            DetectingChangesEventArgs e)
        {
            // Increment counter 
            JallavikWinServicePerfCounters.Default.
                IncrementInitiatingServerLocalFileSyncDetectingChangeCounter();
        }

        private void _internalProvider_DetectedChanges(
            object sender,
            DetectedChangesEventArgs e)
        {
            // Increment counter 
            JallavikWinServicePerfCounters.Default.
                IncrementInitiatingServerLocalFileSyncDetectedChangeCounter();
        }

        private void _internalProvider_CopyingFile(
            object sender,
            CopyingFileEventArgs e)
        {
            // Increment counter 
            JallavikWinServicePerfCounters.Default.
                IncrementInitiatingServerLocalFileSyncCopyingFileCounter();
        }

        /// <summary>
        /// This counter handler is separate from OnApplyingChange, which records preview changes
        /// and stays attached for the provider's lifetime.
        /// </summary>
        private void _internalProvider_ApplyingChange(
            object sender,
            ApplyingChangeEventArgs e)
        {
            // Increment counter 
            JallavikWinServicePerfCounters.Default.
                IncrementInitiatingServerLocalFileSyncApplyingChangeCounter();
        }

        private void _internalProvider_AppliedChange(
            object sender,
            AppliedChangeEventArgs e)
        {
            // Increment counter 
            JallavikWinServicePerfCounters.Default.
                IncrementInitiatingServerLocalFileSyncAppliedChangeCounter();
        }

        #endregion KnowledgeSyncProvider Override

        #region IDisposable Implementation

        /// <summary>
        /// Each cleanup step has its own try, so a failure in one step does not stop the others
        /// from running.
        /// </summary>
        public void Dispose()
        {
            DebugWriter.MarkMethodEntry(DebugCategory.FileSync, DebugMethodEntryAction.FullCSharpMethodName);

            try
            {
                // The knowledge file lock entry is released first, so a failure while disposing
                // the provider cannot leave the file locked.
                EwsMemoryState.RemoveFromLockedFileSyncKnowledgeFileNames(
                       this._instanceState.KnowledgeFileName,
                       this._instanceState.KnowledgeFileNameLockGuid);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }

            // The FileSyncProvider is exactly what it sounds like
            // It provides nothing more...You have to manually dispose
            try
            {
                if (this._internalProvider != null)
                {
                    // Preview events are detached while PreviewMode can still be read. Detaching
                    // after disposal or nulling would skip it.
                    DetachPreviewEvents();

                    this._internalProvider.Dispose();
                    // The provider field is set to null, so a second Dispose skips this block and
                    // IdFormats then returns null.
                    this._internalProvider = null;
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }

            // Loop through and dispose _fileDataRetrieverLookUp
            try
            {
                // Clear the _fileDataRetriever lookup, take no prisoners!
                if (this._fileDataRetrieverLookUp != null)
                {
                    // Dispose is called through BaseFileDataRetriever, so every stored retriever
                    // must be of that type. The lookup is emptied afterwards, so a second Dispose
                    // releases nothing again.
                    foreach (ClassicFileDataRetriever fileDataRetriever in this._fileDataRetrieverLookUp.Values)
                    {
                        ((BaseFileDataRetriever)fileDataRetriever).Dispose();
                    }

                    this._fileDataRetrieverLookUp.Clear();
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        #endregion IDisposable Implementation

        #endregion Methods

        #region Properties

        /// <summary>
        /// This state holds the remote callbacks, preview changes and lock data that SetDelegates
        /// and SetUp rely on.
        /// </summary>
        public InitiatingServerLocalFileSyncProviderState InstanceState
        {
            get
            {
                return this._instanceState;
            }
        }

        /// <summary>
        /// Gets Session Statistics
        /// </summary>
        public List<SyncSessionStatistics> SessionStatistics
        {
            // This list holds one entry for each batch that was processed successfully, in the
            // order the batches were processed.
            get { return _sessionStatistics; }
        }

        /// <summary>
        /// Gets the provider object
        /// </summary>
        /// <remarks>Used for testing</remarks> 
        public FileSyncProvider Provider
        {
            get { return _internalProvider; }
        }

        public override SyncIdFormatGroup IdFormats
        {
            get
            {
                // The property returns null until a constructor with parameters or SetUp has
                // created the provider, and again after Dispose.
                if (this._internalProvider == null)
                {
                    return null;
                }

                return this._internalProvider.IdFormats;
            }
        }

        #endregion Properties
    }
}
