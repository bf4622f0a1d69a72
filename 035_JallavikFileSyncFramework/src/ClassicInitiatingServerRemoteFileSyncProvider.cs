using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Files;
using Jallavik.Sync.Framework;
using System.ServiceModel;

namespace Jallavik.FileSync.Framework
{
    /// <summary>
    /// Represents a remote file system replica and exposes it for synchroniation through the new Sync Framework
    /// </summary>
    public class ClassicInitiatingServerRemoteFileSyncProvider : KnowledgeSyncProvider, IDisposable
    {
        /// <summary>
        /// Syncrhonization context for this provider
        /// </summary>
        private SyncSessionContext syncSessionContext ;
        private List<SyncSessionStatistics> _sessionStatistics = new List<SyncSessionStatistics>();

        /// <summary>
        /// Instance state parameters set in the constructor and carried around.
        /// </summary>
        private InitiatingServerRemoteFileSyncProviderState _instanceState =
            new InitiatingServerRemoteFileSyncProviderState();

        /// <summary>
        /// Constructor
        /// </summary>
        public ClassicInitiatingServerRemoteFileSyncProvider(string remoteFolderPath, ISyncProfileActions _basicProfile, ClassicInitiatingServerLocalFileSyncProvider localProvider)
        {
            try
            {
                _initiatingServerFileSyncLocalProvider = localProvider;
                _instanceState.RemoteFolderPath = remoteFolderPath;
                // Create a copy of the profile because we do not want the two sides updating each other's one-time conflict resolution policies.
                _instanceState.BasicProfile = _basicProfile.GetBasicSyncProfileCopy(_basicProfile.RequestState);

                DebugWriter.WriteLine("remfilesyncclient", "Going to ChannelManager<IFileSyncServiceChannel>.GetChannel()");

                try
                {
                    _instanceState.FileSyncServiceClient = EwsMemoryState.EnableNonSSLEndpoints
                        ? _instanceState.ChannelManager.GetCustomChannel(ServerUrlParser.GetFileSyncServiceUrl(_basicProfile.RemoteUrl),
                                                                               _basicProfile.RemoteServerName,
                                                                               WSMessageEncoding.Mtom)
                        : _instanceState.ChannelManager.GetCustomChannel(ServerUrlParser.GetFileSyncServiceUrl(_basicProfile.RemoteUrl),
                                                                               _basicProfile.RemoteServerName);
                }
                catch (InvalidOperationException e)
                {
                    // retry once
                    ConsoleWriter.WriteLine(e);
                    _instanceState.FileSyncServiceClient = EwsMemoryState.EnableNonSSLEndpoints 
                        ? _instanceState.ChannelManager.GetCustomChannel(ServerUrlParser.GetFileSyncServiceUrl(_basicProfile.RemoteUrl), 
                                                                               _basicProfile.RemoteServerName,
                                                                               WSMessageEncoding.Mtom)
                        : _instanceState.ChannelManager.GetCustomChannel(ServerUrlParser.GetFileSyncServiceUrl(_basicProfile.RemoteUrl),
                                                                               _basicProfile.RemoteServerName);
                }
                   
                DebugWriter.WriteLine("remfilesyncclient", "Completed ChannelManager<IFileSyncServiceChannel>.GetChannel()");

                _instanceState.BasicProfile.IsRemoteSite = true;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        /// <summary>
        /// Creates the provider for the sync session on the remote server and waits until that call has completed.
        /// </summary>
        public void Initialize(FileSyncOptions fileSyncOptions, FolderToSync folderToSync, string localFolderPath, string remoteFolderPath)
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, true);
            try
            {
                DebugWriter.WriteLine("remfilesyncclient", "Going to: _instanceState.FileSyncServiceClient.CreateProviderForSyncSession() with fileSyncOptions=" + fileSyncOptions + ", folderToSync=" + folderToSync);
                try
                {
                    _instanceState.FileSyncServiceClient.CreateProviderForClassicSyncSession(_instanceState.BasicProfile, folderToSync, fileSyncOptions, localFolderPath, remoteFolderPath);
                    DebugWriter.WriteLine("remfilesyncclient", "Completed: CreateProviderForClassicSyncSession()");
                }
                catch (ServerTooBusyException retryEx)
                {
                    ConsoleWriter.WriteLine(retryEx, fileSyncOptions, folderToSync);
                    DebugWriter.WriteLine("remfilesyncclient", "Sleeping for 30 seconds before retry.");
                    Thread.Sleep(TimeSpan.FromSeconds(30));

                    _instanceState.FileSyncServiceClient.CreateProviderForClassicSyncSession(_instanceState.BasicProfile, folderToSync, fileSyncOptions, localFolderPath, remoteFolderPath);
                    DebugWriter.WriteLine("remfilesyncclient", "Completed: CreateProviderForClassicSyncSession()");
                }

                _instanceState.CreateProviderForSyncSessionCallCompleted = false;

                TimedStatusRemoteCallHelper timedRetryCaller = 
                    new TimedStatusRemoteCallHelper(
                        2,
                        120,
                        null 
                        );

                Func<bool> exitCondition2 = () => !_instanceState.CreateProviderForSyncSessionCallCompleted;

                Func<TimedStatusRemoteCallHelper.RemoteCallMethodResult> remoteCall2 =
                        () =>
                        {
                            _instanceState.CreateProviderForSyncSessionCallCompleted =
                                _instanceState.FileSyncServiceClient.CreateProviderForSyncSessionCallCompleted(
                                    _instanceState.BasicProfile);

                            // Do perf counter increment.
                            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                            return TimedStatusRemoteCallHelper.RemoteCallMethodResult.Success;
                        };

                DebugWriter.WriteLine("remfilesyncclient", "Going to: MakeTimedRemoteCalls()");

                timedRetryCaller.MakeTimedRemoteCalls(exitCondition2, remoteCall2);

                DebugWriter.WriteLine("remfilesyncclient", "Completed: MakeTimedRemoteCalls()");
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, fileSyncOptions, folderToSync);
                Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Initialization", DateTime.UtcNow, false);
            }
        }

        public void RunLocalProviderDetectChangesTask()
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, true);

            try
            {
                DebugWriter.WriteLine("filesync", "Going to: _initiatingServerFileSyncLocalProvider.RunDetectChangesTask()");
                _initiatingServerFileSyncLocalProvider.RunDetectChangesTask();
            }
            finally
            {
                DebugWriter.WriteLine("filesync", "Completed: _initiatingServerFileSyncLocalProvider.RunDetectChangesTask()");
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, false);
            }
        }

        private ClassicInitiatingServerLocalFileSyncProvider _initiatingServerFileSyncLocalProvider;

        /// <summary>
        /// Supply the ID ranges that this provider uses
        /// </summary>
        public override SyncIdFormatGroup IdFormats
        {
            get
            {
                DebugWriter.MarkMethodEntry("filesync", 2);
                return _instanceState.FileSyncServiceClient.GetClassicIdFormats();
            }
        }
        
        /// <summary>
        /// Start a session to sync with the server.
        /// </summary>
        public override void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext)
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Starting Session", DateTime.UtcNow, true);

            try
            {
                if (_instanceState.FileSyncServiceClient == null)
                {
                        _instanceState.FileSyncServiceClient = EwsMemoryState.EnableNonSSLEndpoints
                        ? _instanceState.ChannelManager.GetCustomChannel(_instanceState.BasicProfile.RemoteUrl,
                            _instanceState.BasicProfile.RemoteServerName, WSMessageEncoding.Mtom)
                        : _instanceState.ChannelManager.GetCustomChannel(_instanceState.BasicProfile.RemoteUrl,
                            _instanceState.BasicProfile.RemoteServerName);
                }

                // Keep a reference to the context because we need it when EndSession is called
                this.syncSessionContext = syncSessionContext;

                // Do perf counter increment.
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                // Print status message about server to which we are about to make a service call.
                InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(_instanceState.FileSyncServiceClient.RemoteAddress, "BeginSession()", DateTime.UtcNow);

                _instanceState.FileSyncServiceClient.BeginClassicSession(
                    position,
                    syncSessionContext.ForgottenKnowledgeRecoveryRangeLowerBound,
                    syncSessionContext.ForgottenKnowledgeRecoveryRangeUpperBound,
                    syncSessionContext.ChangeApplierInfo
                    );
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Starting Session", DateTime.UtcNow, false);
            }
        }

        public override void EndSession(SyncSessionContext syncSessionContext)
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, true);

            try
            {
                if (syncSessionContext != null && syncSessionContext.SyncSessionStatus != null)
                {
                    ConsoleWriter.WriteLine(syncSessionContext.SyncSessionStatus);
                }

                if (_instanceState.FileSyncServiceClient == null)
                    return;
                
                // sync direction: Sync when we are not doing bi-directional or it is bi-directional and 
                // the count is greater than zero then we want to sync.
                if (_instanceState.BasicProfile.SyncDirection != SyncDirection.Bidirectional || (_instanceState.BasicProfile.SyncDirection == SyncDirection.Bidirectional && _instanceState.SyncCountForBidirectional > 0))
                {
                    if (_instanceState.BasicProfile.SyncDirection == SyncDirection.Publish)
                    {
                        // do not synchronize on end, since we never called GetChangeBatch/were uploading files, which results in an error on the other side wrt reverting if needed.
                        // We don't ever need to revert with a 'publish' sync profile, though.
                        // So we just end the session with no sync here (same as BiDirectionalEndSession), since we did sync above in ProcessChangeBatch().

                        // Do perf counter increment.
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                        // Print status message about server to which we are about to make a service call.
                        InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(_instanceState.FileSyncServiceClient.RemoteAddress, "EndSession()", DateTime.UtcNow);

                        _instanceState.FileSyncServiceClient.EndClassicSession(
                            this.syncSessionContext.ForgottenKnowledgeRecoveryRangeLowerBound, this.syncSessionContext.ForgottenKnowledgeRecoveryRangeUpperBound,
                            this.syncSessionContext.ChangeApplierInfo
                            );
                    }
                    else // we are syning remote to local (or bi-dir sync count > 0)
                    {
                        // Do perf counter increment.
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                        // Print status message about server to which we are about to make a service call.
                        InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(_instanceState.FileSyncServiceClient.RemoteAddress, "EndSession()", DateTime.UtcNow);

                        _instanceState.FileSyncServiceClient.EndClassicSession(
                            syncSessionContext.ForgottenKnowledgeRecoveryRangeLowerBound, syncSessionContext.ForgottenKnowledgeRecoveryRangeUpperBound,
                            syncSessionContext.ChangeApplierInfo
                            );
                    }
                }
                else // bi-directional
                {
                    // Do perf counter increment.
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                    // Print status message about server to which we are about to make a service call.
                    InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(_instanceState.FileSyncServiceClient.RemoteAddress, "BiDirectionalEndSession()", DateTime.UtcNow);

                    _instanceState.FileSyncServiceClient.BiDirectionalEndClassicSession(syncSessionContext.ForgottenKnowledgeRecoveryRangeLowerBound, syncSessionContext.ForgottenKnowledgeRecoveryRangeUpperBound, syncSessionContext.ChangeApplierInfo);
                    _instanceState.SyncCountForBidirectional ++;
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Get a change batch from the replica.
        /// </summary>
        /// <param name="batchSize">Size of batch to get</param>
        /// <param name="destinationKnowledge">Knowledge of destination replica, used to filter out items recently synced</param>
        public override ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever)
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Change Batch", DateTime.UtcNow, true);

            try
            {
                ClassicGetChangeBatchData parameters = new ClassicGetChangeBatchData();
                parameters.BatchSize = batchSize;
                parameters.DestinationKnowledge = destinationKnowledge;

                DebugWriter.WriteLine("remfilesyncclient", "Going to client.GetChangeBatch()");

                ClassicGetChangeBatchReturnData returnData = 
                    _instanceState.FileSyncServiceClient.GetClassicChangeBatch(parameters);

                DebugWriter.WriteLine("remfilesyncclient", "Completed client.GetChangeBatch()");

                if (returnData.ChangeDataRetriever != null)
                {
                    SetDelegates(returnData.ChangeDataRetriever);
                }

                changeDataRetriever = returnData.ChangeDataRetriever;
                return ChangeBatch.Deserialize(IdFormats, returnData.ChangeBatch);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Change Batch", DateTime.UtcNow, false);
            }
        }

        public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(uint batchSize, SyncId lowerEnumerationBound, SyncKnowledge knowledgeForDataRetrieval, out object changeDataRetriever)
        {
            NotImplementedException ex = new NotImplementedException();
            Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");
            throw ex;
        }

        public override void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Sync Batch Params", DateTime.UtcNow, true);

            try
            {
                // Do perf counter increment.
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                // Print status message about server to which we are about to make a service call.
                InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(_instanceState.FileSyncServiceClient.RemoteAddress, "GetSyncBatchParameters()", DateTime.UtcNow);

                batchSize = _instanceState.FileSyncServiceClient.GetClassicSyncBatchParameters(out knowledge);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                batchSize = 100;
                knowledge = null;
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Sync Batch Params", DateTime.UtcNow, false);
            }
        }

        /// <summary>
        /// Process a change batch received from another provider
        /// </summary>
        /// <param name="resolutionPolicy">Policy to resolve conflicts in favour of</param>
        /// <param name="sourceChanges">Change batch from other provider</param>
        /// <param name="changeDataRetriever">The retriever to get the data for the changes.</param>
        /// <param name="syncCallbacks">sync callbacks object, which has information about this sync.</param>
        /// <param name="sessionStatistics">session statistics object for feedback about this sync event.</param>
        public override void ProcessChangeBatch(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Processing Change Batch", DateTime.UtcNow, true);

            try
            {
                // note that the caching of data happens in GetChangeData() of the ClassicInitiatingServerLocalFileSyncProvider
                ClassicCachedChangeDataRetriever retriever = changeDataRetriever as ClassicCachedChangeDataRetriever;
                SetDelegates(retriever);

                // do the uploading of the files
                DebugWriter.WriteLine("remfilesyncclient", "Calling UploadFilesForProcessChangeBatch()");
                UploadFilesForProcessChangeBatch(retriever);

                ClassicProcessChangeBatchData processChangeData = new ClassicProcessChangeBatchData();
                processChangeData.ChangeApplierInfo = syncSessionContext.ChangeApplierInfo;
                processChangeData.ChangeDataRetriever = retriever;
                processChangeData.ResolutionPolicy = (int)resolutionPolicy;
                processChangeData.SourceChanges = sourceChanges.Serialize();  // must serialize the change batch
                processChangeData.AbortSyncBeforeStartingNew = ServiceSyncStatus.AbortSyncBeforeStartingNew;
                
                // Now we can reset this flag to false - no one has to handle it.
                if (ServiceSyncStatus.AbortSyncBeforeStartingNew)
                {
                    DebugWriter.WriteLine("remfilesyncclient", "Will ask to abort current sync before starting new.");
                    ServiceSyncStatus.AbortSyncBeforeStartingNew = false;
                }

                // Put in server status that we are syncing with server.
                ServiceSyncStatus.CurrentlySyncingWithServer = true;

                DebugWriter.WriteLine("remfilesyncclient", string.Format("<<<< Calling ProcessChangeBatch() method on remote server '{0}' <<<<", _instanceState.FileSyncServiceClient.RemoteAddress));

                // Do perf counter increment.
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                // Print status message about server to which we are about to make a service call.
                InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(_instanceState.FileSyncServiceClient.RemoteAddress, "ProcessChangeBatch()", DateTime.UtcNow);

                _instanceState.FileSyncServiceClient.ProcessClassicChangeBatch(processChangeData);

                ClassicProcessChangeBatchReturnData getSyncStatusReturnData = null;

                TimedStatusRemoteCallHelper timedCaller = 
                    new TimedStatusRemoteCallHelper(
                        2,
                        300,
                        null
                        );

                Func<bool> exitCondition =
                    () =>
                    (
                        getSyncStatusReturnData == null
                        ||
                        (getSyncStatusReturnData != null && getSyncStatusReturnData.SessionStatistics == null)
                        ||
                        (getSyncStatusReturnData != null
                        && (
                        getSyncStatusReturnData.ProcessChangeBatchCompleted == null ||
                        (getSyncStatusReturnData.ProcessChangeBatchCompleted != null && getSyncStatusReturnData.ProcessChangeBatchCompleted.Value == false)
                            )
                        )
                    );

                Func<TimedStatusRemoteCallHelper.RemoteCallMethodResult> remoteCall =
                        () =>
                        {
                            _instanceState.GetSyncStatusDataWriter.WriteLine(
                                "filesync",
                                string.Format("<<<<<<< Calling GetSyncStatus() on remote server '{0}' <<<<<<<", _instanceState.FileSyncServiceClient.RemoteAddress));

                            // Do perf counter increment.
                            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                            // Print status message about server to which we are about to make a service call.
                            InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(_instanceState.FileSyncServiceClient.RemoteAddress, "GetSyncStatus()", DateTime.UtcNow);

                            try
                            {
                                getSyncStatusReturnData = _instanceState.FileSyncServiceClient.GetClassicSyncStatus(processChangeData);
                            }
                            catch (IndexOutOfRangeException ne)
                            {
                                ConsoleWriter.WriteLine(ne);
                                Thread.Sleep(TimeSpan.FromSeconds(5));
                                getSyncStatusReturnData = _instanceState.FileSyncServiceClient.GetClassicSyncStatus(processChangeData);
                            }

                            if (getSyncStatusReturnData != null && getSyncStatusReturnData.InternalException != null)
                            {
                                ConsoleWriter.WriteLine(
                                    WriterCategories.Join("filesync", "error"),
                                    getSyncStatusReturnData.InternalException);

                                return TimedStatusRemoteCallHelper.RemoteCallMethodResult.TimedOut;
                            }

                            return TimedStatusRemoteCallHelper.RemoteCallMethodResult.Success;
                        };

                try
                {
                    timedCaller.MakeTimedRemoteCalls(exitCondition, remoteCall);
                }
                catch (CommunicationException comEx)
                {
                    // Set this static property to true even if there is an exception.  This inhibits but does
                    // not stop other syncs that are happening on this local server if only at the time of the exception
                    // they are calling other remote servers.
                    ServiceSyncStatus.AbortSyncBeforeStartingNew = true;

                    ConsoleWriter.WriteLine(
                        string.Format(
                            "A communication exception happened while calling GetSyncStatus() on the remote server '{0}'.",
                            _instanceState.FileSyncServiceClient.RemoteAddress),
                        comEx);

                    throw;
                }
                finally
                {
                    // Indicate we are no longer talking with the server
                    ServiceSyncStatus.CurrentlySyncingWithServer = false;
                }

                DebugWriter.WriteLine("remfilesyncclient", ">>>>>>>> Finished GetSyncStatus() sequence >>>>>>>>");

                if (getSyncStatusReturnData != null)
                {
                    if (getSyncStatusReturnData.ChangeApplierInfo != null)
                    {
                        syncSessionContext.ChangeApplierInfo = getSyncStatusReturnData.ChangeApplierInfo;
                    }
                    
                    // Get the skipped files, and store them in the instance state, since we need them in the sync controller which makes the 'end sync session' calls.
                    _instanceState.RemoteSkippedChangeList = new FileSyncStatusInfoList(OperationType.Remote, DateTime.UtcNow);

                    if (getSyncStatusReturnData.SkippedChangeList != null && getSyncStatusReturnData.SkippedChangeList.Length > 0)
                    {
                        _instanceState.RemoteSkippedChangeList.AddRange(
                            BinaryObjectSerializer<List<FileSyncStatusInfo>>.Deserialize(getSyncStatusReturnData.SkippedChangeList));
                    }

                    sessionStatistics = getSyncStatusReturnData.SessionStatistics;
                    _sessionStatistics.Add(getSyncStatusReturnData.SessionStatistics);
                }
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e, resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics);
                Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(e,
                    "Log Policy");
                throw;
            }
            finally
            {
                ServiceSyncStatus.LastSyncTime = DateTime.UtcNow;

                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Processing Change Batch", DateTime.UtcNow, false);
            }
            
        }

        private void SetDelegates(ClassicCachedChangeDataRetriever retriever)
        {
            if (retriever != null)
            {
                retriever.RemoteHashCodeRetrieverFunction = _instanceState.RemoteHashCodeRetrieverFunction;
                retriever.RemoteFileAttributesRetrieverFunction = _instanceState.RemoteFileAttributesRetrieverFunction;
                retriever.Profile = _instanceState.Profile;

                // This set of loops assigns delegates which the server did not have a chance to do, since we're sending the retrievers over to them.
                if (retriever.CacheData != null)
                {
                    foreach (ClassicFileDataRetriever fileDataRetriever in retriever.CacheData.Values)
                    {
                        BaseFileDataRetriever bfdr = (BaseFileDataRetriever)fileDataRetriever;
                        bfdr.RemoteHashCodeRetrieverFunction = _instanceState.RemoteHashCodeRetrieverFunction;
                        bfdr.RemoteFileAttributesRetrieverFunction = _instanceState.RemoteFileAttributesRetrieverFunction;
                        bfdr.IsRemotePathFolder = _instanceState.IsRemotePathFolder;
                        bfdr.GetRemoteFileStream = GetRemoteFileStream;
                    }
                }
            }
        }

        [NonSerialized]
        public Func<BaseFileDataRetriever, Stream> GetRemoteFileStream;

        private void UploadFilesForProcessChangeBatch(ClassicCachedChangeDataRetriever changeDataRetriever)
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Uploading Files", DateTime.UtcNow, true);

            try
            {
                ClassicParallelFileUploader uploader = new ClassicParallelFileUploader(_instanceState.BasicProfile, _instanceState);
                uploader.UploadFilesForProcessChangeBatch(changeDataRetriever);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, changeDataRetriever);
                throw;
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Uploading Files", DateTime.UtcNow, false);
            }
        }

        public override void ProcessFullEnumerationChangeBatch(ConflictResolutionPolicy resolutionPolicy, FullEnumerationChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
            NotImplementedException ex = new NotImplementedException();
            Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");
            throw ex;
        }

        /// <summary>
        /// Get a preview of the initiating server's provider's local files,
        /// as they would be during an actual process change batch.
        /// This is intended to provide a preview to the user.
        /// This method must be called during a full sync session.
        /// </summary>
        /// <returns>The preview mode of the file system.</returns>
        public Dictionary<string, string> GetPreview()
        {
            InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Preview", DateTime.UtcNow, true);

            try
            {
                // Do perf counter increment.
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                // Print status message about server to which we are about to make a service call.
                InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(_instanceState.FileSyncServiceClient.RemoteAddress, "GetPreview()", DateTime.UtcNow);

                return _instanceState.FileSyncServiceClient.GetPreview();
            }
            finally
            {
                InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Preview", DateTime.UtcNow, false);
            }
        }

        public InitiatingServerRemoteFileSyncProviderState InstanceState
        {
            get { return _instanceState; }
        }

        public List<SyncSessionStatistics> SessionStatistics
        {
            get { return _sessionStatistics; }
        }

        #region IDispose

        public void Dispose()
        {
            try
            {
                if (_instanceState.FileSyncServiceClient != null)
                {
                    try
                    {
                        // Do perf counter increment.
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                        // Print status message about server to which we are about to make a service call.
                        InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(_instanceState.FileSyncServiceClient.RemoteAddress, "CloseSession()", DateTime.UtcNow);

                        _instanceState.FileSyncServiceClient.CloseSession();
                    }
                    catch (Exception ex)
                    {
                        // to catch problems with CloseSession, which seems to not be possible with
                        // ntlm network token auth scheme.
                        ConsoleWriter.WriteLine("error", ex);
                    }

                    _instanceState.FileSyncServiceClient.Dispose();
                    _instanceState.FileSyncServiceClient = null;
                }

                if (_instanceState.ChannelManager != null)
                {
                    _instanceState.ChannelManager.Close();
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                // We do not hand off to our exception manager because this this is
                // typically a "happens all the time" exception and isn't worth logging.
            }

            syncSessionContext = null;
        }

       #endregion
    }
}
