/*
 * Produces a preview DataSet of pending changes between the local database and a RemoteDatabase.
 * GetPreviewChanges builds both instances and requires that neither side needs scope setup and
 * that their MaxIndex values match. It then fetches the two sync providers in parallel and runs a
 * SyncOrchestrator, and reads the result from the remote proxy's PreviewData. Providers are
 * disposed and both sessions are finalized with no statistics in the finally block.
 */
using System;
using System.Data;
using System.Linq;
using Jallavik.DbSync.Core;
using Microsoft.Synchronization.Data;
using Microsoft.Synchronization;
using Jallavik.FileSync.Common;
using Enum = Jallavik.DbSync.Core.Enum;

namespace Jallavik.DbSync.Framework
{
    internal class DBSyncPreviewRequestHandler : IDisposable
    {
        /// <summary>
        /// Holds the last Synchronize result; the caller receives only the preview data.
        /// </summary>
        SyncOperationStatistics _operationStatistics;
        LocalDatabase _localDatabaseInstance;
        RemoteDatabase _remoteDatabaseInstance;
        SyncServerData _localSyncServerData;
        SyncServerData _remoteSyncServerData;
        /// <summary>
        /// Exceptions are logged with the request and direction and rethrown; changes is assigned
        /// only on the success path.
        /// </summary>
        internal void GetPreviewChanges(DataSyncRequest dataSyncRequest, Enum.Direction direction, out DataSet changes)
        {
            DbSyncProvider localProvider = null;
            DbSyncProviderProxy remoteProvider = null;
            try
            {
                try
                {
                    // The remote side is always a RemoteDatabase here, whatever the request's URL.
                    InitializeDBInstances(dataSyncRequest);
                    if (_localSyncServerData.NeedsScope)
                    {
                        throw new DatabaseSyncValidationException(DataMessageResource.InvalidLocalSyncPosition);
                    }
                    if (_remoteSyncServerData.NeedsScope)
                    {
                        throw new DatabaseSyncValidationException(DataMessageResource.InvalidRemoteSyncPosition);
                    }
                    if (_localSyncServerData.MaxIndex != _remoteSyncServerData.MaxIndex)
                    {
                        throw new ServerMaxIndexesDoNotMatchException(string.Format(DataMessageResource.InvalidMaxIndex, _localSyncServerData.MaxIndex, _remoteSyncServerData.MaxIndex));
                    }

                    // Both providers are fetched at once; each as cast leaves its provider null if
                    // the returned type differs.
                    TaskParallelizer.ExecuteInParallel(() => { localProvider = _localDatabaseInstance.GetSyncProvider(true) as DbSyncProvider; }, () => { remoteProvider = _remoteDatabaseInstance.GetSyncProvider(true) as DbSyncProviderProxy; });
                    SyncOrchestrator syncOrchestrator = new SyncOrchestrator();
                    syncOrchestrator.LocalProvider = localProvider;
                    syncOrchestrator.RemoteProvider = remoteProvider;
                    // Direction is worked out for the fixed "jallavik" scope name.
                    syncOrchestrator.Direction = Utility.GetDirectionOrder(direction, dataSyncRequest, "jallavik");
                    try
                    {
                        _operationStatistics = syncOrchestrator.Synchronize();
                    }
                    catch (Exception e)
                    {
                        // Two known exception texts from Synchronize are ignored silently, and any
                        // other exception is logged as a warning and rethrown. PreviewData is read
                        // only after a completed or ignored run.
                        if (e.ToString().ToLower().IndexOf("System.Exception: Exception of type 'System.Exception' was thrown.".ToLower()) == -1
                            && e.ToString().ToLower().IndexOf("at Microsoft.Synchronization.CoreInterop.ISyncSession.Start(CONFLICT_RESOLUTION_POLICY resolutionPolicy,".ToLower()) == -1)
                        {
                            var cat = WriterCategories.Join("dbsync", "warning");

                            ConsoleWriter.WriteLine(cat, "An internal error was thrown, which can be ignored if the operation completed without any other issues: " + e.ToString());
                            throw;
                        }
                    }
                    // Read after Synchronize returns, or after one of the two ignored exceptions.
                    changes = remoteProvider.PreviewData;
                }
                catch (Exception ex)
                {
                    ex.Log(dataSyncRequest, direction);
                    throw;
                }
            }
            finally
            {
                // Providers are disposed before the sessions are finalized; a provider is null if
                // fetching never completed.
                if (localProvider != null)
                {
                    localProvider.Dispose();
                }
                if (remoteProvider != null)
                {
                    remoteProvider.Dispose();
                }
                // Both sessions are finalized with no statistics dictionary.
                _localDatabaseInstance.FinalizeSession(null);
                _remoteDatabaseInstance.FinalizeSession(null);
            }
        }

        private void InitializeDBInstances(DataSyncRequest dataSyncRequest)
        {
            _localDatabaseInstance = new LocalDatabase(dataSyncRequest, Enum.Position.LocalSite);
            _remoteDatabaseInstance = new RemoteDatabase(dataSyncRequest, Enum.Position.RemoteSite);
            _localSyncServerData = _localDatabaseInstance.GetServerInfo();
            _remoteSyncServerData = _remoteDatabaseInstance.GetServerInfo();
        }

        #region IDisposable Members
        /// <summary>
        /// Disposes remote, then local, each only if it was created.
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
