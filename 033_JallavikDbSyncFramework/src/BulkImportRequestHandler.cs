/*
 * Copies table rows in bulk between a local database and a remote side, which is either a second
 * local database or a web-service endpoint, depending on the connection mode. BulkImport first
 * validates both servers. It then optionally backs up and applies scope descriptions. For each
 * scope table it splits the row count into batches and runs one BulkInsertAgent per batch,
 * reporting progress through the manager. The summed counts become a DataSyncStatistics entry
 * keyed by scope, which the helpers given this handler read back through its IDBSyncTasksClient
 * members, and DBSyncSessionFinalizer runs in the finally block whether the import succeeds or
 * fails.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core.Provider;
using Enum = Jallavik.DbSync.Core.Enum;

namespace Jallavik.DbSync.Framework
{
    /// <summary>
    /// Holds per-run counters and the two database instances, and is passed as this to the scope,
    /// index and finalizer helpers, which read its state through the interface members.
    /// </summary>
    internal class BulkImportRequestHandler : IDBSyncTasksClient, IDisposable
    {
        #region private fields
        /// <summary>
        /// Per-direction totals, copied from the change counters once every table is sent and reset
        /// to zero after the statistics entry is stored.
        /// </summary>
        private int _downloadTotal = 0;

        private int _downloadApplied = 0;

        private int _downloadFailed = 0;

        private int _uploadTotal = 0;

        private int _uploadApplied = 0;

        private int _uploadFailed = 0;

        /// <summary>
        /// Running counts summed over every batch of every table; the per-direction fields are
        /// filled from these.
        /// </summary>
        private int _changeApplied = 0;

        private int _changeFailed = 0;

        private int _changeTotal = 0;

        private LocalDatabase _localDatabaseInstance;

        private ISyncDatabase _remoteDatabaseInstance;

        private SyncServerData _localServerConfig;

        private SyncServerData _remoteServerConfig;

        private DataSyncStatistics _dataSyncStatistics;

        private DataSyncManager _manager;

        /// <summary>
        /// Extra values handed to the session finalizer; this handler adds only the HasError key,
        /// and the finalizer adds the rest.
        /// </summary>
        private Dictionary<string, object> _customStatisticsLookUp = new Dictionary<string, object>();

        /// <summary>
        /// Starts true and is cleared only after all tables and the index update have run, so a
        /// failure anywhere earlier reaches the finalizer as an error.
        /// </summary>
        bool _hasError = true;

        /// <summary>
        /// Statistics per scope name, read by DBSyncSessionFinalizer through
        /// DataSyncStatisticsLookUp; Add throws if one handler imports the same scope twice.
        /// </summary>
        Dictionary<string, DataSyncStatistics> _dataSyncStatisticsLookUp = new Dictionary<string, DataSyncStatistics>();

        DBSyncProcessor _processor;

        /// <summary>
        /// Set when the handler is constructed, so the reported start time includes any delay
        /// before BulkImport is called.
        /// </summary>
        DateTime _startTime = DateTime.UtcNow;

        StringBuilder _resultBuilder = new StringBuilder();

        /// <summary>
        /// Filled by Utility.GetConnectionMode through out parameters and exposed as LocalPosition
        /// and RemotePosition; left empty when the request has no remote URL.
        /// </summary>
        string _localPosition = "";

        string _remotePosition = "";

        #endregion private fields

        internal BulkImportRequestHandler(DataSyncManager manager)
        {
            _processor = new DBSyncProcessor(manager);
            _resultBuilder.Length = 0;
            _manager = manager;
        }

        /// <summary>
        /// Runs one import for one scope and returns its statistics; exceptions are written to the
        /// manager and rethrown, and the finalizer still runs.
        /// </summary>
        internal DataSyncStatistics BulkImport(DataSyncRequest dataSyncRequest, string currentScope = "jallavik", Enum.ConnectionMode connectionMode = Enum.ConnectionMode.WebService)
        {
            // Checks against the manager's current ReleaseVersion, before the request's version
            // replaces it further down.
            Utility.ValidateConfiguration(_manager.ReleaseVersion);

            // The connectionMode argument is used only in this header line; it is replaced below
            // from the request.
            _manager.WriteLineFormat(DataMessageResource.LogHeadFormat, _manager.ReleaseVersion, dataSyncRequest.Direction.ToString(), Utility.GetResolutionPolicy(dataSyncRequest.ConflictPolicy).ToString(), currentScope, connectionMode.ToString(), dataSyncRequest.SyncScopeProvider.ToString(), Utility.GetAllScopeFilters(dataSyncRequest.OptionalScopeFilters));

            try
            {
                DataSyncStatisticsList statisticsList = new DataSyncStatisticsList();

                try
                {
                    // A failure to open the log writer is only logged, so the import carries on.
                    _manager.CreateLogFileStreamWriter(dataSyncRequest);
                }
                catch (Exception ex)
                {
                    ex.Log();
                }

                // Fresh progress arguments for this run; LogProgressInfo reuses this same object
                // for every message.
                _manager.DataSyncEventArgs = new DataSyncProgressEventArgs(dataSyncRequest)
                {
                    TotalWork = 0,

                    CompletedWork = 0,

                    Log = string.Empty,
                };

                _manager.ReleaseVersion = string.IsNullOrEmpty(dataSyncRequest.Version) ?
                    Core.Runtime.ReleaseVersion()
                    :
                    dataSyncRequest.Version;

                _localDatabaseInstance = new LocalDatabase(dataSyncRequest, Enum.Position.LocalSite, currentScope);

                _localServerConfig = _localDatabaseInstance.GetServerInfo();

                // An empty remote URL forces local mode, where the remote side is a second
                // LocalDatabase at the remote position.
                if (string.IsNullOrEmpty(dataSyncRequest.RemoteServiceUrl))
                {
                    connectionMode = Enum.ConnectionMode.Local;
                }
                else
                {
                    connectionMode = Utility.GetConnectionMode(dataSyncRequest, _localServerConfig.ConfigData, out _localPosition, out _remotePosition);
                }


                _manager.WriteLineFormat("Connection mode switching to:{0}", connectionMode);


                if (connectionMode == Enum.ConnectionMode.Local)
                {
                    _remoteDatabaseInstance = new LocalDatabase(dataSyncRequest, Enum.Position.RemoteSite, currentScope);
                }
                else
                {
                    _remoteDatabaseInstance = new RemoteDatabase(dataSyncRequest, Enum.Position.RemoteSite, currentScope);
                }

                _remoteServerConfig = _remoteDatabaseInstance.GetServerInfo();

                Utility.ValidateServer(_localServerConfig, _remoteServerConfig, _manager.ReleaseVersion, dataSyncRequest.SyncScopeProvider);

                // Unless a side needs scope setup or the provider is the file system, both servers
                // must report the same MaxIndex.
                if (!_localServerConfig.NeedsScope && !_remoteServerConfig.NeedsScope
                    && dataSyncRequest.SyncScopeProvider != Enum.SyncScopeProvider.FileSystem && _localServerConfig.MaxIndex != _remoteServerConfig.MaxIndex)
                {
                    throw new Exception(string.Format(DataMessageResource.InvalidMaxIndex, _localServerConfig.MaxIndex, _remoteServerConfig.MaxIndex));
                }

                // Backup runs before any scope description is applied.
                if (dataSyncRequest.Backup)
                {
                    _processor.DoBackup(_localDatabaseInstance, _remoteDatabaseInstance, dataSyncRequest.Direction);
                }

                ScopeDescriptionHelper scopeDescriptionHelper = new ScopeDescriptionHelper(this, dataSyncRequest, currentScope);

                // Full initialization (true) takes precedence over a description update (false);
                // if neither is required the scope description is left unchanged.
                if (ScopeDescriptionHelper.DatabaseInitializationRequired(dataSyncRequest, _localServerConfig, _remoteServerConfig))
                {
                    scopeDescriptionHelper.ApplyScopeDescription(_localDatabaseInstance, _remoteDatabaseInstance, _localServerConfig, _remoteServerConfig, true);
                }
                else if (ScopeDescriptionHelper.ScopeDescriptionUpdateRequired(_localServerConfig, _remoteServerConfig))
                {
                    scopeDescriptionHelper.ApplyScopeDescription(_localDatabaseInstance, _remoteDatabaseInstance, _localServerConfig, _remoteServerConfig, false);
                }

                // Progress counts one unit per scope table; each table adds one to CompletedWork
                // whether it has rows or not.
                _manager.DataSyncEventArgs.TotalWork = _localServerConfig.ScopeTable.Length;

                LogProgressInfo("Analyzing sending data...");

                DataSet tableChange = null;

                // Row counts come from the sending side: the remote side for a download, the local
                // side for any other direction.
                if (dataSyncRequest.Direction == Enum.Direction.DownLoad)
                {
                    tableChange = _remoteDatabaseInstance.GetRowCount();
                }
                else
                {
                    tableChange = _localDatabaseInstance.GetRowCount();
                }

                EnumerableRowCollection<DataRow> dataRows = tableChange.Tables[0].AsEnumerable();

                int syncCount = 1;

                foreach (var table in _localServerConfig.ScopeTable)
                {
                    int recordCount = 0;

                    try
                    {
                        // Takes the rowcount of the first row whose tablename matches without
                        // regard to case; no match makes First throw, and the catch treats that as
                        // zero rows.
                        recordCount = dataRows.Where(dr => dr.Field<string>("tablename").ToLower() == table.ToLower()).Select(dr => dr.Field<int>("rowcount")).First();
                    }
                    catch
                    {
                        recordCount = 0;
                    }

                    // A table with no rows is logged and counted as done without creating any
                    // agent.
                    if (recordCount == 0)
                    {
                        LogProgressInfo("Sending table [" + table + "]...");

                        _manager.DataSyncEventArgs.CompletedWork += 1;

                        continue;
                    }
                    else if (recordCount > 0)
                    {
                        // Number of batches is the floor of rows over BatchSize, at least one,
                        // plus one for a partial last batch: 2500 rows at 1000 gives 2 and then 3;
                        // 500 rows gives 0, raised to 1; 2000 rows stays at exactly 2. A BatchSize
                        // of zero makes the decimal division throw.
                        syncCount = (int)Math.Floor((decimal)recordCount / (decimal)_localServerConfig.BatchSize);
                        syncCount = syncCount > 0 ? syncCount : 1;
                        if (recordCount != syncCount * _localServerConfig.BatchSize && recordCount > _localServerConfig.BatchSize)
                        {
                            syncCount = syncCount + 1;
                        }
                    }
                    LogProgressInfo("Sending table [" + table + "]...");


                    // Batch numbers start at 1; each batch asks both sides for a provider for this
                    // table and batch number.
                    for (int i = 1; i <= syncCount; i++)
                    {
                        object remoteProvider;


                        BulkInsertProvider localProvider = (BulkInsertProvider)_localDatabaseInstance.GetBulkInsertProvider(table, i);

                        // The remote provider's type follows connectionMode. A local remote side
                        // returns a plain provider, and any other mode returns a proxy.
                        if (connectionMode == Enum.ConnectionMode.Local)
                        {
                            remoteProvider = (BulkInsertProvider)_remoteDatabaseInstance.GetBulkInsertProvider(table, i);
                        }
                        else
                        {
                            remoteProvider = (BulkInsertProviderProxy)_remoteDatabaseInstance.GetBulkInsertProvider(table, i);
                        }


                        // A new agent is created per batch; both attached handlers are empty, so
                        // counts come only from WriteToServer's return value.
                        BulkInsertAgent agent = new BulkInsertAgent();

                        agent.ChangesSelected += new BulkInsertAgent.BulkInsertSelectedEvent(agent_ChangesSelected);

                        agent.ChangesApplied += new BulkInsertAgent.BulkInsertAppliedEvent(agent_ChangesApplied);

                        agent.LocalProvider = localProvider;

                        agent.RemoteProvider = remoteProvider;

                        // Any direction other than DownLoad is sent as an upload.
                        if (dataSyncRequest.Direction == Enum.Direction.DownLoad)
                        {
                            agent.Direction = BulkInsertDirection.Download;
                        }
                        else
                        {
                            agent.Direction = BulkInsertDirection.Upload;
                        }

                        // The returned count is added to both total and applied, so the two stay
                        // equal and the failed count stays at zero.
                        int insertChange = agent.WriteToServer();

                        _changeTotal += insertChange;

                        _changeFailed = _changeFailed;

                        _changeApplied += insertChange;

                        // Shows the batch number times BatchSize against the table's row count.
                        LogProgressInfo(string.Format("Sending table [{0} of {1}/{2}]...", table, i * _localServerConfig.BatchSize, recordCount));
                    }

                    _manager.DataSyncEventArgs.CompletedWork += 1;
                }

                // The summed counts go to one direction only; the other direction's fields stay
                // zero.
                if (dataSyncRequest.Direction == Enum.Direction.DownLoad)
                {
                    _downloadTotal = _changeTotal;
                    _downloadApplied = _changeApplied;
                    _downloadFailed = _changeFailed;
                }
                else
                {
                    _uploadTotal = _changeTotal;
                    _uploadApplied = _changeApplied;
                    _uploadFailed = _changeFailed;
                }

                DateTime _endTime = DateTime.UtcNow;

                // The stage summary takes both directions' counters; the unused direction
                // contributes zeros.
                _manager.WriteLine(ProgressArgumentParser.ParseStageStatistics(_startTime, _endTime, _downloadApplied, _downloadFailed, _downloadTotal, _uploadApplied, _uploadFailed, _uploadTotal));

                if (_localServerConfig.NeedsScope || _remoteServerConfig.NeedsScope
                    || dataSyncRequest.SyncScopeProvider == Enum.SyncScopeProvider.FileSystem)
                {
                    // The server index update runs only for the default "jallavik" scope, compared
                    // without regard to case.
                    if (currentScope.ToLower() == "jallavik")
                    {
                        _manager.ScopeInitializing = true;
                        ServerIndexUpdater serverIndexUpdater = new ServerIndexUpdater(this, _localDatabaseInstance, _remoteDatabaseInstance);
                        serverIndexUpdater.UpdateServer(dataSyncRequest, _localServerConfig, _remoteServerConfig, currentScope);
                    }
                }

                // Reached only when everything above completed, so the finalizer sees HasError as
                // false.
                _hasError = false;

                // Any exception while building the result text or raising progress is swallowed,
                // so the statistics below are still recorded.
                try
                {
                    if (_localServerConfig.NeedsScope || _remoteServerConfig.NeedsScope)
                    {
                        // Runs that involve scope setup report one combined count; otherwise the
                        // template depends on direction and takes both directions' counters.
                        _resultBuilder.AppendLine(string.Format(DataMessageResource.NeedsScopeSyncResult,
                            _startTime, _endTime, dataSyncRequest.Direction, _changeApplied, _changeFailed, _changeTotal, currentScope));
                    }
                    else
                    {
                        // The appended text is the two characters backslash and n, not a line
                        // break.
                        _resultBuilder.AppendLine(string.Format(Utility.RaisedResultTemplate(dataSyncRequest.Direction),
                        _startTime, _endTime, currentScope, _uploadApplied, _uploadFailed, _uploadTotal, _downloadApplied, _downloadFailed, _downloadTotal) + "\\n");
                    }

                    // Progress is forced to 100 of 100 to mark completion, replacing the per-table
                    // count.
                    _manager.DataSyncEventArgs.CompletedWork = 100;

                    _manager.DataSyncEventArgs.TotalWork = 100;

                    _manager.DataSyncEventArgs.Log = _resultBuilder.ToString();

                    _manager.RaiseSessionProgress(_manager.DataSyncEventArgs);
                }
                catch
                {
                }

                // Row versions come from each side's server info, captured near the start of the
                // run.
                _dataSyncStatistics = new DataSyncStatistics(currentScope, _localServerConfig.MinActiveRowVersion, _remoteServerConfig.MinActiveRowVersion, _uploadApplied, _uploadFailed, _uploadTotal, _downloadApplied, _downloadFailed, _downloadTotal);

                _dataSyncStatisticsLookUp.Add(currentScope, _dataSyncStatistics);

                // Resets the per-direction counters once they are stored in the entry.
                _downloadTotal = _downloadApplied = _downloadFailed = _uploadTotal = _uploadApplied = _uploadFailed = 0;
            }
            catch (Exception ex)
            {
                _manager.WriteLine(ex.ToString());
                throw;
            }
            finally
            {
                // HasError is added before the finalizer adds its own keys; it is still true if
                // the try block threw before the flag was cleared.
                _customStatisticsLookUp.Add("HasError", _hasError);
                DBSyncSessionFinalizer sessionFinalizer = new DBSyncSessionFinalizer(this, _localServerConfig, _remoteServerConfig, _customStatisticsLookUp);
                sessionFinalizer.FinalizeSession(currentScope, dataSyncRequest, _startTime);
            }

            // Reached only on success, since every failure is rethrown.
            return _dataSyncStatistics;
        }

        /// <summary>
        /// Replaces the shared log text and raises progress with the current work counts.
        /// </summary>
        private void LogProgressInfo(string msg)
        {
            _manager.DataSyncEventArgs.Log = msg;
            _manager.RaiseSessionProgress(_manager.DataSyncEventArgs);
        }

        private void agent_ChangesApplied(object sender, BulkInsertAppliedEventArgs e)
        {
        }

        private void agent_ChangesSelected(object sender, BulkInsertSelectedEventArgs e)
        {
        }

        #region IDBSyncTasksClient Members
        /// <summary>
        /// These members let the helpers given this handler reach the manager, positions, per-scope
        /// statistics and both database instances.
        /// </summary>
        public DataSyncManager Manager { get { return _manager; } }

        public string LocalPosition
        {
            get
            {
                return _localPosition;
            }
            set
            {
                _localPosition = value;
            }
        }

        public string RemotePosition
        {
            get
            {
                return _remotePosition;
            }
            set
            {
                _remotePosition = value;
            }
        }

        public Dictionary<string, DataSyncStatistics> DataSyncStatisticsLookUp
        {
            get
            {
                return _dataSyncStatisticsLookUp;
            }
        }

        public LocalDatabase LocalDatabaseInstance
        {
            get
            {
                return _localDatabaseInstance;
            }
        }

        public ISyncDatabase RemoteDatabaseInstance
        {
            get
            {
                return _remoteDatabaseInstance;
            }
        }
        #endregion

        #region IDisposable Members
        /// <summary>
        /// Disposes the remote side before the local side; either may be null if BulkImport failed
        /// early or was never called.
        /// </summary>
        public void Dispose()
        {
            if (_remoteDatabaseInstance != null)
            {
                _remoteDatabaseInstance.Dispose();
            }
            if (_localDatabaseInstance != null)
            {
                _localDatabaseInstance.Dispose();
            }
        }
        #endregion
    }
}
