/*
 * Wraps an inner Extended FileSyncProvider so the local file tree can act as a knowledge-based
 * sync peer. Each sync call is forwarded to that inner provider and bracketed by start/end events
 * from PeerServerLocalFileSyncProviderState and by debug entry/exit markers. GetChangeBatch wraps
 * the inner change data retriever in a HashModeCachedChangeDataRetriever. ProcessChangeBatch then
 * copies the remote hash, attribute and stream delegates from the shared instance state into that
 * wrapper and its cached file retrievers before the inner provider applies the batch. A session
 * runs through construction, DetectChangesTask, BeginSession, batch calls, EndSession and Dispose.
 * Both full-enumeration entry points always throw.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Microsoft.Synchronization.Files.Extended;
using Microsoft.Synchronization.MetadataStorage.Extended;
using Microsoft.Synchronization.Extended;

using Jallavik.FileSync.Common;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using System.Threading;
using System.IO;

namespace Jallavik.FileSync.Framework
{
    /// <summary>
    /// This provider serves the local file system contents to the remote
    /// SyncTool provider, by wrapping the known File Synchronization Framework
    /// Sync Provider, FileSyncProvider.
    /// This is used when going "hash-codes" route to compare file system contents
    /// for updates made on the server.
    /// </summary>
    public class HashModePeerServerLocalFileSyncProvider : KnowledgeSyncProvider, IDisposable
    {
        /// <summary>
        /// Backs the ChangeDataRetriever property only; GetChangeBatch builds and returns its own
        /// wrapper without storing it here.
        /// </summary>
        HashModeCachedChangeDataRetriever myChangeDataRetriever;

        /// <summary>
        /// State shared across calls: root path, basic profile, remote retriever delegates,
        /// IsRemotePathFolder and the ChangeApplierInfo captured at session end; GetChangeBatch,
        /// SetDelegates and EndSession all read or write it.
        /// </summary>
        PeerServerLocalFileSyncProviderState _instanceState = new PeerServerLocalFileSyncProviderState();

        /// <summary>
        /// Receives every sync operation. Dispose sets it to null, and most members dereference it
        /// without a check, so they must not be called after Dispose.
        /// </summary>
        Microsoft.Synchronization.Files.Extended.FileSyncProvider _internalProvider;

        /// <summary>
        /// Backing stores for the ConflictPolicy, SyncCallbacks and SyncSessionStatistics
        /// properties; ProcessChangeBatch works from its own parameters rather than these fields.
        /// </summary>
        private Microsoft.Synchronization.Extended.ConflictResolutionPolicy myResolutionPolicy;
        private Microsoft.Synchronization.Extended.SyncCallbacks mySyncCallbacks;
        private Microsoft.Synchronization.Extended.SyncSessionStatistics mySessionStatistics;

        /// <summary>
        /// Filled by BeginSession through the Session property. The two-argument EndSession hands
        /// this stored context, not its own argument, to the inner provider.
        /// </summary>
        private Microsoft.Synchronization.Extended.SyncSessionContext sessionContext;

        /// <summary>
        /// SetDelegates copies this delegate onto every cached file retriever, so it must be
        /// assigned before ProcessChangeBatch; otherwise those retrievers receive null.
        /// NonSerialized keeps the delegate out of formatter serialization.
        /// </summary>
        [NonSerialized]
        public Func<BaseFileDataRetriever, Stream> GetRemoteFileStream;

        /// <summary>
        /// Instantiates this instance.
        /// </summary>
        /// <param name="replicaId">The replica id.</param>
        /// <param name="rootDirectoryPath">The root directory path.</param>
        public HashModePeerServerLocalFileSyncProvider(Guid replicaId, string rootDirectoryPath, bool previewMode = false)
        {
            // Only the root path is recorded. BasicProfile stays at whatever the state object
            // holds by default, unlike the longer constructor, and that value flows into
            // GetChangeBatch and SetDelegates.
            _instanceState.RootDirectoryPath = rootDirectoryPath;
            // The metadata and temp locations are left to FileSyncProvider's defaults; PreviewMode
            // is passed straight through to the inner provider.
            _internalProvider = new Microsoft.Synchronization.Files.Extended.FileSyncProvider(replicaId, rootDirectoryPath)
            {
                PreviewMode = previewMode
            };
            // Logs the identity of the new inner provider under the remfilesync category for
            // tracing later session calls.
            DebugWriter.WriteLine("remfilesync", "Created _internalProvider with replicaId=" + replicaId + ", rootDirectoryPath=" + rootDirectoryPath);
        }

        /// <summary>
        /// Construcctor. Instantiates this instance.
        /// </summary>
        /// <param name="replicaId">The replica id.</param>
        /// <param name="rootDirectoryPath">The root directory path.</param>
        /// <param name="scopeFilter">The scope filter.</param>
        /// <param name="fileSyncOptions">The file sync options.</param>
        /// <param name="metaDataDirectoryPath">The meta data directory path.</param>
        /// <param name="metaDataFileName">Name of the meta data file.</param>
        /// <param name="tempDirectoryPath">The temp directory path.</param>
        /// <param name="pathToSaveConflictLoserFiles">The path to save conflict loser files.</param>
        /// <param name="_basicProfile">The _basic profile.</param>
        public HashModePeerServerLocalFileSyncProvider(
            Guid replicaId, string rootDirectoryPath,
            Microsoft.Synchronization.Files.Extended.FileSyncScopeFilter scopeFilter, Microsoft.Synchronization.Files.Extended.FileSyncOptions fileSyncOptions,
           string metaDataDirectoryPath, string metaDataFileName, string tempDirectoryPath, string pathToSaveConflictLoserFiles, ISyncProfile _basicProfile, bool previewMode = false)
        {
            // Stored so GetChangeBatch and SetDelegates can build profile objects from it later.
            _instanceState.BasicProfile = _basicProfile;
            _instanceState.RootDirectoryPath = rootDirectoryPath;

            DebugWriter.WriteLine("filesync", "*****************************************************************************");
            // Each argument goes through ReadSafe.GetString before concatenation, so the whole
            // configuration lands on one log line between the two star banners.
            DebugWriter.WriteLine("filesync", "Creating FileSyncProvider with parameters: replicaId=" + ReadSafe.GetString(replicaId) +
                ", rootDirectoryPath=" + ReadSafe.GetString(rootDirectoryPath) +
                ", scopeFilter=" + ReadSafe.GetString(scopeFilter) +
                ", fileSyncOptions=" + ReadSafe.GetString(fileSyncOptions) + ", " +
                "metaDataDirectoryPath=" + ReadSafe.GetString(metaDataDirectoryPath) +
                ", metaDataFileName=" + ReadSafe.GetString(metaDataFileName) +
                ", tempDirectoryPath=" + ReadSafe.GetString(tempDirectoryPath) +
                ", pathToSaveConflictLoserFiles=" + ReadSafe.GetString(pathToSaveConflictLoserFiles));
            DebugWriter.WriteLine("filesync", "*****************************************************************************");

            // The explicit metadata directory and file name given here are the ones
            // DetectChangesTask later combines to find the metadata file it cleans.
            _internalProvider = new Microsoft.Synchronization.Files.Extended.FileSyncProvider(replicaId, rootDirectoryPath,
                scopeFilter, fileSyncOptions,
                metaDataDirectoryPath, metaDataFileName, tempDirectoryPath, pathToSaveConflictLoserFiles)
            {
                PreviewMode = previewMode
            };

            // Marks that construction of the inner provider finished without throwing.
            DebugWriter.WriteLine("remfilesync", "Completed");
        }

        /// <summary>
        /// Hands DetectChangesTask to WorkParallelizer.ExecuteWithWait at ThreadPriority.Highest
        /// instead of running it on the caller's thread directly.
        /// </summary>
        public void RunDetectChangesTask()
        {
            WorkParallelizer.ExecuteWithWait(DetectChangesTask, ThreadPriority.Highest);
        }

        /// <summary>
        /// Cleans the inner provider's metadata file, then runs change detection. Both steps sit
        /// inside the outer try, so the method completion marker is written even if either throws.
        /// </summary>
        public void DetectChangesTask()
        {
            DebugWriter.MarkMethodEntry("filesync");
            try
            {
                // Builds the full metadata path from the inner provider's properties.
                // KnowledgeFileCleaner.CleanMetadataFiles receives it before DetectChanges, so
                // whatever that cleaning does happens ahead of detection.
                string fileToBeDeleted = Path.Combine(_internalProvider.MetadataDirectoryPath, _internalProvider.MetadataFileName);
                KnowledgeFileCleaner.CleanMetadataFiles(new List<string> { fileToBeDeleted });
                DebugWriter.WriteLine("filesync", "Completed CleanMetadataFiles()");

                try
                {
                    // Set just before detection and cleared in the finally below, so the flag
                    // cannot stay true after DetectChanges throws.
                    ServiceSyncStatus.RemoteClientDetectingChanges = true;
                    // This counter is also incremented by each DetectingChanges event handled
                    // below, but those handlers are only attached during ProcessChangeBatch.
                    JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncDetectingChangeCounter();

                    // Paired with the false-valued event in the finally block, so listeners always
                    // see a matching end for this start.
                    PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, true);
                    _internalProvider.DetectChanges();

                    DebugWriter.WriteLine("filesync", "Completed DetectChanges()");
                }
                finally
                {
                    // Runs whether or not DetectChanges succeeded; the exception, if any, still
                    // propagates to the caller.
                    ServiceSyncStatus.RemoteClientDetectingChanges = false;
                    PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, false);
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("filesync");
            }
        }

        /// <summary>
        /// Gets the id formats.
        /// </summary>
        /// <value>The id formats.</value>
        public override SyncIdFormatGroup IdFormats
        {
            get
            {
                // The wrapper exposes exactly the inner provider's ID formats, so item IDs in
                // batches match what the inner provider produces.
                return _internalProvider.IdFormats;
            }
        }

        /// <summary>
        /// Initializes the begin session.
        /// </summary>
        /// <param name="position">The position.</param>
        /// <param name="syncSessionContext">The sync session context.</param>
        public override void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext)
        {
            // The start event fires before the debug entry marker. Its matching end event fires in
            // finally, so it is raised even when the inner BeginSession throws.
            PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Starting Session", DateTime.UtcNow, true);
            DebugWriter.MarkMethodEntry("remfilesync");
            try
            {
                // Session is stored only after the inner BeginSession returns. If that call
                // throws, Session keeps its previous value.
                _internalProvider.BeginSession(position, syncSessionContext);
                Session = syncSessionContext;
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("remfilesync");
                PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Starting Session", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Ends the sync session that comes with SyncFramework.
        /// </summary>
        public override void EndSession(SyncSessionContext syncSessionContext)
        {
            // Single-argument session end: logs status, records ChangeApplierInfo in instance
            // state, then ends the inner session; any failure is logged, passed to the "Log
            // Policy" handler and rethrown.
            PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, true);
            DebugWriter.MarkMethodEntry("remfilesync");
            try
            {
                // This null check guards only the status log line.
                if (syncSessionContext != null && syncSessionContext.SyncSessionStatus != null)
                {
                    ConsoleWriter.WriteLine(syncSessionContext.SyncSessionStatus);
                }

                // Requires syncSessionContext and its ChangeApplierInfo to be non-null. The bytes
                // are copied one by one into a fresh array of equal length; a 4-byte value yields
                // a new byte[4] holding the same four bytes.
                _instanceState.ChangeApplierInfo = new byte[syncSessionContext.ChangeApplierInfo.Length];
                for (int i = 0; i < syncSessionContext.ChangeApplierInfo.Length; ++i)
                {
                    _instanceState.ChangeApplierInfo[i] = syncSessionContext.ChangeApplierInfo[i];
                }

                // The null check covers a provider that Dispose has already released.
                if (_internalProvider != null)
                {
                    _internalProvider.EndSession(syncSessionContext);
                }
            }
            catch (Exception ex)
            {
                // Logs the exception with the context, routes it through the Enterprise Library
                // "Log Policy", then `throw;` rethrows it with its original stack trace.
                ConsoleWriter.WriteLine(ex, syncSessionContext);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("remfilesync");
                PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Ends the session with knowledge synchronization.
        /// </summary>
        /// <param name="syncSessionContext">The sync session context.</param>
        /// <param name="isDownload"></param>
        /// <remarks>Ends the knowledge-enabled session. One are supposed to call this after processing the merged incremental
        /// changes from the client.</remarks>
        public void EndSession(SyncSessionContext syncSessionContext, bool isDownload)
        {
            // Overload for the knowledge-enabled flow. Unlike the single-argument version, it does
            // not copy ChangeApplierInfo, and it ends the inner session only for downloads.
            PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, true);
            DebugWriter.MarkMethodEntry("remfilesync");
            try
            {
                if (syncSessionContext != null && syncSessionContext.SyncSessionStatus != null)
                {
                    ConsoleWriter.WriteLine(syncSessionContext.SyncSessionStatus);
                }

                // When isDownload is false, the inner provider's session is left open. When true,
                // the context saved by BeginSession is used rather than the syncSessionContext
                // argument.
                if (isDownload)
                {
                    _internalProvider.EndSession(Session);
                }
            }
            catch (Exception ex)
            {
                // isDownload is included in the log so failures of the two paths can be told
                // apart.
                ConsoleWriter.WriteLine(ex, syncSessionContext, isDownload);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("remfilesync");
                PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Gets the change batch.
        /// </summary>
        /// <param name="batchSize">Size of the batch.</param>
        /// <param name="destinationKnowledge">The destination knowledge.</param>
        /// <param name="changeDataRetriever">The change data retriever.</param>
        /// <returns>The change-batch.</returns>
        public override ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever)
        {
            // Fetches a batch from the inner provider and replaces the out retriever with a
            // HashModeCachedChangeDataRetriever. ProcessChangeBatch later recognises that wrapper
            // and wires it up.
            DebugWriter.MarkMethodEntry("remfilesync");
            PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Change Batch", DateTime.UtcNow, true);
            try
            {
                object retriever;
                // The inner provider decides the batch contents from batchSize and
                // destinationKnowledge; this wrapper does not filter them.
                ChangeBatch changeBatch = _internalProvider.GetChangeBatch(batchSize, destinationKnowledge, out retriever);
                // The `as` cast yields null if the inner retriever is not an IChangeDataRetriever.
                // The wrapper also receives the batch, the root path and a profile built by
                // SyncProfileHelper.GetBasicSyncProfileCopy from the stored BasicProfile.
                changeDataRetriever = new HashModeCachedChangeDataRetriever(retriever as IChangeDataRetriever, changeBatch, _instanceState.RootDirectoryPath,
                    SyncProfileHelper.GetBasicSyncProfileCopy(_instanceState.BasicProfile));
                return changeBatch;
            }
            catch (Exception ex)
            {
                // Logs the inputs and applies the "Log Policy" handler before rethrowing. The out
                // parameter is never assigned on this path because the exception leaves the
                // method.
                ConsoleWriter.WriteLine(ex, batchSize, destinationKnowledge);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("remfilesync");
                PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Change Batch", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Gets the full enumeration change batch.
        /// </summary>
        /// <param name="batchSize">Size of the batch.</param>
        /// <param name="lowerEnumerationBound">The lower enumeration bound.</param>
        /// <param name="knowledgeForDataRetrieval">The knowledge for data retrieval.</param>
        /// <param name="changeDataRetriever">The change data retriever.</param>
        /// <returns>Full Enumeration Change Batch.</returns>
        public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(uint batchSize, SyncId lowerEnumerationBound, SyncKnowledge knowledgeForDataRetrieval, out object changeDataRetriever)
        {
            // Always throws NotImplementedException after logging it and passing it through the
            // "Log Policy" handler, so any session that needs full enumeration fails here.
            var ex = new NotImplementedException();
            ConsoleWriter.WriteLine(ex, batchSize, lowerEnumerationBound, knowledgeForDataRetrieval);
            ExceptionPolicy.HandleException(ex, "Log Policy");
            throw ex;
        }

        /// <summary>
        /// Gets the sync batch parameters.
        /// </summary>
        /// <param name="batchSize">Size of the batch.</param>
        /// <param name="knowledge">The knowledge.</param>
        public override void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            // Pure pass-through of the inner provider's batch size and knowledge, wrapped in the
            // usual start/end events and debug markers.
            DebugWriter.MarkMethodEntry("remfilesync");
            PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Sync Batch Params", DateTime.UtcNow, true);
            try
            {
                // Both out parameters are assigned by the inner call. On failure, the exception is
                // only written to the console before rethrow; no exception policy is applied here.
                _internalProvider.GetSyncBatchParameters(out batchSize, out knowledge);
                return;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("remfilesync");
                PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Sync Batch Params", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Processes the change batch.
        /// </summary>
        /// <param name="resolutionPolicy">The resolution policy.</param>
        /// <param name="sourceChanges">The source changes.</param>
        /// <param name="changeDataRetriever">The change data retriever.</param>
        /// <param name="syncCallbacks">The sync callbacks.</param>
        /// <param name="sessionStatistics">The session statistics.</param>
        public override void ProcessChangeBatch(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
            // Applies a batch to the local files through the inner provider. Logging handlers are
            // attached for just this call, and remote delegates are injected into the retriever
            // first.
            DebugWriter.MarkMethodEntry("remfilesync");
            PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Processing Change Batch", DateTime.UtcNow, true);
            try
            {
                // Null unless the retriever came from GetChangeBatch above. In that case
                // SetDelegates does nothing and the inner provider gets the object unchanged.
                var cachedRetriever = changeDataRetriever as HashModeCachedChangeDataRetriever;

                // hijack/override the change applying event
                _internalProvider.AppliedChange += new EventHandler<AppliedChangeEventArgs>(_internalProvider_AppliedChange);
                // Each handler only logs and bumps performance counters. They are attached per
                // call and removed in finally, so they are active only while this batch is
                // applied.
                _internalProvider.ApplyingChange += new EventHandler<ApplyingChangeEventArgs>(_internalProvider_ApplyingChange);
                _internalProvider.CopyingFile += new EventHandler<CopyingFileEventArgs>(_internalProvider_CopyingFile);
                _internalProvider.DetectedChanges += new EventHandler<DetectedChangesEventArgs>(_internalProvider_DetectedChanges);
                _internalProvider.DetectingChanges += new EventHandler<DetectingChangesEventArgs>(_internalProvider_DetectingChanges);
                _internalProvider.SkippedChange += new EventHandler<SkippedChangeEventArgs>(_internalProvider_SkippedChange);
                _internalProvider.SkippedFileDetect += new EventHandler<SkippedFileDetectEventArgs>(_internalProvider_SkippedFileDetect);

                // The destination callbacks only write diagnostic lines; none of them changes the
                // event arguments or the outcome.
                _internalProvider.DestinationCallbacks.FullEnumerationNeeded += new EventHandler<FullEnumerationNeededEventArgs>(DestinationCallbacks_FullEnumerationNeeded);
                _internalProvider.DestinationCallbacks.ItemChangeSkipped += new EventHandler<ItemChangeSkippedEventArgs>(DestinationCallbacks_ItemChangeSkipped);
                _internalProvider.DestinationCallbacks.ItemChanging += new EventHandler<ItemChangingEventArgs>(DestinationCallbacks_ItemChanging);
                _internalProvider.DestinationCallbacks.ItemConflicting += new EventHandler<ItemConflictingEventArgs>(DestinationCallbacks_ItemConflicting);
                _internalProvider.DestinationCallbacks.ItemConstraint += new EventHandler<ItemConstraintEventArgs>(DestinationCallbacks_ItemConstraint);
                _internalProvider.DestinationCallbacks.ProgressChanged += new EventHandler<SyncStagedProgressEventArgs>(DestinationCallbacks_ProgressChanged);

                // Must run before the inner ProcessChangeBatch, because file data is pulled
                // through the retriever during that call and needs the remote hash, attribute and
                // stream delegates already set.
                SetDelegates(cachedRetriever);
                // Passes the original object, which is the same reference as cachedRetriever when
                // the cast succeeded.
                _internalProvider.ProcessChangeBatch(resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics);
            }
            catch (ArgumentException ae)
            {
                // Argument errors get their own catch, but it is handled exactly like the general
                // case below: console log with all inputs, then rethrow.
                ConsoleWriter.WriteLine(ae, resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics);
                throw;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics);
                throw;
            }
            finally
            {
                // Removing with a new delegate instance works because delegates compare equal when
                // they share target and method. Doing it in finally keeps handlers from stacking
                // up across calls and logging each event several times.
                _internalProvider.AppliedChange -= new EventHandler<AppliedChangeEventArgs>(_internalProvider_AppliedChange);
                _internalProvider.ApplyingChange -= new EventHandler<ApplyingChangeEventArgs>(_internalProvider_ApplyingChange);
                _internalProvider.CopyingFile -= new EventHandler<CopyingFileEventArgs>(_internalProvider_CopyingFile);
                _internalProvider.DetectedChanges -= new EventHandler<DetectedChangesEventArgs>(_internalProvider_DetectedChanges);
                _internalProvider.DetectingChanges -= new EventHandler<DetectingChangesEventArgs>(_internalProvider_DetectingChanges);
                _internalProvider.SkippedChange -= new EventHandler<SkippedChangeEventArgs>(_internalProvider_SkippedChange);
                _internalProvider.SkippedFileDetect -= new EventHandler<SkippedFileDetectEventArgs>(_internalProvider_SkippedFileDetect);

                _internalProvider.DestinationCallbacks.FullEnumerationNeeded -= new EventHandler<FullEnumerationNeededEventArgs>(DestinationCallbacks_FullEnumerationNeeded);
                _internalProvider.DestinationCallbacks.ItemChangeSkipped -= new EventHandler<ItemChangeSkippedEventArgs>(DestinationCallbacks_ItemChangeSkipped);
                _internalProvider.DestinationCallbacks.ItemChanging -= new EventHandler<ItemChangingEventArgs>(DestinationCallbacks_ItemChanging);
                _internalProvider.DestinationCallbacks.ItemConflicting -= new EventHandler<ItemConflictingEventArgs>(DestinationCallbacks_ItemConflicting);
                _internalProvider.DestinationCallbacks.ItemConstraint -= new EventHandler<ItemConstraintEventArgs>(DestinationCallbacks_ItemConstraint);
                _internalProvider.DestinationCallbacks.ProgressChanged -= new EventHandler<SyncStagedProgressEventArgs>(DestinationCallbacks_ProgressChanged);
                DebugWriter.MarkMethodCompletion("remfilesync");
                PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Processing Change Batch", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Logs staged progress as reported by the destination callbacks; the arguments are read
        /// only.
        /// </summary>
        void DestinationCallbacks_ProgressChanged(object sender, SyncStagedProgressEventArgs e)
        {
            DebugWriter.WriteUnformattedLine("remfilesync", "ProgressChanged()> " + ("CompletedWork=" + e.CompletedWork
                        + ", Stage=" + e.Stage + ", TotalWork=" + e.TotalWork));
        }

        /// <summary>
        /// Dumps every side of a constraint conflict on separate lines; the conflict resolution
        /// itself is left to the inner provider.
        /// </summary>
        void DestinationCallbacks_ItemConstraint(object sender, ItemConstraintEventArgs e)
        {
            DebugWriter.WriteUnformattedLine("remfilesync", "ItemConstraint()> " + ("ConstraintConflictReason=" + e.ConstraintConflictReason
                + ",\r\n DestinationChange=" + e.DestinationChange
                + ",\r\n DestinationChangeData=" + e.DestinationChangeData
                + ",\r\n DestinationOriginalChangeData=" + e.DestinationOriginalChangeData
                + ",\r\n IsTemporary=" + e.IsTemporary
                + ", OriginalDestinationChange=" + e.OriginalDestinationChange
                + ",\r\n SourceChange=" + e.SourceChange
                + ",\r\n SourceChangeData=" + e.SourceChangeData));
        }

        /// <summary>
        /// Logs both sides of a conflicting change; no resolution action is set here.
        /// </summary>
        void DestinationCallbacks_ItemConflicting(object sender, ItemConflictingEventArgs e)
        {
            DebugWriter.WriteUnformattedLine("remfilesync", "ItemConflicting()> " + ("DestinationChange=" + e.DestinationChange
                        + ",\r\n DestinationChangeData=" + e.DestinationChangeData
                        + ",\r\n SourceChange=" + e.SourceChange
                        + ",\r\n SourceChangeData=" + e.SourceChangeData));
        }

        void DestinationCallbacks_ItemChanging(object sender, ItemChangingEventArgs e)
        {
            // Reads only fields of e.Item, so the log shows the incoming change's versions,
            // knowledge and IDs.
            DebugWriter.WriteUnformattedLine("remfilesync", "ItemChanging()> " + ("AllChangeUnitsPresent=" + e.Item.AllChangeUnitsPresent
                        + ", ChangeKind=" + e.Item.ChangeKind + ", ChangeUnitChanges=" + e.Item.ChangeUnitChanges
                        + ", ChangeVersion=" + e.Item.ChangeVersion + ", CreationVersion=" + e.Item.CreationVersion
                        + ", IsMergeTombstone=" + e.Item.IsMergeTombstone + ", ItemId=" + e.Item.ItemId
                        + ",\r\n LearnedKnowledge=" + e.Item.LearnedKnowledge
                        + ", MadeWithKnowledge=" + e.Item.MadeWithKnowledge
                        + ",\r\n MergeTombstoneWinnerId=" + e.Item.MergeTombstoneWinnerId + ", ReplicaId=" + e.Item.ReplicaId
                        + ", WorkEstimate=" + e.Item.WorkEstimate));
        }

        /// <summary>
        /// Logs the skipped change together with its recoverable error data and stage.
        /// </summary>
        void DestinationCallbacks_ItemChangeSkipped(object sender, ItemChangeSkippedEventArgs e)
        {
            DebugWriter.WriteUnformattedLine("remfilesync", "ItemChangeSkipped()> " + ("ItemChange=" + e.ItemChange
                        + ",\r\n ItemRecoverableErrorData=" + e.ItemRecoverableErrorData + ",\r\n Stage=" + e.Stage));
        }

        /// <summary>
        /// Logs only the action the framework proposes; e.Action is not changed here.
        /// </summary>
        void DestinationCallbacks_FullEnumerationNeeded(object sender, FullEnumerationNeededEventArgs e)
        {
            DebugWriter.WriteUnformattedLine("remfilesync", "FullEnumerationNeeded()> Action=" + e.Action);
        }

        /// <summary>
        /// Copies the remote retriever delegates, folder flag, stream delegate and a fresh
        /// SyncProfileActions from state into the wrapper and each cached file retriever. A null
        /// wrapper or null CacheData simply skips the work.
        /// </summary>
        private void SetDelegates(HashModeCachedChangeDataRetriever cachedRetriever)
        {
            if (cachedRetriever != null)
            {
                cachedRetriever.RemoteHashCodeRetrieverFunction = _instanceState.RemoteHashCodeRetrieverFunction;
                cachedRetriever.RemoteFileAttributesRetrieverFunction = _instanceState.RemoteFileAttributesRetrieverFunction;
                cachedRetriever.Profile = new SyncProfileActions(_instanceState.BasicProfile);

                if (cachedRetriever.CacheData != null)
                {
                    // The foreach casts every cache value to HashModeFileDataRetriever, so a value
                    // of another type throws InvalidCastException.
                    foreach (HashModeFileDataRetriever dataRetriever in cachedRetriever.CacheData.Values)
                    {
                        // Upcast to the base type, where the shared remote delegates and flags
                        // live.
                        var fileDataRetriever = ((BaseFileDataRetriever)dataRetriever);

                        fileDataRetriever.RemoteHashCodeRetrieverFunction = _instanceState.RemoteHashCodeRetrieverFunction;
                        fileDataRetriever.RemoteFileAttributesRetrieverFunction = _instanceState.RemoteFileAttributesRetrieverFunction;
                        fileDataRetriever.IsRemotePathFolder = _instanceState.IsRemotePathFolder;

                        // Every cached file retriever receives the same delegate instance held in
                        // this object's GetRemoteFileStream field.
                        fileDataRetriever.GetRemoteFileStream = GetRemoteFileStream;
                    }
                }
            }
        }

        /// <summary>
        /// Processes the full enumeration change batch.
        /// </summary>
        /// <param name="resolutionPolicy">The resolution policy.</param>
        /// <param name="sourceChanges">The source changes.</param>
        /// <param name="changeDataRetriever">The change data retriever.</param>
        /// <param name="syncCallbacks">The sync callbacks.</param>
        /// <param name="sessionStatistics">The session statistics.</param>
        public override void ProcessFullEnumerationChangeBatch(ConflictResolutionPolicy resolutionPolicy, FullEnumerationChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
            // Always throws after logging and the "Log Policy" handler; full-enumeration batches
            // are not supported.
            var ex = new NotImplementedException();
            ConsoleWriter.WriteLine(ex, resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics);
            ExceptionPolicy.HandleException(ex, "Log Policy");
            throw ex;
        }

        void _internalProvider_SkippedFileDetect(object sender, SkippedFileDetectEventArgs e)
        {
            // Counts every skipped detection, whether or not an exception accompanies it.
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncSkippedFileDetectedCounter();
            string strSkipDetectMessage = "Skipped File Detection: FilePath=" + ReadSafe.GetString(e.FilePath) + ", SkipReason=" + e.SkipReason;
            DebugWriter.WriteUnformattedLine("remfilesync", strSkipDetectMessage);

            // Only skips carrying an exception can become warnings. The message and exception text
            // are wrapped in an InternalFileSyncException for formatting.
            if (e.Exception != null)
            {
                var exceptionToDetectFileSkips = new InternalFileSyncException(strSkipDetectMessage + ". " + e.Exception.ToString());
                // Both strings are lower-cased, so the phrase match ignores case. Text containing
                // the phrase is not written as a warning, while any other exception text is.
                if (exceptionToDetectFileSkips.ToString().ToLower().IndexOf("This is a Microsoft File Sync Framework bug which can be ignored".ToLower()) == -1)
                {
                    DebugWriter.WriteLine("warning", exceptionToDetectFileSkips.ToString());
                }
            }
        }

        void _internalProvider_SkippedChange(object sender, SkippedChangeEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncSkippedChangeCounter();
            // ReadSafe.GetString is applied to both paths; ChangeType and SkipReason are
            // concatenated directly.
            string skippedChangeMsg = "Skipped File Change: ChangeType=" + e.ChangeType +
                ", CurrentFilePath=" + ReadSafe.GetString(e.CurrentFilePath) + ", NewFilePath=" + ReadSafe.GetString(e.NewFilePath) +
                ", SkipReason=" + e.SkipReason;

            // With an exception, the message appears only inside the warning and is suppressed
            // when it contains the phrase. Without one, it goes to the remfilesync log.
            if ((e.Exception != null))
            {
                var exceptionToSkipChanges = new InternalFileSyncException(skippedChangeMsg + ". " + e.Exception.ToString());
                if (exceptionToSkipChanges.ToString().ToLower().IndexOf("This is a Microsoft File Sync Framework bug which can be ignored".ToLower()) == -1)
                {
                    DebugWriter.WriteLine("warning", exceptionToSkipChanges.ToString());
                }
            }
            else
            {
                DebugWriter.WriteUnformattedLine("remfilesync", skippedChangeMsg);
            }
        }

        void _internalProvider_DetectingChanges(object sender, DetectingChangesEventArgs e)
        {
            // Counts one detecting-change event per reported directory, adding to the same counter
            // DetectChangesTask bumps.
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncDetectingChangeCounter();
            DebugWriter.WriteUnformattedLine("remfilesync", "DetectingChanges()> " + ("DirectoryPath=" + e.DirectoryPath), 3);
        }

        void _internalProvider_DetectedChanges(object sender, DetectedChangesEventArgs e)
        {
            // Logs the totals reported by the inner provider, after incrementing the
            // detected-change counter.
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncDetectedChangeCounter();
            DebugWriter.WriteUnformattedLine("remfilesync", "DetectedChanges()> " + ("TotalDirectoriesFound=" + e.TotalDirectoriesFound
                + ", TotalFilesFound=" + e.TotalFilesFound +
                ", TotalFileSize=" + e.TotalFileSize), 3);
        }

        void _internalProvider_CopyingFile(object sender, CopyingFileEventArgs e)
        {
            // Counts progress events rather than files, since the inner provider can report one
            // file several times with increasing PercentCopied.
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncCopyingFileCounter();
            DebugWriter.WriteUnformattedLine("remfilesync", "CopyingFile()> " +
                ("FilePath=" + e.FilePath + ", PercentCopied=" + e.PercentCopied), 3);
        }

        void _internalProvider_ApplyingChange(object sender, ApplyingChangeEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncApplyingChangeCounter();
            // StateExtractor.GetPropertyValues renders the current and new file data objects for
            // the log; SkipChange is only read, never set, so every change still proceeds.
            DebugWriter.WriteUnformattedLine("remfilesync", "ApplyingChange()> " + ("ChangeType=" + e.ChangeType
                + ",\r\n CurrentFileData=" + StateExtractor.GetPropertyValues(e.CurrentFileData, 200, 3)
                + ",\r\n NewFileData=" + StateExtractor.GetPropertyValues(e.NewFileData, 200, 3)
                + ",\r\n SkipChange=" + e.SkipChange), 3);
        }

        void _internalProvider_AppliedChange(object sender, AppliedChangeEventArgs e)
        {
            // Counts and logs each change the inner provider reports as applied, with old and new
            // paths.
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncAppliedChangeCounter();
            DebugWriter.WriteUnformattedLine("remfilesync", "AppliedChange()> " + ("ChangeType=" + e.ChangeType
                + ", NewFilePath=" + e.NewFilePath + ", OldFilePath=" + e.OldFilePath), 3);
        }

        /// <summary>
        /// Releases the wrapped file sync provider.
        /// </summary>
        public void Dispose()
        {
            // Exceptions from the inner Dispose are logged and handled by policy but not rethrown.
            // A second call does nothing because the field is set to null.
            try
            {
                if (_internalProvider != null)
                {
                    _internalProvider.Dispose();
                    _internalProvider = null;
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                ExceptionPolicy.HandleException(ex, "Log Policy");
            }
        }

        /// <summary>
        /// Gets the state of the instance.
        /// </summary>
        /// <value>The state of the instance.</value>
        public PeerServerLocalFileSyncProviderState InstanceState
        {
            // Callers set the remote retriever delegates and IsRemotePathFolder on this object
            // before ProcessChangeBatch, and read ChangeApplierInfo from it after EndSession.
            get { return _instanceState; }
        }

        /// <summary>
        /// Gets the provider.
        /// </summary>
        /// <value>The provider.</value>
        public Microsoft.Synchronization.Files.Extended.FileSyncProvider Provider
        {
            // Returns null once Dispose has run.
            get { return _internalProvider; }
        }

        /// <summary>
        /// Nothing in this class assigns the backing field except this setter.
        /// </summary>
        public HashModeCachedChangeDataRetriever ChangeDataRetriever
        {
            get { return myChangeDataRetriever; }
            set { myChangeDataRetriever = value; }
        }

        public ConflictResolutionPolicy ConflictPolicy
        {
            get { return myResolutionPolicy; }
            set { myResolutionPolicy = value; }
        }

        public SyncCallbacks SyncCallbacks
        {
            get { return mySyncCallbacks; }
            set { mySyncCallbacks = value; }
        }

        public SyncSessionStatistics SyncSessionStatistics
        {
            get { return mySessionStatistics; }
            set { mySessionStatistics = value; }
        }

        public SyncSessionContext Session
        {
            // Written by BeginSession and read by the two-argument EndSession when isDownload is
            // true.
            get { return sessionContext; }
            set { sessionContext = value; }
        }

    }
}
