/*
 * Records the keywords of each search for analytics. When the connection's provider is SQL Server,
 * each search becomes a row in a shared static in-memory table. A background thread bulk-copies
 * that table to KeyWords_tbl once a configured row count or age is reached. When the provider name
 * contains "oracle", each search is instead inserted at once over its own connection. Every access
 * to the shared table goes through SyncLock, and a write swaps the table for a fresh one under
 * that lock, so new searches keep buffering while the copied rows are sent.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;
using System.Data.OracleClient;
using System.Threading;

namespace Jallavik.Cms.WebSearch
{
    public class SearchAnalytics {
        // We call our WriteToDatabase every so often to clear memory.
        // We have to consider access to memory and make sure all arent trying to do this at once
        private static DataTable _InMemoryKeyWords = null;
        private static object SyncLock = new object();
        private static ThreadStart _writeWorker;
        private static string _ConnectionString = "";
        private static System.Collections.Specialized.NameValueCollection _AnalyticsConfig = null;
        /// <summary>
        /// Loaded on first use from the "analyticsSettings" section. A failure to read the section
        /// is swallowed and leaves the field null, so the read is tried again on the next access.
        /// </summary>
        private static System.Collections.Specialized.NameValueCollection AnalyticsConfig
        {
            get
            {
                if (_AnalyticsConfig == null)
                    try
                    {
                        _AnalyticsConfig = (System.Collections.Specialized.NameValueCollection)ConfigurationManager.GetSection("analyticsSettings");
                    }
                    catch { }

                return _AnalyticsConfig;
            }
        }
        /// <summary>
        /// Number of buffered rows that triggers a write. Any failure, including a null
        /// AnalyticsConfig, yields 0. With 0, the test Rows.Count &gt;= HitsToWrite in WriteToDB is
        /// always true, so every buffered search starts a write.
        /// </summary>
        private static int HitsToWrite
        {
            get
            {
                try
                {
                    return Convert.ToInt32(AnalyticsConfig.Get("recordsBeforeWrite"));
                }
                catch
                {
                    return 0;
                }
            }
        }
        /// <summary>
        /// Age threshold in seconds for a time-based write. Any failure yields 0, and WriteToDB
        /// then skips the time test entirely.
        /// </summary>
        private static int TimeBeforeWrite
        {
            get
            {
                try
                {
                    return Convert.ToInt32(AnalyticsConfig.Get("timeBeforeWrite"));
                }
                catch
                {
                    return 0;
                }
            }
        }
        /// <summary>
        /// Cached after the first non-empty read. If the "Jallavik.DbConnection" entry is absent,
        /// the value stays "" and is looked up again on each access.
        /// </summary>
        private static string ConnectionString
        {
            get
            {
                if (_ConnectionString.Trim().Length == 0 && ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"] != null)
                {
                    _ConnectionString = ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ConnectionString;
                }
                return _ConnectionString;
            }
        }
        /// <summary>
        /// Creates the buffer on first use with double-checked locking. The inner null test is
        /// needed because another thread may have created the table while this one waited for the
        /// lock. Without it, a second thread would replace a table that already holds rows.
        /// </summary>
        private static DataTable InMemoryKeyWords
        {
            get
            {
                if (_InMemoryKeyWords == null)
                {
                    lock (SyncLock)
                    {
                        // Anyone have a question as to why this HAS to be FIRST?
                        if (_InMemoryKeyWords == null)
                        {
                            _InMemoryKeyWords = new DataTable();
                            SetColumns(_InMemoryKeyWords);
                        }
                    }
                }
                return _InMemoryKeyWords;
            }
        }
        /// <summary>
        /// Starts at type load, so the first time-based write is measured from then.
        /// </summary>
        private static DateTime LastWriteTime = DateTime.UtcNow;

        /// <summary>
        /// Set by the first MarkSearch call. IsOracleBitSet records that IsOracle has been
        /// computed, so the provider name is read only once.
        /// </summary>
        private static bool IsOracle = false;
        private static bool IsOracleBitSet = false;

        /// <summary>
        /// True when the buffered row count reaches HitsToWrite, or when TimeBeforeWrite is
        /// non-zero and more whole seconds than that have passed since LastWriteTime. Ticks are 100
        /// ns, so dividing by 10,000,000 gives seconds. With TimeBeforeWrite 60, a gap of 90.5 s
        /// gives 90 &gt; 60 and triggers a write, while a gap of exactly 60 s does not.
        /// </summary>
        private static bool WriteToDB
        {
            get
            {
                if (InMemoryKeyWords.Rows.Count >= HitsToWrite)
                    return true;

                if (TimeBeforeWrite != 0)
                {
                    DateTime Now = DateTime.UtcNow;
                    TimeSpan span = Now.Subtract(LastWriteTime);

                    if ((span.Duration().Ticks / 10000000) > TimeBeforeWrite)
                        return true;
                }
                return false;
            }
        }
        private static void ConditionalWriteToDatabase()
        {

            try
            {
                // Each trigger starts a new thread, so the search request does not wait for the
                // database. Exceptions inside that thread, and any raised while evaluating
                // WriteToDB here, are swallowed.
                if (WriteToDB)
                {
                    // Do this a different thread
                    Thread t = new Thread(new ThreadStart(delegate { try { WriteToDatabase(); } catch { } }));
                    t.Start();
                }
            }
            catch { }
        }
        /// <summary>
        /// The order matters: WriteToDatabase maps these four columns by ordinal 0–3 onto the first
        /// four columns of KeyWords_tbl, so reordering or inserting a column here changes which
        /// destination column each value lands in.
        /// </summary>
        private static void SetColumns(DataTable table)
        {
            table.Columns.Add(new DataColumn("keywords"));
            table.Columns.Add(new DataColumn("datecreated"));
            table.Columns.Add(new DataColumn("language_id"));
            table.Columns.Add(new DataColumn("workarea_search"));
        }
        private static void WriteToDatabase()
        {
            SqlBulkCopy bulk = null;
            bool OkToWrite = true;
            try
            {
                bulk = new SqlBulkCopy(ConnectionString);
                bulk.DestinationTableName = "KeyWords_tbl";
                // WriteToDB is checked again under the lock because consecutive searches can each
                // start a write thread. Only the first thread to get here takes the rows; later
                // ones see the fresh table and stop unless it already meets the threshold.
                DataTable TempTable = null;
                // Copy the InMemory Data and give it to bulk copy to write to DB
                lock (SyncLock)
                {
                    // Before we lock, let's make sure we really need one
                    if (WriteToDB)
                    {
                        // Copying, stamping the time and dropping the buffer happen together under
                        // one lock, so no search added in between is lost or sent twice. The next
                        // access to InMemoryKeyWords creates a new empty table.
                        TempTable = InMemoryKeyWords.Copy();
                        LastWriteTime = DateTime.UtcNow; // YAY NEW WRITE TIME
                        _InMemoryKeyWords = null;
                    }
                    else
                    {
                        // Another write thread already took the rows, so there is nothing to send.
                        OkToWrite = false;
                    }
                }
                // The database round trip happens outside the lock, so MarkSearch callers are not
                // blocked while rows are sent.
                if (OkToWrite && TempTable != null)
                {
                    // Name our mappings
                    for (int i = 0; i < 4; i++)
                    {
                        bulk.ColumnMappings.Add(new SqlBulkCopyColumnMapping(i, i));
                    }
                    bulk.WriteToServer(TempTable);
                    bulk.Close();
                }
            }
            catch (Exception ex)
            {
                // The buffer was already cleared above, so rows of a batch that fails here are not
                // put back. The rethrown exception ends at the swallowing catch in
                // ConditionalWriteToDatabase.
                throw ex;
            }
            finally
            {
                if (bulk != null)
                {
                    bulk.Close();
                }
            }
        }
        #region Public Methods
        /// <summary>
        /// Called once per search. The workarea flag is stored as 1 or 0 on both paths.
        /// </summary>
        public static void MarkSearch(string keywords, int language_id, bool workarea_search)
        {
            if (!IsOracleBitSet)
            {
                // This is a case-insensitive substring test, so a provider name such as
                // "System.Data.OracleClient" selects the Oracle path.
                IsOracle = ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ProviderName.ToLower().IndexOf("oracle") > -1;
                IsOracleBitSet = true;
            }
            DataRow NewRow;
            lock (SyncLock)
            {
                NewRow = InMemoryKeyWords.NewRow();
                NewRow["keywords"] = keywords;
                NewRow["datecreated"] = DateTime.UtcNow;
                NewRow["language_id"] = language_id;
                NewRow["workarea_search"] = (workarea_search ? 1 : 0);
            }
            if (IsOracle) //For Oracle
            {
                OracleConnection conn = null;
                try
                {
                    conn = new OracleConnection(ConnectionString);
                    conn.Open();
                    // The UTC time is formatted as text and parsed back by TO_DATE with a matching
                    // mask. Keywords go in as a bound parameter, with null sent as DBNull. Any
                    // failure in this insert is ignored and the caller continues.
                    string date = DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss");
                    string SQL = "INSERT INTO KeyWords_tbl " +
                        "(keywords, datecreated, language_id, workarea_search) " +
                        "VALUES (:keywords, TO_DATE ( '" + date + "', 'YYYY-MM-DD HH24:MI:SS'), " + language_id + ", " + (workarea_search ? 1 : 0) + ")";
                    OracleCommand cmd = new OracleCommand(SQL, conn);
                    cmd.Parameters.AddWithValue("keywords", (object)keywords ?? DBNull.Value);
                    cmd.ExecuteNonQuery();
                }
                catch
                {
                }
                finally
                {
                    if (conn != null)
                    {
                        conn.Close();
                    }
                }
            }
            else //For MSSQL DB
            {
                lock (SyncLock)
                {
                    // Values are added through ItemArray rather than passing NewRow itself.
                    // Rows.Add(object[]) builds a new row in whichever table is current, while
                    // NewRow came from the table present at the first lock, which a write thread
                    // may have replaced in between.
                    InMemoryKeyWords.Rows.Add(NewRow.ItemArray);
                }
                // Checked after every buffered search, so the thresholds are tested on each call.
                ConditionalWriteToDatabase();
            }
        }
        #endregion Public Methods
    }
}
