/*
 * Builds a BulkInsertProvider for the single table named in the session. It raises the session
 * timeout and looks the table up case-insensitively in the scope description. It then attaches a
 * stored-procedure command that reads one batch of that table's rows.
 */
using System.Data.SqlClient;
using Jallavik.DbSync.Core.Provider;

namespace Jallavik.DbSync.Core.Provider {
    internal class BulkInsertFullSyncProvider : SyncProvider {
        
        /// <summary>
        /// Keeps the session, configuration and scope data in the base-class fields so that the
        /// inherited helpers GetTable and SqlProcCommand can use them.
        /// </summary>
        public BulkInsertFullSyncProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription) {
            sessionData = syncSessionData;
            configData = syncConfigData;
            this.scopeTables = scopeTables;
            this.scopeDescription = scopeDescription;
        }

        public BulkInsertProvider GetProvider() {

            BulkInsertProvider provider = new BulkInsertProvider();
            SqlConnection conn = new SqlConnection(sessionData.ConnectionString);
            // The floor is 36000 seconds, so a connection string timeout of 15 yields 36000. This
            // value must be set before SqlProcCommand runs, because that method copies it into
            // CommandTimeout.
            sessionData.ConnectionTimeout = conn.ConnectionTimeout > 36000 ? conn.ConnectionTimeout : 36000;

            provider.Connection = conn;
            provider.ScopeName = sessionData.ScopeName;

            ScopeTable ti = GetTable(sessionData.TableName);// selecting specified table from scopetableCollection
            // If the table is not found, the provider is returned with only Connection and
            // ScopeName set.
            if (ti != null ) { // if table exists

                provider.TableName = ti.Name;

                // For a table named orders this calls sync_orders_SelectBiChanges, reading batch
                // number BatchIndex with Runtime.BatchSize rows per batch.
                SqlCommand cmd1 = SqlProcCommand("sync_" + ti.Name + "_SelectBiChanges");
                cmd1.Parameters.Add("@batchSize", System.Data.SqlDbType.Int).Value = Runtime.BatchSize;
                cmd1.Parameters.Add("@batchIndex", System.Data.SqlDbType.Int).Value = sessionData.BatchIndex;
                provider.SelectBulkRows = cmd1;

            }
            return provider;
        }
    }
}
