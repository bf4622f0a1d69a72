/*
 * Passes conflict rows from one database to the other's RunDcc for one request. RunDcc validates
 * the configuration and both servers, and rejects the run if either side needs scope setup or the
 * MaxIndex values differ. It then runs the remote step and the local step in that order, and each
 * step acts only for its own directions. Both sessions are finalized with no statistics whether
 * the run succeeds or fails.
 */
using System;
using Jallavik.DbSync.Core;
using Microsoft.Synchronization.Data;
using Microsoft.Synchronization;
using Jallavik.FileSync.Common;
using Enum = Jallavik.DbSync.Core.Enum;

namespace Jallavik.DbSync.Framework
{
    internal class RunDCCRequestHandler : IDisposable
    {
        /// <summary>
        /// Result of the last RunDcc call made on either side; stays 0 when no step applies or no
        /// conflict rows are found.
        /// </summary>
        private long _recordCount;
        private LocalDatabase _localDatabaseInstance;
        private RemoteDatabase _remoteDatabaseInstance;
        private ConflictRowList _rowsWithConflict;
        private SyncServerData _localSyncServerData;
        private SyncServerData _remoteSyncServerData;
        DataSyncManager _manager;

        internal RunDCCRequestHandler(DataSyncManager manager)
        {
            _manager = manager;
        }

        internal long RunDcc(DataSyncRequest request)
        {
            Utility.ValidateConfiguration(_manager.ReleaseVersion);
            try
            {
                InitializeDBInstances(request);

                // Server validation always uses the Default scope provider here.
                Utility.ValidateServer(_localSyncServerData, _remoteSyncServerData, _manager.ReleaseVersion, Enum.SyncScopeProvider.Default);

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

                // For the four listed directions only one step matches, so the returned count
                // comes from a single side.
                ExecuteDCCOnRemoteDB(request);

                ExecuteDCCOnLocalDB(request);
            }
            catch (Exception ex)
            {
                ex.Log(request);
                throw;
            }
            finally
            {
                // Runs even when validation fails, finalizing both sessions with no statistics
                // dictionary.
                _localDatabaseInstance.FinalizeSession(null);
                _remoteDatabaseInstance.FinalizeSession(null);
            }
            return _recordCount;
        }

        private void ExecuteDCCOnLocalDB(DataSyncRequest request)
        {
            // Upload directions read conflicts from the remote side by its ScopeId and hand them
            // to the local side.
            if (request.Direction == Enum.Direction.UpLoad || request.Direction == Enum.Direction.SyncWinsUpload)
            {
                _rowsWithConflict = _remoteDatabaseInstance.GetConflictRows(_remoteSyncServerData.ScopeId);

                // A null or empty list skips the call and leaves the count unchanged.
                if (_rowsWithConflict != null && _rowsWithConflict.Count > 0)
                {
                    _recordCount = _localDatabaseInstance.RunDcc(_rowsWithConflict);
                }
            }
        }

        private void ExecuteDCCOnRemoteDB(DataSyncRequest request)
        {
            // Download directions read conflicts from the local side by its ScopeId and hand them
            // to the remote side.
            if (request.Direction == Enum.Direction.DownLoad || request.Direction == Enum.Direction.SyncWinsDownload)
            {
                _rowsWithConflict = _localDatabaseInstance.GetConflictRows(_localSyncServerData.ScopeId);

                if (_rowsWithConflict != null && _rowsWithConflict.Count > 0)
                {
                    _recordCount = _remoteDatabaseInstance.RunDcc(_rowsWithConflict);
                }
            }
        }

        private void InitializeDBInstances(DataSyncRequest request)
        {
            _localDatabaseInstance = new LocalDatabase(request, Enum.Position.LocalSite);
            _remoteDatabaseInstance = new RemoteDatabase(request, Enum.Position.RemoteSite);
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
