/*
 * Assigns server index values to the two databases of a sync pair after scope provisioning. The
 * side whose configuration is read (remote for bidirectional sync, local otherwise) keeps its
 * server index and records a new maximum. The other side receives that new maximum as its own
 * index, with true passed as the third argument. Both UpdateServerId calls are issued through
 * TaskParallelizer. UpdateServer is the only entry point and uses the processor and databases kept
 * from the constructor.
 */
using System;
using System.Threading.Tasks;
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;

namespace Jallavik.DbSync.Framework
{
    internal class ServerIndexUpdater
    {
        /// <summary>
        /// Defines a reference to the current SyncProcessor.
        /// </summary>
        private IDBSyncTasksClient _processor = null;

        /// <summary>
        /// Defines a reference to the local ISyncDatabase type SyncDatabase instance.
        /// </summary>
        private ISyncDatabase _localDatabaseInstance = null;

        /// <summary>
        /// Defines a reference to the remote ISyncDatabase type SyncDatabase instance.
        /// </summary>
        private ISyncDatabase _remoteDatabaseInstance = null;

        /// <summary>
        /// Stores the processor and both databases; UpdateServer reads them later without null
        /// checks.
        /// </summary>
        internal ServerIndexUpdater(IDBSyncTasksClient processor, ISyncDatabase localDB, ISyncDatabase remoteDB)
        {
            _processor = processor;
            _localDatabaseInstance = localDB;
            _remoteDatabaseInstance = remoteDB;
        }

        /// <summary>
        /// ls and rs are the local and remote server data. Only the side selected by direction is
        /// read; the other side's indexes are ignored.
        /// </summary>
        internal void UpdateServer(DataSyncRequest dataSyncRequest, SyncServerData ls, SyncServerData rs, string currentScope)
        {
            DebugWriter.MarkMethodEntry(DebugCategories.dbsync);
            // Scopes whose primary model lies outside the master model get no index update and
            // leave both databases unchanged.
            if (ScopeActionManager.IsPrimaryScopeInModelOutsideMasterModel(currentScope, dataSyncRequest.LocalSiteVersion))
            {
                DebugWriter.WriteLine(DebugCategories.dbsync, String.Format("Exiting as the current scope '{0}' is not in the master model. Only initial sync should pass through this gate.", currentScope)); 
                return;
            }

            _processor.Manager.WriteLineFormat("{0}>Begin UpdateServer...", DateTime.UtcNow.ToString());

            int currentServerIndex = 0;
            int currentMaxIndex = 0;

            // Bidirectional sync treats the remote side as the index source; every other direction
            // uses the local side.
            if (dataSyncRequest.Direction == Direction.Bidirectional)
            {
                currentServerIndex = rs.ServerIndex;
                currentMaxIndex = rs.MaxIndex;
            }
            else
            {
                currentServerIndex = ls.ServerIndex;
                currentMaxIndex = ls.MaxIndex;
            }


            // A zero server index means no index has been assigned yet on the source side, so
            // fixed values are used instead of the stored maximum.
            if (currentServerIndex == 0)
            {
                HandleServerIndexZeroCase(dataSyncRequest);
            }
            else
            {
                DebugWriter.WriteLine(DebugCategories.dbsync, "serverIndex != 0");
                // The next free index is one past the stored maximum. Example: ServerIndex 3,
                // MaxIndex 5 gives maxIndex 6, so the source side gets (3, 6, false) and the other
                // side (6, 6, true).
                currentMaxIndex++;
                HandleServerIndexNonZeroCase(dataSyncRequest, currentServerIndex, currentMaxIndex);
            }

            _processor.Manager.WriteLineFormat("{0}>End UpdateServer...", DateTime.UtcNow.ToString());
        }

        /// <summary>
        /// The source side keeps serverIndex and records the new maximum. The opposite side takes
        /// the new maximum as both its index and its maximum.
        /// </summary>
        private void HandleServerIndexNonZeroCase(DataSyncRequest dataSyncRequest, int serverIndex, int maxIndex)
        {
            if (dataSyncRequest.Direction == Direction.Bidirectional)
            {
                TaskParallelizer.ExecuteInParallel(

                   () =>
                   {
                       _remoteDatabaseInstance.UpdateServerId(serverIndex, maxIndex, false);

                   }
                   ,
                   () =>
                   {
                       _localDatabaseInstance.UpdateServerId(maxIndex, maxIndex, true);
                   }
                    , TaskCreationOptions.PreferFairness
                    );

                DebugWriter.WriteLine(DebugCategories.dbsync, "Reset max entries on _localDatabaseInstance...");
            }
            else
            {
                TaskParallelizer.ExecuteInParallel(

                    () =>
                   {
                       _localDatabaseInstance.UpdateServerId(serverIndex, maxIndex, false);

                   }
                   ,
                   () =>
                   {
                       _remoteDatabaseInstance.UpdateServerId(maxIndex, maxIndex, true);
                   }
                    , TaskCreationOptions.PreferFairness
                );

                DebugWriter.WriteLine(DebugCategories.dbsync, "Reset max entries on _remoteDatabaseInstance...");
            }
        }

        /// <summary>
        /// Same pattern as the non-zero case with serverIndex 1 and a stored maximum of 1. The
        /// source side becomes (1, 2, false) and the opposite side (2, 2, true).
        /// </summary>
        private void HandleServerIndexZeroCase(DataSyncRequest dataSyncRequest)
        {
            DebugWriter.WriteLine(DebugCategories.dbsync, "serverIndex == 0");
            if (dataSyncRequest.Direction == Direction.Bidirectional)
            {
                TaskParallelizer.ExecuteInParallel(

                   () =>
                   {
                       _remoteDatabaseInstance.UpdateServerId(1, 2, false);

                   }
                   ,
                   () =>
                   {
                       _localDatabaseInstance.UpdateServerId(2, 2, true);
                   }
                    , TaskCreationOptions.PreferFairness
                );

                DebugWriter.WriteLine(DebugCategories.dbsync, "Reset max entries on _localDatabaseInstance...");
            }
            else
            {
                TaskParallelizer.ExecuteInParallel(

                   () =>
                   {
                       _localDatabaseInstance.UpdateServerId(1, 2, false);

                   }
                   ,
                   () =>
                   {
                       _remoteDatabaseInstance.UpdateServerId(2, 2, true);
                   }
                    , TaskCreationOptions.PreferFairness
                );

                DebugWriter.WriteLine(DebugCategories.dbsync, "Reset max entries on _remoteDatabaseInstance...");
            }
        }
    }
}
