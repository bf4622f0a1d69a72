/*
 * Serves the remote debugger tool with two requests. One returns the SiteDB configuration records
 * from SiteCommunicationService.SiteDbCommonData. The other runs caller-supplied SQL against a
 * peer database resolved through that same configuration. Query results, affected-row counts and
 * caught exception text all travel back as serialized DataSets, so the caller reads one shape.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Text.RegularExpressions;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// Supports the remote debugger tool.
    /// </summary>
    static class HandleRemoteDebuggerRequestAction
    {
        /// <summary>
        /// The SiteDB debug handler requires no parameters.
        /// </summary>
        /// <returns>SiteDB configuration data</returns>
        internal static byte[] HandleSiteDbRequestForPeer()
        {
            // The config list is both the target and the argument of GetAllSiteDBSettings. A null
            // answer becomes a null reply rather than an empty serialized list.
            List<SiteDbRecord> allSettings = SiteCommunicationService.SiteDbCommonData.SiteDbConfigList.GetAllSiteDBSettings(SiteCommunicationService.SiteDbCommonData.SiteDbConfigList);
            if (allSettings == null)
                return null;

            return BinaryObjectSerializer<List<SiteDbRecord>>.Serialize(allSettings);
        }

        /// <summary>
        /// Runs a SQL statement on the peer and returns results.
        /// </summary>
        /// <param name="parameters">Sql command (will be limited to 1000 records), Peer name and Database name.</param>
        internal static byte[] HandleSqlRequestForPeer(object[] parameters)
        {
            if (parameters.Length < 3)
                return null;

            // The regex inserts text after a leading select. For example, "  SELECT * FROM t"
            // becomes "  SELECT top 1000 * FROM t", while text not starting with select is left
            // unchanged.
            string sql = parameters[0].ToString();
            // Only a query's own select is limited; the rest of the text runs as sent.
            sql = Regex.Replace(sql, @"^\s*select\b", "$0 top 1000", RegexOptions.IgnoreCase);

            Database db = null;

            string connectionName = null;
            if (ConnStringHelper.GetConnStringName(SiteCommunicationService.SiteDbCommonData, parameters[1].ToString(), parameters[2].ToString(), out connectionName))
            {
                db = new DatabaseProviderFactory().Create(connectionName);
            }
            else
            {
                return null;
            }

            DataSet returnData = null;

            try
            {
                DbCommand cmd = db.GetSqlStringCommand(sql);
                // Text starting with insert, update or delete runs as a non-query, and its
                // affected-row count is wrapped in a one-row RecordsAffected table. Anything else
                // goes through ExecuteDataSet.
                if (Regex.IsMatch(sql, @"^\s*(?:insert|update|delete)\b", RegexOptions.IgnoreCase))
                {
                    int recordsAffected = db.ExecuteNonQuery(cmd);
                    returnData = new DataSet();
                    DataTable returnTable = new DataTable();
                    returnData.Tables.Add(returnTable);
                    returnTable.Columns.Add(new DataColumn("RecordsAffected", typeof(string)));
                    DataRow row = returnTable.NewRow();
                    row[0] = recordsAffected;
                    returnTable.Rows.Add(row);
                }
                else
                {
                    returnData = db.ExecuteDataSet(cmd);
                }
            }
            catch (Exception ex)
            {
                // Any exception from command creation or execution is logged with the parameters.
                // It is then returned as a one-row ErrorMessage table holding ex.ToString(), so
                // the caller gets data rather than an exception.
                ConsoleWriter.WriteLine(ex, parameters);
                returnData = new DataSet();
                DataTable returnTable = new DataTable();
                returnData.Tables.Add(returnTable);
                returnTable.Columns.Add(new DataColumn("ErrorMessage", typeof(string)));

                DataRow row = returnTable.NewRow();
                row[0] = ex.ToString();
                returnTable.Rows.Add(row);
            }

            if (returnData == null)
                return null;

            return BinaryObjectSerializer<DataSet>.Serialize(returnData);
        }
    }
}
