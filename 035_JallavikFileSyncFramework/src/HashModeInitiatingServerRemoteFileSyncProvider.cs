/*
 * Acts as a sync-framework provider whose work is done by a remote file sync service over a
 * channel opened in the constructor. Initialize asks the server to create a hash-mode provider and
 * polls until it reports that the provider exists. BeginSession, GetSyncBatchParameters,
 * GetChangeBatch, ProcessChangeBatch and EndSession then forward to the matching hash-mode service
 * calls. ProcessChangeBatch uploads files first, then starts remote processing and polls for its
 * status. The methods share the channel, the stored profile and counters through _instanceState,
 * and share the session context that BeginSession stores. Dispose closes the remote session and
 * releases the channel.
 */
using Jallavik.FileSync.Common;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Synchronization.Extended;
using Microsoft.Synchronization.Files.Extended;
using System;
using System.Collections.Generic;
using System.IO;
using System.ServiceModel;

namespace Jallavik.FileSync.Framework
{
    /// <summary>
    /// Pairs with a local hash-mode provider that the caller supplies; this class only reaches it
    /// for change detection, and sends everything else to the remote service.
    /// </summary>
    public class
        HashModeInitiatingServerRemoteFileSyncProvider
        : KnowledgeSyncProvider, IDisposable
    {
        /// <summary>
        /// Set by BeginSession and read by ProcessChangeBatch for ChangeApplierInfo and by the
        /// LocalToRemote branch of EndSession. After each batch it is updated with the
        /// ChangeApplierInfo the server returns. Dispose clears it. ProcessChangeBatch therefore
        /// requires BeginSession to have run first.
        /// </summary>
        private SyncSessionContext syncSessionContext;
        /// <summary>
        /// Gains one entry for each ProcessChangeBatch whose status polling produced a reply. The
        /// shown code never clears it, so it spans every batch this instance processed.
        /// </summary>
        private List<SyncSessionStatistics> _sessionStatistics = new List<SyncSessionStatistics>();
        /// <summary>
        /// Holds the channel manager, service client, stored profile, bidirectional end counter,
        /// skipped-change list and retriever callbacks. The same object is handed to the parallel
        /// uploader, so both see the same client and profile.
        /// </summary>
        private InitiatingServerRemoteFileSyncProviderState _instanceState = new InitiatingServerRemoteFileSyncProviderState();
        /// <summary>
        /// Used only by RunLocalProviderDetectChangesTask.
        /// </summary>
        private HashModeInitiatingServerLocalFileSyncProvider _initiatingServerFileSyncLocalProvider;

        /// <summary>
        /// Is copied onto every cached file retriever each time SetDelegates runs. Retrievers bound
        /// earlier keep whatever value was set at that time, including null.
        /// </summary>
        [NonSerialized]
        public Func<BaseFileDataRetriever, Stream> GetRemoteFileStream;

        /// <summary>
        /// Constructs an InitiatingServerRemoteFileSyncProvider object that will be used to
        /// facilitate synchronization.
        /// </summary>
        /// <param name="remoteFolderPath">Path of the remote
        /// folder that will participate in synchronization.</param>
        /// <param name="_basicProfile">Profile on which to operate</param>
        public
            HashModeInitiatingServerRemoteFileSyncProvider(string remoteFolderPath, ISyncProfileActions _basicProfile, HashModeInitiatingServerLocalFileSyncProvider localProvider)
        {
            // Any failure while building the provider is written to the console, passed to the
            // "Log Policy" handler and rethrown, so the caller never receives a half-built
            // instance.
            try
            {
                _initiatingServerFileSyncLocalProvider = localProvider;
                _instanceState.RemoteFolderPath = remoteFolderPath;
                // Later reads of SyncDirection, RemoteUrl and RemoteServerName use this stored
                // object, not the _basicProfile argument.
                _instanceState.BasicProfile = _basicProfile.GetBasicSyncProfileCopy(_basicProfile.RequestState);

                        // Every DebugWriter call in this class writes under a category such as
                        // "remfilesyncclient" or "filesync". The service URL below is derived from
                        // the profile's RemoteUrl by ServerUrlParser.
                        DebugWriter.WriteLine(
                            "remfilesyncclient",
                            "Going to ChannelManager<IFileSyncServiceChannel>.GetChannel()");                
                try
                {

                // When EnableNonSSLEndpoints is true, the overload that takes
                // WSMessageEncoding.Mtom is used; otherwise the overload that takes false is used.
                _instanceState.FileSyncServiceClient =
                    EwsMemoryState.EnableNonSSLEndpoints ?
                    _instanceState.ChannelManager.GetCustomChannel(ServerUrlParser.GetFileSyncServiceUrl(_basicProfile.RemoteUrl), _basicProfile.RemoteServerName, WSMessageEncoding.Mtom) :
                    _instanceState.ChannelManager.GetCustomChannel(ServerUrlParser.GetFileSyncServiceUrl(_basicProfile.RemoteUrl), _basicProfile.RemoteServerName, false);
                }
                catch (InvalidOperationException ex)
                {
                    // An InvalidOperationException on the first attempt is logged and the channel
                    // is requested once more with identical arguments. A second failure of any
                    // kind reaches the outer catch and is rethrown.
                    ConsoleWriter.WriteLine(ex);
                    _instanceState.FileSyncServiceClient =
                        EwsMemoryState.EnableNonSSLEndpoints ?
                        _instanceState.ChannelManager.GetCustomChannel(ServerUrlParser.GetFileSyncServiceUrl(_basicProfile.RemoteUrl), _basicProfile.RemoteServerName, WSMessageEncoding.Mtom) :
                        _instanceState.ChannelManager.GetCustomChannel(ServerUrlParser.GetFileSyncServiceUrl(_basicProfile.RemoteUrl), _basicProfile.RemoteServerName, false);
                }
                                DebugWriter.WriteLine(
                            "remfilesyncclient",
                            "Completed ChannelManager<IFileSyncServiceChannel>.GetChannel()");
                // This flag is set only once a channel was obtained; if channel creation throws,
                // the profile is never marked as a remote site.
                _instanceState.BasicProfile.IsRemoteSite = true;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        /// <summary>
        /// Runs after construction and before BeginSession. It makes the server create its
        /// hash-mode provider, then blocks while polling until the server reports that creation has
        /// completed.
        /// </summary>
        public void Initialize(FileSyncOptions fileSyncOptions,
            FolderToSync folderToSync,
            string localFolderPath,
            string remoteFolderPath)
        {
            // Every operation in this class raises the same event name with true on entry and with
            // false in a finally block, so listeners see the end of a step even when it fails.
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, true);
            try
            {   
                        DebugWriter.WriteLine(
                            "remfilesyncclient",
                            string.Format("Going to: _instanceState.FileSyncServiceClient.CreateProviderForSyncSession() with fileSyncOptions={0}, folderToSync={1}", fileSyncOptions, folderToSync));
                try
                {
                // First attempt to have the server build its provider for the stored profile, the
                // folder and both folder paths.
                _instanceState.FileSyncServiceClient.CreateProviderForHashModeSyncSession(_instanceState.BasicProfile, folderToSync, fileSyncOptions, localFolderPath, remoteFolderPath);
                        DebugWriter.WriteLine(
                            "remfilesyncclient",
                            "Completed: CreateProviderForHashModeSyncSession()");
                }
                catch (ServerTooBusyException ex)
                {
                    // Only ServerTooBusyException gets a retry. It is logged with the options and
                    // folder, the thread sleeps 30 seconds, and the call is made once more. A
                    // second busy reply or any other exception reaches the outer catch.
                    ConsoleWriter.WriteLine(
                        ex,
                        args: new object[] { fileSyncOptions, folderToSync });
                    DebugWriter.WriteLine(
                        "remfilesyncclient", "Sleeping for 30 seconds before retry.");
                    System.Threading.Thread.Sleep(30000);
                    _instanceState.FileSyncServiceClient.CreateProviderForHashModeSyncSession(_instanceState.BasicProfile, folderToSync, fileSyncOptions, localFolderPath, remoteFolderPath);
                    DebugWriter.WriteLine(
                        "remfilesyncclient",
                        "Completed: CreateProviderForHashModeSyncSession()");
                }    

                // The flag is reset before polling so that a true value left from an earlier run
                // cannot end the loop before the server has answered for this session.
                _instanceState.CreateProviderForSyncSessionCallCompleted = false;

                // The helper is constructed with the values 2 and 120, and it interprets both. It
                // repeatedly runs the delegate below while the condition holds.
                TimedStatusRemoteCallHelper _timedNTimesHelper =
                    new TimedStatusRemoteCallHelper(2,
                    120);

                // Polling continues while the last answer from the server says provider creation
                // has not completed.
                Func<bool> _unCompletedCondition =
                                delegate()
                                {
                                    return
                                        !_instanceState.CreateProviderForSyncSessionCallCompleted;
                                };

                // Each attempt asks the server whether creation finished, stores the answer in the
                // shared flag and counts one WCF call. It always reports success, so only the
                // condition above decides when polling stops.
                Func<TimedStatusRemoteCallHelper.RemoteCallMethodResult> _timedNTimesDelegate =
                        delegate()
                        {
                            _instanceState.CreateProviderForSyncSessionCallCompleted =
                            _instanceState.FileSyncServiceClient.CreateProviderForSyncSessionCallCompleted(_instanceState.BasicProfile);
                            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                            return TimedStatusRemoteCallHelper.RemoteCallMethodResult.success;
                        };
                DebugWriter.WriteLine(
                    "remfilesyncclient",
                    "Going to: MakeTimedRemoteCalls()");
                _timedNTimesHelper.MakeTimedRemoteCalls(
                    _unCompletedCondition,
                    _timedNTimesDelegate);
                        DebugWriter.WriteLine(
                            "remfilesyncclient",
                            "Completed: MakeTimedRemoteCalls()");
                return;
            }
            catch (Exception ex)
            {
                // Failures are logged together with the options and folder, passed to the "Log
                // Policy" handler and rethrown to the caller.
                ConsoleWriter.WriteLine(
                    ex,
                    args: new object[] { fileSyncOptions, folderToSync });
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Runs change detection on the local provider, bracketed by the "Detecting Changes"
        /// events. There is no catch here, so exceptions from the local provider propagate
        /// unlogged, after the end event is raised.
        /// </summary>
        public void RunLocalProviderDetectChangesTask()
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                "Detecting Changes", DateTime.UtcNow, true);

            try
            {
                DebugWriter.WriteLine(
                    "filesync",
                    "Going to: _initiatingServerFileSyncLocalProvider.RunDetectChangesTask()");
                _initiatingServerFileSyncLocalProvider.RunDetectChangesTask();
            }
            finally
            {
                DebugWriter.WriteLine(
                    "filesync",
                    "Completed: _initiatingServerFileSyncLocalProvider.RunDetectChangesTask()");
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Every read is a remote call to the service; the result is not cached. GetChangeBatch
        /// reads this property once per batch to deserialize the batch it receives.
        /// </summary>
        public override SyncIdFormatGroup IdFormats
        {
            get
            {
                DebugWriter.MarkMethodEntry("filesync");

                return _instanceState.FileSyncServiceClient.GetHashModeIdFormats();
            }
        }

        /// <summary>
        /// This method gets called on the source side.
        /// </summary>
        /// <param name="position"></param>
        /// <param name="syncSessionContext"></param>
        public override void BeginSession(
            SyncProviderPosition position,
            SyncSessionContext syncSessionContext)
        {
            // Forwards the provider position and the context's forgotten-knowledge range bounds
            // and ChangeApplierInfo to the remote session. It stores the context first, because
            // later steps read it.
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                "Starting Session", DateTime.UtcNow, true);

            try
            {
                if (_instanceState.FileSyncServiceClient == null)
                {
                    // After Dispose has set the client to null, a new channel is opened from the
                    // stored profile's RemoteUrl and RemoteServerName. The encoding is chosen by
                    // the same EnableNonSSLEndpoints switch as in the constructor.
                    _instanceState.FileSyncServiceClient =
                        EwsMemoryState.EnableNonSSLEndpoints ?
                    _instanceState.ChannelManager.GetCustomChannel(_instanceState.BasicProfile.RemoteUrl, _instanceState.BasicProfile.RemoteServerName, WSMessageEncoding.Mtom) :
                    _instanceState.ChannelManager.GetCustomChannel(_instanceState.BasicProfile.RemoteUrl, _instanceState.BasicProfile.RemoteServerName, false);
                }
                // Must be stored before ProcessChangeBatch runs, because that method reads
                // ChangeApplierInfo from this field without a null check.
                this.syncSessionContext = syncSessionContext;

                // Each remote call in this class is preceded by a perf-counter increment and a
                // server-being-called event that carries the remote address and operation name.
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(
                    _instanceState.FileSyncServiceClient.RemoteAddress,
                    "BeginSession()",
                    DateTime.UtcNow);

                _instanceState.FileSyncServiceClient.BeginHashModeSession(position, syncSessionContext.ForgottenKnowledgeRecoveryRangeLowerBound, syncSessionContext.ForgottenKnowledgeRecoveryRangeUpperBound, syncSessionContext.ChangeApplierInfo);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                    "Starting Session", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// This method gets called on the destination side.
        /// </summary>
        /// <param name="syncSessionContext"></param>
        public override void EndSession(
            SyncSessionContext syncSessionContext)
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                "Ending Session", DateTime.UtcNow, true);

            try
            {
                // A null context or a null status is tolerated here; the status is only logged.
                if (syncSessionContext != null && syncSessionContext.SyncSessionStatus != null)
                {
                    ConsoleWriter.WriteLine(
                        syncSessionContext.SyncSessionStatus);
                }

                // Without a client, for example after Dispose, there is no remote session to end.
                // The method returns, and the finally block still raises the end event.
                if (_instanceState.FileSyncServiceClient == null)
                {
                    return;
                }

                // Directions other than RemoteToLocal always end with EndHashModeSession.
                // RemoteToLocal ends with BiDirectionalEndHashModeSession only while
                // SyncCountForBidirectional is 0. Example: the first RemoteToLocal end takes the
                // else branch and raises the count to 1. A second end on the same state then sees
                // 1 and calls EndHashModeSession with the passed context.
                if (_instanceState.BasicProfile.SyncDirection != SyncDirection.RemoteToLocal ||
                    (_instanceState.BasicProfile.SyncDirection == SyncDirection.RemoteToLocal && _instanceState.SyncCountForBidirectional > 0))
                {
                    // Only the LocalToRemote branch sends the context stored by BeginSession. The
                    // other branches send the context passed to this call.
                    if (_instanceState.BasicProfile.SyncDirection == SyncDirection.LocalToRemote)
                    {
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                        InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(
                            _instanceState.FileSyncServiceClient.RemoteAddress,
                            "EndSession()",
                            DateTime.UtcNow);
                        _instanceState.FileSyncServiceClient.EndHashModeSession(this.syncSessionContext.ForgottenKnowledgeRecoveryRangeLowerBound, this.syncSessionContext.ForgottenKnowledgeRecoveryRangeUpperBound, this.syncSessionContext.ChangeApplierInfo);
                    }
                    else
                    {
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                        InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(
                            _instanceState.FileSyncServiceClient.RemoteAddress,
                            "EndSession()",
                            DateTime.UtcNow);
                        _instanceState.FileSyncServiceClient.EndHashModeSession(syncSessionContext.ForgottenKnowledgeRecoveryRangeLowerBound, syncSessionContext.ForgottenKnowledgeRecoveryRangeUpperBound, syncSessionContext.ChangeApplierInfo);
                    }
                }
                else
                {
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(
                        _instanceState.FileSyncServiceClient.RemoteAddress,
                        "BiDirectionalEndSession()",
                        DateTime.UtcNow);

                    _instanceState.FileSyncServiceClient.BiDirectionalEndHashModeSession(syncSessionContext.ForgottenKnowledgeRecoveryRangeLowerBound, syncSessionContext.ForgottenKnowledgeRecoveryRangeUpperBound, syncSessionContext.ChangeApplierInfo);

                    // The count rises only after the remote call returns. If
                    // BiDirectionalEndHashModeSession throws, the count stays at 0 and the next
                    // end takes this branch again.
                    _instanceState.SyncCountForBidirectional++;
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                    "Ending Session", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Gets the batch of changes that will be applied to the replica that is represented
        /// by the ChangeApplier object. To set or get a batch of changes, use GetSyncBatchParameters
        /// to get the batch size and destination knowledge.
        /// </summary>
        /// <param name="batchSize">The maximum number of changes that can be returned in a
        /// single batch.</param>
        /// <param name="destinationKnowledge">The knowledge of the destination replica.</param>
        /// <param name="changeDataRetriever">Object used to retrieve the change data.</param>
        /// <returns>The batch of changes that can be applied to the destination replica.</returns>
        public override ChangeBatch GetChangeBatch(
            uint batchSize,
            SyncKnowledge destinationKnowledge,
            out object changeDataRetriever)
        {
            // Packs the batch size and destination knowledge into one request, fetches the batch
            // from the server, and attaches local callbacks to the returned retriever. The batch
            // bytes are then rebuilt into a ChangeBatch.
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                "Getting Change Batch", DateTime.UtcNow, true);

            try
            {
                HashModeGetChangeBatchData _getChangeBatchData =
                    new HashModeGetChangeBatchData();
                _getChangeBatchData.BatchSize = batchSize;
                _getChangeBatchData.DestinationKnowledge = destinationKnowledge;
                DebugWriter.WriteLine(
                    "remfilesyncclient", "Going to client.GetChangeBatch()");
                HashModeGetChangeBatchReturnData _getChangeBatchReturnData =
                    _instanceState.FileSyncServiceClient.GetHashModeChangeBatch(_getChangeBatchData);
                DebugWriter.WriteLine(
                    "remfilesyncclient", "Completed client.GetChangeBatch()");
                // A null retriever is passed out as null. Otherwise SetDelegates attaches this
                // instance's remote retriever callbacks and stream callback before the framework
                // receives the retriever.
                if (_getChangeBatchReturnData.ChangeDataRetriever != null)
                {
                    SetDelegates(_getChangeBatchReturnData.ChangeDataRetriever);
                }
                changeDataRetriever = _getChangeBatchReturnData.ChangeDataRetriever;
                // Reading IdFormats here makes one more remote call, GetHashModeIdFormats, for
                // each batch.
                ChangeBatch _ret = ChangeBatch.Deserialize(IdFormats, _getChangeBatchReturnData.ChangeBatch);

                return _ret;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                    "Getting Change Batch", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Not Implemented.
        /// </summary>
        /// <param name="batchSize"></param>
        /// <param name="lowerEnumerationBound"></param>
        /// <param name="knowledgeForDataRetrieval"></param>
        /// <param name="changeDataRetriever"></param>
        /// <returns></returns>
        public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(
            uint batchSize,
            SyncId lowerEnumerationBound,
            SyncKnowledge knowledgeForDataRetrieval,
            out object changeDataRetriever)
        {
            // Full-enumeration batches are not supported. The exception is logged through the "Log
            // Policy" handler, and then the same instance is thrown.
            NotImplementedException _ex =
                new NotImplementedException();
            ExceptionPolicy.HandleException(_ex, "Log Policy");
            throw _ex;
        }

        /// <summary>
        /// This method gets called on the source side.
        /// </summary>
        /// <param name="batchSize"></param>
        /// <param name="knowledge">The knowledge at the remote replica.</param>
        /// <returns></returns>
        public override void GetSyncBatchParameters(out uint batchSize,
            out SyncKnowledge knowledge)
        {
            // Both the batch size and the destination knowledge come from the remote service in a
            // single call.
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                "Getting Sync Batch Params", DateTime.UtcNow, true);

            try
            {
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(
                    _instanceState.FileSyncServiceClient.RemoteAddress,
                    "GetSyncBatchParameters()",
                    DateTime.UtcNow);

                batchSize = _instanceState.FileSyncServiceClient.GetHashModeSyncBatchParameters(out knowledge);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                // The out parameters are given values before the exception is rethrown. The caller
                // still receives the exception.
                batchSize = 100;
                knowledge = null;
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                    "Getting Sync Batch Params", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// This method gets called on the destination side.
        /// </summary>
        /// <param name="resolutionPolicy"></param>
        /// <param name="sourceChanges"></param>
        /// <param name="changeDataRetriever"></param>
        /// <param name="syncCallbacks"></param>
        /// <param name="sessionStatistics"></param>
        public override void ProcessChangeBatch(
            ConflictResolutionPolicy resolutionPolicy,
            ChangeBatch sourceChanges,
            object changeDataRetriever,
            SyncCallbacks syncCallbacks,
            SyncSessionStatistics sessionStatistics)
        {
            // The order of steps is fixed: bind callbacks, upload files, start remote processing,
            // then poll the server until it reports completion with statistics. After that the
            // returned context, skipped changes and statistics are copied back into this instance.
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                "Processing Change Batch", DateTime.UtcNow, true);
            try
            {
                // The `as` cast gives null for any other retriever type. SetDelegates ignores
                // null, and the null retriever is still handed to the uploader and sent in the
                // request.
                HashModeCachedChangeDataRetriever hashModeChangeDataRetriever =
                    changeDataRetriever as HashModeCachedChangeDataRetriever;

                SetDelegates(hashModeChangeDataRetriever);

                DebugWriter.WriteLine(
                    "remfilesyncclient",
                    "Calling UploadFilesForProcessChangeBatch()");
                // Uploads happen before the server is asked to process the batch. The uploader
                // works from the same profile and shared state object.
                UploadFilesForProcessChangeBatch(hashModeChangeDataRetriever);

                HashModeProcessChangeBatchData _processChangeData =
                    new HashModeProcessChangeBatchData();
                // Reads the context stored by BeginSession. If BeginSession never ran, this throws
                // NullReferenceException, which the outer catch logs and rethrows.
                _processChangeData.ChangeApplierInfo = syncSessionContext.ChangeApplierInfo;
                _processChangeData.ChangeDataRetriever = hashModeChangeDataRetriever;
                _processChangeData.ResolutionPolicy = (int)resolutionPolicy;
                _processChangeData.SourceChanges = sourceChanges.Serialize();
                // The abort request works as a one-shot flag. Its current value travels with this
                // batch, and then it is cleared, so only one batch carries it. It is set again
                // below when polling hits a CommunicationException.
                _processChangeData.AbortSyncBeforeStartingNew =
                    ServiceSyncStatus.AbortSyncBeforeStartingNew;

                if (ServiceSyncStatus.AbortSyncBeforeStartingNew)
                {
                    DebugWriter.WriteLine(
                        "remfilesyncclient",
                        "Will ask to abort current sync before starting new.");
                    ServiceSyncStatus.AbortSyncBeforeStartingNew = false;
                }

                // Stays true until the finally block around the polling loop clears it.
                ServiceSyncStatus.CurrentlySyncingWithServer = true;

                DebugWriter.WriteLine(
                    "remfilesyncclient",
                    string.Format("<<<< Calling ProcessChangeBatch() method on remote server '{0}' <<<<",
                    _instanceState.FileSyncServiceClient.RemoteAddress));

                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(
                    _instanceState.FileSyncServiceClient.RemoteAddress,
                    "ProcessChangeBatch()",
                    DateTime.UtcNow);

                // Only starts processing on the server; the outcome is collected by the status
                // polling below.
                _instanceState.FileSyncServiceClient.ProcessHashModeChangeBatch(_processChangeData);

                // Both delegates capture this variable: the call delegate writes the latest reply
                // and the condition reads it.
                HashModeProcessChangeBatchReturnData _getSyncStatusReturnData = null;

                // The helper is constructed with 2 and 300, which it interprets for this polling
                // loop.
                TimedStatusRemoteCallHelper _timedNTimesHelper =
                    new TimedStatusRemoteCallHelper(2, 300);

                Func<bool> _unCompletedCondition =
                                delegate()
                                {
                                    // Polling continues while there is no reply, while the reply
                                    // has no SessionStatistics, or while
                                    // ProcessChangeBatchCompleted is null or false. Example:
                                    // statistics present with Completed = false keeps polling, and
                                    // Completed = true with statistics null also keeps polling.
                                    // Only statistics present together with Completed = true stops
                                    // it.
                                    return
                                        (_getSyncStatusReturnData == null ||
                                        _getSyncStatusReturnData != null &&
                                        _getSyncStatusReturnData.SessionStatistics == null) ||
                                        (_getSyncStatusReturnData == null ||
                                        _getSyncStatusReturnData != null &&
                                        (_getSyncStatusReturnData.ProcessChangeBatchCompleted == null ||
                                        _getSyncStatusReturnData.ProcessChangeBatchCompleted != null &&
                                        _getSyncStatusReturnData.ProcessChangeBatchCompleted.Value == false));
                                };

                Func<TimedStatusRemoteCallHelper.RemoteCallMethodResult> _timedNTimesDelegate =
                    delegate()
                    {
                        // This status line goes through the separate GetSyncStatusDataWriter, with
                        // the value 2 as its last argument.
                        _instanceState.GetSyncStatusDataWriter.WriteLine(
                            "filesync",
                            string.Format("<<<<<<< Calling GetSyncStatus() on remote server '{0}' <<<<<<<",
                            _instanceState.FileSyncServiceClient.RemoteAddress),
                            2); 

                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                        InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(
                            _instanceState.FileSyncServiceClient.RemoteAddress,
                            "GetSyncStatus()",
                            DateTime.UtcNow);

                        try
                        {
                            // The status request reuses the same request object that started
                            // processing, so the server receives identical batch data.
                            _getSyncStatusReturnData = _instanceState.FileSyncServiceClient.GetHashModeSyncStatus(_processChangeData);
                        }
                        catch (IndexOutOfRangeException ex)
                        {
                            ConsoleWriter.WriteLine(ex);
                            System.Threading.Thread.Sleep(5000);
                            _getSyncStatusReturnData = _instanceState.FileSyncServiceClient.GetHashModeSyncStatus(_processChangeData);
                        }

                        // An exception reported inside the reply is logged under the joined
                        // "filesync" and "error" categories, and the attempt is reported as
                        // failed_with_error. The helper decides what follows.
                        if (_getSyncStatusReturnData != null && _getSyncStatusReturnData.InternalException != null)
                        {
                            ConsoleWriter.WriteLine(
                                WriterCategories.Join(
                                    "filesync",
                                    "error"),
                                _getSyncStatusReturnData.InternalException);

                            return TimedStatusRemoteCallHelper.RemoteCallMethodResult.failed_with_error;
                        }
                        // Success here only means the call returned. An incomplete reply still
                        // keeps the loop running through the condition.
                        return TimedStatusRemoteCallHelper.RemoteCallMethodResult.success;
                    };

                try
                {
                    _timedNTimesHelper.MakeTimedRemoteCalls(
                        _unCompletedCondition,
                        _timedNTimesDelegate);
                }
                catch (CommunicationException ex)
                {
                    ServiceSyncStatus.AbortSyncBeforeStartingNew = true;
                    ConsoleWriter.WriteLine(
                        string.Format("A communication exception happened while calling GetSyncStatus() on the remote server '{0}'.",
                        _instanceState.FileSyncServiceClient.RemoteAddress),
                        ex);
                    throw;
                }
                finally
                {
                    ServiceSyncStatus.CurrentlySyncingWithServer = false;
                }

                DebugWriter.WriteLine(
                    "remfilesyncclient",
                    ">>>>>>>> Finished GetSyncStatus() sequence >>>>>>>>");

                // When no reply arrived, the context, the statistics list and
                // RemoteSkippedChangeList all keep their earlier values.
                if (_getSyncStatusReturnData != null)
                {
                    // The server's ChangeApplierInfo replaces the session context's copy, so later
                    // batches and EndSession send the updated value.
                    if (_getSyncStatusReturnData.ChangeApplierInfo != null)
                    {
                        syncSessionContext.ChangeApplierInfo = _getSyncStatusReturnData.ChangeApplierInfo;
                    }
                    // The skipped-change list is replaced for every batch rather than accumulated.
                    // It stays empty when the server reports no skipped changes.
                    _instanceState.RemoteSkippedChangeList =
                        new FileSyncStatusInfoList(OperationType.ApplyingChanges, DateTime.UtcNow);
                    if (_getSyncStatusReturnData.SkippedChangeList != null &&
                        _getSyncStatusReturnData.SkippedChangeList.Length > 0)
                    {
                        // The skipped changes arrive as a binary-serialized
                        // List<FileSyncStatusInfo>.
                        _instanceState.RemoteSkippedChangeList.AddRange(
                            BinaryObjectSerializer<List<FileSyncStatusInfo>>.Deserialize(_getSyncStatusReturnData.SkippedChangeList));
                    }
                    sessionStatistics = _getSyncStatusReturnData.SessionStatistics;
                    // Appended to the list that the SessionStatistics property exposes.
                    _sessionStatistics.Add(_getSyncStatusReturnData.SessionStatistics);
                }
                return;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(
                    ex,
                    args: new object[] { resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics });
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                // LastSyncTime is stamped whether the batch succeeded or threw.
                ServiceSyncStatus.LastSyncTime = DateTime.UtcNow;
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                    "Processing Change Batch", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Does nothing for a null retriever. Otherwise it copies the hash-code and attribute
        /// retriever callbacks and the profile from the shared state onto the retriever. Each
        /// cached file retriever also receives IsRemotePathFolder and this instance's
        /// GetRemoteFileStream.
        /// </summary>
        private void SetDelegates(HashModeCachedChangeDataRetriever retriever)
        {
            if (retriever != null)
            {
                retriever.RemoteHashCodeRetrieverFunction = _instanceState.RemoteHashCodeRetrieverFunction;
                retriever.RemoteFileAttributesRetrieverFunction = _instanceState.RemoteFileAttributesRetrieverFunction;
                retriever.Profile = _instanceState.Profile;

                if (retriever.CacheData != null)
                {
                    foreach (HashModeFileDataRetriever hr in retriever.CacheData.Values)
                    {
                        // The assignments below go through the base type, so they set the
                        // BaseFileDataRetriever members.
                        BaseFileDataRetriever r = (BaseFileDataRetriever)hr;

                        r.RemoteHashCodeRetrieverFunction = _instanceState.RemoteHashCodeRetrieverFunction;
                        r.RemoteFileAttributesRetrieverFunction = _instanceState.RemoteFileAttributesRetrieverFunction;
                        r.IsRemotePathFolder = _instanceState.IsRemotePathFolder;
                        r.GetRemoteFileStream = GetRemoteFileStream;
                    }
                }
            }
        }

        /// <summary>
        /// A new uploader is built for every batch. Failures are logged with the retriever and
        /// rethrown; ProcessChangeBatch then logs them again through the "Log Policy" handler.
        /// </summary>
        private void UploadFilesForProcessChangeBatch(HashModeCachedChangeDataRetriever changeDataRetriever)
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                "Uploading Files", DateTime.UtcNow, true);

            try
            {
                HashModeParallelFileUploader _fileUploader =
                    new HashModeParallelFileUploader(_instanceState.BasicProfile, _instanceState);
                _fileUploader.UploadFilesForProcessChangeBatch(changeDataRetriever);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(
                    ex,
                    args: new object[] { changeDataRetriever });
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                    "Uploading Files", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Not Implemented.
        /// </summary>
        /// <param name="resolutionPolicy"></param>
        /// <param name="sourceChanges"></param>
        /// <param name="changeDataRetriever"></param>
        /// <param name="syncCallbacks"></param>
        /// <param name="sessionStatistics"></param>
        public override void ProcessFullEnumerationChangeBatch(
            ConflictResolutionPolicy resolutionPolicy,
            FullEnumerationChangeBatch sourceChanges,
            object changeDataRetriever,
            SyncCallbacks syncCallbacks,
            SyncSessionStatistics sessionStatistics)
        {
            // Full-enumeration processing is not supported. The exception is logged through the
            // "Log Policy" handler and then thrown.
            NotImplementedException _ex =
                new NotImplementedException();
            ExceptionPolicy.HandleException(_ex, "Log Policy");
            throw _ex;
        }

        /// <summary>
        /// Returns the server's preview dictionary from one remote call. There is no catch here, so
        /// exceptions propagate without logging, after the end event is raised.
        /// </summary>
        public Dictionary<string, string> GetPreview()
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                "Getting Preview", DateTime.UtcNow, true);

            try
            {
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(
                    _instanceState.FileSyncServiceClient.RemoteAddress,
                    "GetPreview()",
                    DateTime.UtcNow);
                Dictionary<string, string> _retDict =
                    _instanceState.FileSyncServiceClient.GetPreview();
                return _retDict;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
                    "Getting Preview", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Returns the live list, so callers see later additions and any change they make affects
        /// this instance.
        /// </summary>
        public List<SyncSessionStatistics> SessionStatistics
        {
            get
            {
                return _sessionStatistics;
            }
        }

        /// <summary>
        /// Exposes the shared state object itself, including the service client and channel
        /// manager.
        /// </summary>
        public InitiatingServerRemoteFileSyncProviderState InstanceState
        {
            get
            {
                return _instanceState;
            }
        }

        /// <summary>
        /// Asks the server to close the session. A failure there is only logged, and the client is
        /// still disposed and set to null. With the client null, a later BeginSession opens a new
        /// channel and EndSession returns early.
        /// </summary>
        public void Dispose()
        {
            try
            {
                if (_instanceState.FileSyncServiceClient != null)
                {
                    try
                    {
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                        InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(
                            _instanceState.FileSyncServiceClient.RemoteAddress,
                            "CloseSession()",
                            DateTime.UtcNow);
                        _instanceState.FileSyncServiceClient.CloseSession();
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(
                            "error",
                            ex);
                    }

                    _instanceState.FileSyncServiceClient.Dispose();
                    _instanceState.FileSyncServiceClient = null;
                }

                // The channel manager is closed but kept. Any exception during disposal is caught
                // and logged rather than thrown.
                if (_instanceState.ChannelManager != null)
                {
                    _instanceState.ChannelManager.Close();
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }

            // Cleared so that a later ProcessChangeBatch cannot reuse the previous session's
            // context without a new BeginSession.
            syncSessionContext = null;
        }
    }
}
