/*
 * Reads analytics data from the CMS database and content services. GetVersionDates runs a stored
 * procedure for two history versions of one item and packs the first row into a VersionCompare.
 * GetContentUrls gathers the published quick link and every alias that targets a content item and
 * language. GetSearchTerms counts search-log phrases over a day range with an inline query. Each
 * database call opens and disposes its own connection from the request's connection string.
 */
namespace Jallavik.Cms.Analytics.DataIO
{
    using Jallavik.Cms;
    using Jallavik.Cms.Analytics.Reporting;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Framework.Search;
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;


    class AnalyticsDal : BaseBusinessDal
    {
        public AnalyticsDal(EkRequestInformation requestInformation) : base(requestInformation)
        { }

        #region SQL Data Procedures
        private const string Proc_GetVersionDates = "analytics_GetVersionDates";
        private const string Sql_GetSearchTerms = "SELECT keywords, COUNT(*) AS searches FROM KeyWords_tbl WHERE datecreated >= @startDate AND datecreated < @endDate GROUP BY keywords ORDER BY COUNT(*) DESC, keywords";
        #endregion

        #region Public Methods
        public VersionCompare GetVersionDates(long itemId, int itemLanguage, long baseHistoryId, long comparisonHistoryId)
        {
            // Stays null when the procedure returns no row, so callers must handle a null result.
            VersionCompare dates = null;
            
                try
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandText = Proc_GetVersionDates;
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("itemId", itemId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("itemLang", itemLanguage, DbType.Int32, 4));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("baseID", baseHistoryId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("comparisonID", comparisonHistoryId, DbType.Int64, 8));

                            conn.Open();
                            // CloseConnection closes the connection when the reader is disposed.
                            // Only the first row is read, and any further rows are ignored.
                            using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                                if (reader.Read())
                                {
                                    string title = EkFunctions.ReadDbString(reader["itemTitle"]);
                                    DateTime basestart = EkFunctions.ReadDbDate(reader["baseStart"]);
                                    DateTime baseend = EkFunctions.ReadDbDate(reader["baseEnd"]);
                                    DateTime comparestart = EkFunctions.ReadDbDate(reader["compareStart"]);
                                    DateTime compareend = EkFunctions.ReadDbDate(reader["compareEnd"]);

                                    dates = new VersionCompare(title, basestart, baseend, comparestart, compareend);
                                }
                        }
                    }
                }
                catch (Exception ex)
                {
                    EkException.LogException(ex);
                    // The exception is logged here and rethrown unchanged, so callers still get
                    // the original failure and its stack.
                    throw;
                }

            return dates;
        }

        public string[] GetContentUrls(long contentId, int contentLanguage)
        {
            // Counted first so the result array is sized exactly: one slot per alias, plus one if
            // the published content has a nonempty quick link. For example, two aliases and a
            // quick link give a three-slot array.
            int urlCount = 0;

            var aliasManager = ObjectFactory.GetAliasManager(this.RequestInformation);
            
            var aliasCriteria = new AliasCriteria();
            aliasCriteria.AddFilter(AliasProperty.TargetId, CriteriaFilterOperator.EqualTo, contentId);
            aliasCriteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, contentLanguage);
            var aliases = aliasManager.GetList(aliasCriteria);
            if (aliases != null)
            {
                urlCount += aliases.Count;
            }

            // Only the published version supplies the quick link; if this returns null, the result
            // holds aliases only.
            ContentData content = new EkContent(this.RequestInformation).GetContentById(contentId, EkContent.ContentResultType.Published);
            
            string displayUrl = "";
            if (content != null)
            {
                displayUrl = content.Quicklink;
                if (!string.IsNullOrEmpty(displayUrl))
                {
                    urlCount++;
                }
            }

            // With no aliases and no quick link this is an empty array, not null.
            string[] urls = new string[urlCount];
            int i = 0;

            if (!string.IsNullOrEmpty(displayUrl))
            {
                // When present, the quick link takes slot zero, ahead of the aliases, which follow
                // in the order the alias manager listed them.
                urls[i++] = displayUrl;
            }

            if (aliases != null)
            {
                foreach (var alias in aliases)
                {
                    urls[i++] = alias.Alias;
                }
            }
            return urls;
        }

        /// <summary>
        /// The phrases of the search log (KeyWords_tbl, which the search analytics fill) searched
        /// from the start date to the end date, both days whole, most searched first.
        /// </summary>
        public List<AnalyticsReportItem> GetSearchTerms(DateTime startDate, DateTime endDate)
        {
            List<AnalyticsReportItem> terms = new List<AnalyticsReportItem>();
            using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = Sql_GetSearchTerms;
                // The time of day is dropped, so the range starts inclusively at midnight of the
                // start day.
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@startDate", startDate.Date, DbType.DateTime));
                // The end moves to midnight of the following day, and the query uses a strict
                // less-than, so the whole end day counts: an end on day D at any hour matches rows
                // created before the start of day D plus one.
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@endDate", endDate.Date.AddDays(1), DbType.DateTime));
                conn.Open();
                using (DbDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Rows arrive grouped by phrase, highest count first, with ties ordered by
                        // phrase; a null count reads as zero.
                        terms.Add(new AnalyticsReportItem { Name = EkFunctions.ReadDbString(reader["keywords"]), Value = EkFunctions.ReadIntegerValue(reader["searches"], 0) });
                    }
                }
            }
            return terms;
        }
        #endregion
    }
}
