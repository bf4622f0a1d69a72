/*
 * Moves table rows in bulk between SQL Server databases. GetBulkRows runs the assigned
 * SelectBulkRows command into a DataSet, and InsertBulkRows writes a DataSet's first table to the
 * table named TableName with SqlBulkCopy. Both methods open their own short-lived SqlConnection
 * from Connection's connection string, so Connection itself is never opened here. A caller sets
 * Connection, TableName and SelectBulkRows first, as BulkInsertFullSyncProvider.GetProvider does.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Jallavik.DbSync.Core.Provider {
    public class BulkInsertProvider : IBulkInsertProvider {

        #region properties
        public IDbConnection Connection { get; set; }

        public string ScopeName { get; set; }

        #endregion



        /// <summary>
        /// The DataSet and its single filled table are both named after TableName. An empty result
        /// still returns a DataSet containing that table.
        /// </summary>
        public DataSet GetBulkRows() {
            DataSet ds = new DataSet(this.TableName);
            try {
                using (SqlConnection conn = new SqlConnection(this.Connection.ConnectionString)) {
                    using (SqlCommand command = this.SelectBulkRows) {
                        // The command is bound to the fresh connection created above, so any
                        // connection it carried before is replaced.
                        command.Connection = conn;
                        conn.Open();
                        SqlDataAdapter da = new SqlDataAdapter(command);
                        da.Fill(ds, this.TableName);
                    }
                }
            } catch (Exception ex) {
                throw ex;
            }

            return ds;
        }

        public int InsertBulkRows(DataSet data) {
            // The input is kept in SourceData, so it stays available after the call. A null input
            // skips the copy and returns 0.
            this.SourceData = data;
            int dataNumber = 0;
            try {
                if (this.SourceData != null) {
                    // The count is taken from the input before writing. It is the number of rows
                    // offered, not a count reported by the server.
                    dataNumber = this.SourceData.Tables[0].Rows.Count;
                    using (SqlConnection conn = new SqlConnection(this.Connection.ConnectionString)) {
                        using (SqlBulkCopy bc = new SqlBulkCopy(conn)) {
                            // Rows are sent in batches of 500. A table of 1200 rows goes as 500,
                            // 500 and 200.
                            bc.BatchSize = 500;
                            // SqlRowsCopied fires after every 500 rows, but the attached handler
                            // does nothing.
                            bc.NotifyAfter = 500;
                            // The timeout is in seconds and never drops below 3600. A 15-second
                            // connection timeout gives 3600.
                            bc.BulkCopyTimeout = conn.ConnectionTimeout > 3600 ? conn.ConnectionTimeout : 3600;

                            // Each source column is mapped to the destination column with the same
                            // name. The destination table must therefore have a column for every
                            // column in the DataSet.
                            foreach (DataColumn dc in this.SourceData.Tables[0].Columns) {
                                bc.ColumnMappings.Add(dc.ColumnName, dc.ColumnName);
                            }

                            bc.SqlRowsCopied += new SqlRowsCopiedEventHandler(bc_SqlRowsCopied);
                            bc.DestinationTableName = this.TableName;
                            conn.Open();
                            bc.WriteToServer(this.SourceData.Tables[0]);
                        }
                    }
                }
            } catch (Exception ex) {
                throw ex;
            }

            return dataNumber;
        }

        void bc_SqlRowsCopied(object sender, SqlRowsCopiedEventArgs e) {
        }

        public SqlCommand SelectBulkRows { get; set; }

        public DataSet SourceData { get; set; }
       
        public string TableName { get; set; }
    }
}
