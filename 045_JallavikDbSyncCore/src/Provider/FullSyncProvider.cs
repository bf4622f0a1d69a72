/*
 * Supplies the change-selection command for each table of a full sync and opts out of per-table
 * query generation. For the urlaliasmapping table it builds an inline text query from the table's
 * filter script, adding an alias-type and timestamp condition whose table alias depends on the
 * site version. Every other table uses its sync_<table>_selectchanges stored procedure, and both
 * paths get the same four sync parameters.
 */
namespace Jallavik.DbSync.Core.Provider
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using Script;
    using FileSync.Common;

    internal class FullSyncProvider : BaseParallelSyncProvider
    {
        /// <summary>
        /// SQL Server version compatibility is defined in this level
        /// because of the compatibility differences.
        /// </summary>
        /// <returns>Command object to use.</returns>
        protected override SqlCommand getIncrementalChangesCommand(ScopeTable tableInfo)
        {
            SqlCommand sqlCommand = new SqlCommand();

            // ToLower makes the table-name match case-insensitive, so UrlAliasMapping also takes
            // this path.
            if (tableInfo.Name.ToLower() == "urlaliasmapping")
            {
                // Only this text command is given the session timeout here; the procedure command
                // keeps whatever SqlProcCommand sets.
                sqlCommand.CommandTimeout = this.sessionData.ConnectionTimeout;
                sqlCommand.CommandType = CommandType.Text;
                var script = new FilterScript(tableInfo);
                // With no site version known, the compatibility check below runs against Cms901.
                var siteVersion = CmsVersion.Cms901;
                if (_siteVersion.HasValue)
                {
                    siteVersion = _siteVersion.Value;
                }
                // Compatible sites filter AliasTypeID on alias t, others on alias c; both append
                // to ActualQuery, so that query must end where a WHERE clause can follow.
                if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.CmsVersion902, siteVersion))
                {
                    sqlCommand.CommandText = script.ActualQuery + " WHERE t.AliasTypeID = 3 and t.sync_row_timestamp > @sync_min_timestamp";
                }
                else
                {
                    sqlCommand.CommandText = script.ActualQuery + " WHERE c.AliasTypeID = 3 and t.sync_row_timestamp > @sync_min_timestamp";
                }
            }
            else
            {
                sqlCommand = this.SqlProcCommand("sync_" + tableInfo.Name + "_selectchanges");
            }
            // Declared on both paths but given no values here; the text query refers only to
            // @sync_min_timestamp.
            sqlCommand.Parameters.Add("@sync_metadata_only", SqlDbType.Int);
            sqlCommand.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
            sqlCommand.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
            sqlCommand.Parameters.Add("@sync_initialize", SqlDbType.Int);

            return sqlCommand;
        }

        public FullSyncProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion)
            : base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
        }

        protected override string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            // Returns null, whereas the filtered providers return string.Empty when they have
            // nothing to filter on.
            return null;
        }
    }
}
