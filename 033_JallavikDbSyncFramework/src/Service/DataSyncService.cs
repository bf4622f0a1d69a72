/*
 * Serves one database to a sync client, one instance per client session and one call at a time.
 * Initialize must come first, because every other call goes through the DataSyncProvider and
 * session data it stores. SetupSyncProxy must run before BeginSession and the calls that follow
 * it, since they all use the provider it sets up. Most calls go through Run, which turns any error
 * into the contract's fault. ApplyChanges is one-way, so it keeps its counts and any error in a
 * statistics object that GetSessionStatistics hands out and then replaces. Uploaded batch files
 * sit in a folder named by the client's peer id.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.ServiceModel;
using System.Threading.Tasks;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.DbSync.Core.Provider;
using Jallavik.DbSync.Framework.DataSyncService;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Service
{
    /// <summary>
    /// The data sync service: the remote database's side of a sync session. Each client session
    /// gets its own instance, which serves one database through a DataSyncProvider: its server
    /// information, its scope scripts, its Sync Framework provider (driven call by call through
    /// DbSyncProviderProxy on the client), the bulk copy of tables, and the batch files that
    /// travel with the changes.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.PerSession, ConcurrencyMode = ConcurrencyMode.Single)]
    public class DataSyncService : IDataSyncService
    {
        /// <summary>
        /// Set by Initialize. SetupBulkInsertProxy overwrites its table name and batch index for
        /// each table.
        /// </summary>
        private SyncSessionData _sessionData;
        private DataSyncProvider _dataSyncProvider;
        /// <summary>
        /// Null until SetupSyncProxy runs, and also null if the provider it gets back is not a
        /// KnowledgeSyncProvider.
        /// </summary>
        private KnowledgeSyncProvider _syncProvider;
        private SyncSessionContext _syncSessionContext;
        private BulkInsertProvider _bulkInsertProvider;
        /// <summary>
        /// Null until ApplyScope starts the scripts, and reset to null once a failed run has been
        /// reported.
        /// </summary>
        private Task _applyScope;
        /// <summary>
        /// The client's peer id, recorded by the batch file calls. ApplyChanges and Cleanup use it
        /// to find that peer's folder.
        /// </summary>
        private string _remotePeerId = string.Empty;
        /// <summary>
        /// Collects counts, events and the last error until GetSessionStatistics swaps in a fresh
        /// instance.
        /// </summary>
        private DataSyncSessionStatistics _statistics = new DataSyncSessionStatistics();

        public void Initialize(SyncSessionData param, DataSyncRequest request)
        {
            Run(() =>
            {
                _sessionData = param;
                _dataSyncProvider = new DataSyncProvider(param, request);
            });
        }

        public SyncServerData GetServerInfo()
        {
            return Run(() => _dataSyncProvider.GetServerInfo());
        }

        /// <summary>Runs the scripts in the background; the client polls IsScopeApplied.</summary>
        public void ApplyScope(ScriptType[] scopeScript, bool isParallelSyncScope)
        {
            // Not wrapped in Run, so an error from the scripts stays inside the task until
            // IsScopeApplied reports it.
            _applyScope = Task.Run(() => _dataSyncProvider.ApplyScope(scopeScript, isParallelSyncScope));
        }

        /// <summary>True once the scripts ran; the error that stopped them is sent back as a fault.</summary>
        public bool IsScopeApplied()
        {
            return Run(() =>
            {
                // A task still running returns false. A missing task returns true, so a poll made
                // after a failure was reported also returns true.
                if (_applyScope == null || !_applyScope.IsCompleted)
                    return _applyScope == null;
                if (_applyScope.IsFaulted)
                {
                    // GetBaseException unwraps the task's AggregateException, so the fault carries
                    // the script's own message. Clearing the task before throwing means the error
                    // is reported only once.
                    Exception error = _applyScope.Exception.GetBaseException();
                    _applyScope = null;
                    throw error;
                }
                return true;
            });
        }

        public bool SetupSyncProxy()
        {
            return Run(() =>
            {
                _syncProvider = _dataSyncProvider.SetupProvider(_sessionData) as KnowledgeSyncProvider;
                RelationalSyncProvider relational = _syncProvider as RelationalSyncProvider;
                if (relational != null)
                {
                    // The handlers add to whichever statistics object is current, so the events
                    // arrive with the next GetSessionStatistics result.
                    relational.ChangesSelected += (sender, e) => Record(SessionEvents.ChangeSelected, e.Context);
                    relational.ChangesApplied += (sender, e) => Record(SessionEvents.ChangeApplied, e.Context);
                }
                return _syncProvider != null;
            });
        }

        public void BeginSession(SyncProviderPosition position)
        {
            Run(() =>
            {
                // Starting a session discards any counts, events or error left over from an
                // earlier session.
                _statistics = new DataSyncSessionStatistics();
                _syncSessionContext = new SyncSessionContext(_syncProvider.IdFormats, new SyncCallbacks());
                _syncProvider.BeginSession(position, _syncSessionContext);
            });
        }

        public SyncBatchParameters GetKnowledge()
        {
            return Run(() =>
            {
                SyncBatchParameters parameters = new SyncBatchParameters();
                // The out arguments write straight into the fields of the parameters object that
                // is returned.
                _syncProvider.GetSyncBatchParameters(out parameters.BatchSize, out parameters.DestinationKnowledge);
                return parameters;
            });
        }

        public GetChangesParameters GetChanges(uint batchSize, SyncKnowledge destinationKnowledge)
        {
            return Run(() =>
            {
                GetChangesParameters changes = new GetChangesParameters();
                // DataRetriever is the object the client checks for a DbSyncContext whose batch
                // file it must download.
                changes.ChangeBatch = _syncProvider.GetChangeBatch(batchSize, destinationKnowledge, out changes.DataRetriever);
                return changes;
            });
        }

        /// <summary>
        /// One-way: the counts, the events and an error are kept for GetSessionStatistics. A batched
        /// change set names the batch file the client uploaded.
        /// </summary>
        public void ApplyChanges(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges, object changeData)
        {
            // Not wrapped in Run, because a one-way call has no reply that could carry a fault.
            // Instead, the error's message waits in _statistics, and DbSyncProviderProxy throws it
            // after it reads the statistics.
            try
            {
                DbSyncContext context = changeData as DbSyncContext;
                if (context != null && context.IsDataBatched)
                {
                    // The client sends only the file's name. This maps it to the uploaded copy,
                    // e.g. "a.batch" from peer p becomes BatchingDirectory/p/a.batch.
                    context.BatchFileName = UploadedBatchFile(context.BatchFileName, _remotePeerId);
                }
                SyncSessionStatistics sessionStatistics = new SyncSessionStatistics();
                _syncProvider.ProcessChangeBatch(resolutionPolicy, sourceChanges, changeData, _syncSessionContext.Callbacks, sessionStatistics);
                // The counts are added rather than assigned, so several batches in one session add
                // up until they are handed out.
                _statistics.ChangesApplied += sessionStatistics.ChangesApplied;
                _statistics.ChangesFailed += sessionStatistics.ChangesFailed;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                // Only one message is kept, so a later failure replaces an earlier one that has
                // not been collected yet.
                _statistics.Error = ex.Message;
            }
        }

        public bool HasUploadedBatchFile(string batchFileid, string remotePeerId)
        {
            return Run(() =>
            {
                // Records the peer so that ApplyChanges can find the file even when the client
                // skips the upload because the file already exists.
                _remotePeerId = remotePeerId;
                return File.Exists(UploadedBatchFile(batchFileid, remotePeerId));
            });
        }

        public void UploadBatchFile(string batchFileid, byte[] batchFile, string remotePeerId)
        {
            Run(() =>
            {
                _remotePeerId = remotePeerId;
                string file = UploadedBatchFile(batchFileid, remotePeerId);
                Directory.CreateDirectory(Path.GetDirectoryName(file));
                File.WriteAllBytes(file, batchFile);
            });
        }

        /// <summary>A batch file the service's provider wrote, named by the change set it sent.</summary>
        public byte[] DownloadBatchFile(string batchFileId)
        {
            // GetFileName drops any folder part of the id, so the file is read directly from the
            // batching directory.
            return Run(() => File.ReadAllBytes(Path.Combine(Runtime.BatchingDirectory, Path.GetFileName(batchFileId))));
        }

        public void EndSession()
        {
            Run(() => _syncProvider.EndSession(_syncSessionContext));
        }

        /// <summary>What happened since the last call: each count, event and error is handed out once.</summary>
        public DataSyncSessionStatistics GetSessionStatistics()
        {
            return Run(() =>
            {
                // Swapping in a new instance means each count, event and error is handed out only
                // once.
                DataSyncSessionStatistics statistics = _statistics;
                _statistics = new DataSyncSessionStatistics();
                return statistics;
            });
        }

        public void UpdateScopeTable(string scopeName, string[] scopeTable)
        {
            Run(() => _dataSyncProvider.UpdateScopeTable(scopeName, scopeTable));
        }

        public void UpdateServerId(int serverIndex, int maxIndex, bool resetMaxEntries)
        {
            Run(() => _dataSyncProvider.UpdateServerId(serverIndex, maxIndex, resetMaxEntries));
        }

        public void Backup()
        {
            Run(() => _dataSyncProvider.Backup());
        }

        public void Restore()
        {
            Run(() => _dataSyncProvider.Restore());
        }

        public long RunDCC(ConflictRowList logs)
        {
            return Run(() => _dataSyncProvider.RunDCC(logs));
        }

        public ConflictRowList GetConflictRows(Guid scopeId)
        {
            return Run(() => _dataSyncProvider.GetConflictRows(scopeId));
        }

        /// <summary>Ends the session: the provider writes the session's statistics and lets its connections go.</summary>
        public void Cleanup(Dictionary<string, object> param)
        {
            Run(() =>
            {
                // The provider is null if Initialize never ran or failed; the batch folder is
                // still removed in that case.
                if (_dataSyncProvider != null)
                    _dataSyncProvider.FinalizeSession(param);
                string folder = Path.Combine(Runtime.BatchingDirectory, _remotePeerId);
                // The length check matters because Path.Combine with an empty peer id yields the
                // batching directory itself, which would otherwise be deleted whole.
                if (_remotePeerId.Length > 0 && Runtime.CleanupBatchingDirectory && Directory.Exists(folder))
                    Directory.Delete(folder, true);
            });
        }

        /// <summary>Stages one batch of a table: the same provider as the bulk insert.</summary>
        public bool SetupStageProxy(string syncTable, int index)
        {
            return SetupBulkInsertProxy(syncTable, index);
        }

        public DataSet GetRowCount()
        {
            return Run(() => _dataSyncProvider.GetRowCount());
        }

        public int InsertBulkRows(DataSet data)
        {
            return Run(() => _bulkInsertProvider.InsertBulkRows(data));
        }

        public DataSet GetBulkRows()
        {
            return Run(() => _bulkInsertProvider.GetBulkRows());
        }

        public bool SetupBulkInsertProxy(string syncTable, int index)
        {
            return Run(() =>
            {
                // Overwrites the shared session data, so the table and batch index from the most
                // recent setup stay in it.
                _sessionData.TableName = syncTable;
                _sessionData.BatchIndex = index;
                _bulkInsertProvider = _dataSyncProvider.SetupBulkInsertProvider(_sessionData) as BulkInsertProvider;
                return _bulkInsertProvider != null;
            });
        }

        private void Record(SessionEvents sessionEvent, DbSyncContext context)
        {
            _statistics.Events.Add(new SessionEventMessage { Event = sessionEvent, Context = context });
        }

        private static string UploadedBatchFile(string batchFileId, string remotePeerId)
        {
            // Both parts are cut to their last path segment, so the file lands exactly one folder
            // below the batching directory.
            return Path.Combine(Runtime.BatchingDirectory, Path.GetFileName(remotePeerId), Path.GetFileName(batchFileId));
        }

        private static void Run(Action action)
        {
            // Adapts an action to the generic Run so that both share one logging and fault path.
            Run(() => { action(); return true; });
        }

        /// <summary>Sends an error back as the contract's fault, with its message.</summary>
        private static T Run<T>(Func<T> function)
        {
            try
            {
                return function();
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                // Logs the error, then throws the contract's fault with the original message as
                // both its detail and its reason. The original exception object itself is not
                // sent.
                throw new FaultException<DataSyncFaultException>(new DataSyncFaultException(ex.Message), ex.Message);
            }
        }
    }
}
