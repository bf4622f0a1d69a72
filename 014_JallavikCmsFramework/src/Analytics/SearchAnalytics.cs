/*
 * Buffers search phrases in a static DataTable and bulk-copies them into KeyWords_tbl once a row
 * count or an elapsed-time threshold is reached. Both thresholds come from the analyticsSettings
 * config section. TrackSearch adds a row under SyncLock, and ConditionalWriteToDatabase then
 * checks the thresholds and starts a background thread that runs WriteToDatabase. That method
 * checks the thresholds again under the same lock, copies the buffer, resets the timer and drops
 * the table, then writes the copy outside the lock. All of this state is static and shared by
 * every instance.
 */
using System;
using System.Configuration;
using System.Collections.Specialized;
using System.Threading;
using System.Data;
using System.Data.SqlClient;

using Jallavik.Cms.Framework;

namespace Jallavik.Cms.Framework.Analytics
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [Obsolete("Use  Jallavik.Cms.Framework.Analytics.SearchAnalyticsManager")]
    public class SearchAnalytics : CmsApi<SearchAnalytics>
    {
        #region Constructors

        public SearchAnalytics() : base() { }

        //Overload constructor takes an input of ApiAccessMode
        public SearchAnalytics(ApiAccessMode mode) : base(mode) { }
        #endregion
        /// <summary>
        /// SyncLock serializes creating the buffer, adding rows to it and swapping it out for a
        /// write.
        /// </summary>
        private static object SyncLock = new object();
        private static string _ConnectionString = "";
        private static System.Data.DataTable _InMemoryKeyWords = null;
        private static NameValueCollection _AnalyticsConfig = null;
        /// <summary>
        /// Set when the type initializes, so the time threshold counts from then until the first
        /// write, and from each write after that.
        /// </summary>
        private static DateTime LastWriteTime = System.DateTime.UtcNow;

        private static System.Collections.Specialized.NameValueCollection AnalyticsConfig
        {
            get
            {
                if (_AnalyticsConfig == null)
                {
                    try
                    {
                        // If reading the section throws, the field stays null and the read is
                        // tried again on the next access.
                        _AnalyticsConfig = (System.Collections.Specialized.NameValueCollection)ConfigurationManager.GetSection("analyticsSettings");
                    }
                    catch
                    {
                    }
                }
                return _AnalyticsConfig;
            }
        }

        private static int HitsToWrite
        {
            get
            {
                // A missing section or key ends up as 0 here. With 0, the row-count check in
                // WriteToDB passes on every call, so each tracked search starts a write.
                try
                {
                    return System.Convert.ToInt32(AnalyticsConfig.Get("recordsBeforeWrite"));
                }
                catch
                {
                    return 0;
                }
            }
        }
        private static int TimeBeforeWrite
        {
            get
            {
                // A value of 0 turns the time-based check in WriteToDB off.
                try
                {
                    return System.Convert.ToInt32(AnalyticsConfig.Get("timeBeforeWrite"));
                }
                catch
                {
                    return 0;
                }
            }
        }
        private static string ConnectionString
        {
            get
            {
                // Re-reads configuration only while the cached value is blank. If the
                // "Jallavik.DbConnection" entry is absent, the empty string is returned.
                if (_ConnectionString.Trim().Length == 0 && ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"] != null)
                {
                    _ConnectionString = ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ConnectionString;
                }
                return _ConnectionString;
            }
        }
        private static DataTable InMemoryKeyWords
        {
            get
            {
                if (_InMemoryKeyWords == null)
                {
                    lock (SyncLock)
                    {
                        // The second null check runs inside the lock so that only one thread
                        // builds the table. It also matters after a write sets the field back to
                        // null.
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
        /// Conditional WriteToData Base if records are greater than records before write
        /// </summary>
        private static bool WriteToDB
        {
            get
            {
                // Example: with recordsBeforeWrite = 50, the 50th buffered row makes this true.
                if (InMemoryKeyWords.Rows.Count >= HitsToWrite)
                {
                    return true;
                }

                // Ticks / 10,000,000 gives whole seconds, and Duration makes the gap positive.
                // Example: with timeBeforeWrite = 60, a gap of 60.9 s becomes 60, which is not
                // greater than 60. A gap of 61 s passes.
                if (TimeBeforeWrite != 0 && System.DateTime.UtcNow.Subtract(LastWriteTime).Duration().Ticks / 10000000 > TimeBeforeWrite)
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// If checkpoint meats write the keywords to the Database
        /// </summary>
        private static void ConditionalWriteToDatabase()
        {
            try
            {
                if (WriteToDB)
                {
                    // The write runs on its own thread so TrackSearch returns without waiting on
                    // SQL. Exceptions are swallowed inside the thread, so they do not escape as
                    // unhandled thread exceptions.
                    Thread _Thread = new Thread(delegate()
                    {
                        try
                        {
                            WriteToDatabase();
                        }
                        catch
                        {
                        }
                    });
                    _Thread.Start();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// The order matters. MarkSearch fills columns by index 0–3, and WriteToDatabase maps
        /// ordinal i to destination ordinal i.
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
            SqlBulkCopy bulkCopy = null;
            bool processInMemRows = true;
            try
            {
                bulkCopy = new SqlBulkCopy(ConnectionString);
                bulkCopy.DestinationTableName = "KeyWords_tbl";

                DataTable inMem = null;
                lock (SyncLock)
                {
                    // Each qualifying call can start its own thread, so only a thread that still
                    // sees the thresholds met takes rows. A later thread sees the fresh buffer and
                    // copies it only if it meets a threshold again.
                    if (WriteToDB)
                    {
                        // The copy is taken under the lock so no row is added mid-copy. Nulling
                        // the field makes the next InMemoryKeyWords access create an empty table
                        // with the four columns.
                        inMem = InMemoryKeyWords.Copy();
                        LastWriteTime = System.DateTime.UtcNow;
                        _InMemoryKeyWords = null;
                    }
                    else
                    {
                        processInMemRows = false;
                    }
                }

                if (processInMemRows && inMem != null)
                {
                    // Maps the four buffer columns positionally onto the first four destination
                    // columns.
                    for (int i = 0; i < 4; i++)
                    {
                        bulkCopy.ColumnMappings.Add(new SqlBulkCopyColumnMapping(i, i));
                    }
                    bulkCopy.WriteToServer(inMem);
                    bulkCopy.Close();
                }
            }
            catch (Exception exc)
            {

                // The rethrown exception reaches the thread delegate, which discards it. The
                // finally block still closes bulkCopy.
                throw exc;
            }
            finally
            {

                if (bulkCopy != null)
                {
                    bulkCopy.Close();
                }
            }
        }
        /// <summary>
        /// Track Search
        /// </summary>
        /// <param name="searchPhrase">phrase to store</param>
        /// <param name="languageId">language id for phrase</param>
        /// <param name = "isWorkareaSearch"> true if search was conducted from within the workarea search</param>
        public static void TrackSearch(string searchPhrase, int languageId, bool isWorkareaSearch)
        {
            // store and track hoa many times this keyword is used
            MarkSearch(searchPhrase, languageId, isWorkareaSearch);
        }
        /// <summary>
        /// Load data to in memory keywords table
        /// </summary>
        /// <param name="keywords">KeyWord pharse</param>
        /// <param name="language_id">Langauge Id</param>
        /// <param name="workarea_search">true if search was conducted from within the workarea search</param>
        private static void MarkSearch(string keywords, int language_id, bool workarea_search)
        {
            lock (SyncLock)
            {
                DataRow nr = InMemoryKeyWords.NewRow();
                nr[0] = keywords;
                nr[1] = System.DateTime.UtcNow;
                nr[2] = language_id;
                // The workarea flag is stored as 1 or 0, and the timestamp is UTC.
                nr[3] = workarea_search ? 1 : 0;
                InMemoryKeyWords.Rows.Add(nr);
            }
            // The threshold check runs after the lock is released.
            ConditionalWriteToDatabase();
        }
    }
}
