/*
 * Runs business-analytics report queries through stored procedures, opening a new SqlConnection
 * for each call. Both GetList overloads validate the request, which fills a -1 site id from
 * GetSiteId, add the shared report parameters and call usp_BA_getContentReport. The content
 * overload also adds folder and taxonomy filters and the request's language, and maps each row
 * into a full ContentEventItem whose quicklink is built by EkContent. The general overload sends
 * language 0 and keeps only each row's id and XML. GetReportNameList reads the report names, and
 * UpdateReportData runs usp_BA_loadEventSummary for one event name and date; errors are not caught
 * here.
 */
#region using

using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

using Jallavik.Cms;
using Jallavik.Cms.Analytics.InternalSupport.DAL;
using Jallavik.Cms.Analytics.InternalSupport.DTO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

#endregion

namespace Jallavik.Cms.Analytics.InternalSupport.DAL
{
    /// <summary>
    /// Analytics Data Persistence Service
    /// </summary>
    internal class BusinessAnalyticsQueryDal : EkDataAccess, IBusinessAnalyticsQueryDal
    {
        /// <summary>
        /// Stores name of the stored procedure used
        /// to get the report-name list
        /// </summary>
        private const string Proc_getReportNames = "usp_BA_getReportNames";

        /// <summary>
        /// Stores name of the stored procedure used to 
        /// generate a content report
        /// </summary>
        private const string Proc_getContentReport = "usp_BA_getContentReport";

        /// <summary>
        /// Stores name of the stored procedure used to 
        /// load / update the event summary used to generate reports
        /// </summary>
        private const string Proc_loadEventSummary = "usp_BA_loadEventSummary";



        /// <summary>
        /// Constructor
        /// </summary>
        public BusinessAnalyticsQueryDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
            // Supplies the connection string, host URL and content language used below.
            RequestInformation = requestInformation;
        }

        /// <summary>
        /// Gets a list of available report names
        /// </summary>
        public System.Collections.Generic.IList<String> GetReportNameList()
        {
            // Stays empty when the procedure returns no rows.
            var reportNames = new System.Collections.Generic.List<String>();

            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = Proc_getReportNames;
                    command.CommandType = CommandType.StoredProcedure;

                    connection.Open();
                    using (var dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // One name per row from the report_name column, in the order the
                            // procedure returns them.
                            reportNames.Add(EkFunctions.ReadDbString(dataReader["report_name"]));
                        }
                    }
                }
            }

            return reportNames;
        }

        /// <summary>
        /// Generates a content-report
        /// </summary>
        public System.Collections.Generic.IList<IContentEventItem> GetList(IContentQueryRequest queryRequest)
        {
            var results = new System.Collections.Generic.List<IContentEventItem>();

            // Validation runs before a connection is opened and may set the request's SiteId.
            ValidateRequestObject(queryRequest);
            // A single EkContent is created per call and reused to build the quicklink for every
            // row.
            var ekContent = new EkContent(RequestInformation);

            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = Proc_getContentReport;
                    command.CommandType = CommandType.StoredProcedure;

                    AddStandardQueryParameters(command, queryRequest);
                    AddOptionalContentQueryParameters(command, queryRequest);

                    // The language comes from the request: CreateContentQueryRequest sets the
                    // current content language, or -1 when there is no request information.
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@language_id", queryRequest.LanguageId, DbType.Int32, 4, ParameterDirection.Input));

                    connection.Open();
                    using (var dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            var item = new ContentEventItem();
                            item.Id = EkFunctions.ReadDbLong(dataReader["content_id"]);
                            // Count and language use 0, and the average uses 0.0, as the default
                            // passed to the EkFunctions readers.
                            item.Count = EkFunctions.ReadIntegerValue(dataReader["event_count"], 0);
                            item.FolderId = EkFunctions.ReadDbLong(dataReader["folder_id"]);
                            item.LanguageId = EkFunctions.ReadIntegerValue(dataReader["language_id"], 0);
                            item.Average = EkFunctions.ReadDecimalValue(dataReader["event_average"], 0.0M);
                            string status = EkFunctions.ReadDbString(dataReader["content_status"]);
                            // Only the first character of the status is kept, for example "A"
                            // gives 'A'; an empty status becomes '?'.
                            item.Status = (status.Length > 0) ? status[0] : '?';
                            item.Title = EkFunctions.ReadDbString(dataReader["content_title"]);
                            item.Teaser = EkFunctions.ReadDbString(dataReader["content_teaser"]);
                            item.Xml = EkFunctions.ReadDbString(dataReader["xml_value"]);
                            // The link is built from the row's file name, content type, staging
                            // and production domains and private flag, together with the item's
                            // id, its language and the site's host URL.
                            item.Quicklink = ekContent.GetQuicklink(EkFunctions.ReadDbString(dataReader["fileName"]), 
                                                                        item.Id,
                                                                            item.LanguageId,
                                                                            EkFunctions.ReadIntegerValue(dataReader["content_type"], 0),
                                                                            RequestInformation.HostUrl, 
                                                                            EkFunctions.ReadDbString(dataReader["staginghost_domain_name"]),
                                                                            EkFunctions.ReadDbString(dataReader["productionhost_domain_name"]),
                                                                            EkFunctions.ReadDbBool(dataReader["private"]));
                            results.Add(item);
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Generates a report
        /// </summary>
        public System.Collections.Generic.IList<IAnalyticsEventItem> GetList(IAnalyticsQueryRequest queryRequest)
        {
            var results = new System.Collections.Generic.List<IAnalyticsEventItem>();

            // Same validation as the content overload, including filling a -1 site id.
            ValidateRequestObject(queryRequest);

            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    // The general report uses the same stored procedure as the content report,
                    // without the folder and taxonomy parameters.
                    command.CommandText = Proc_getContentReport;
                    command.CommandType = CommandType.StoredProcedure;

                    AddStandardQueryParameters(command, queryRequest);

                    // Language is fixed at 0 for general reports, whatever the request holds.
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@language_id", 0, DbType.Int32, 4, ParameterDirection.Input));

                    connection.Open();
                    using (var dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            var item = new AnalyticsEventItem();
                            // Only the id and XML columns are read, although the same procedure
                            // also returns the columns used for content items.
                            item.Id = EkFunctions.ReadDbLong(dataReader["content_id"]);
                            item.Xml = EkFunctions.ReadDbString(dataReader["xml_value"]);
                            results.Add(item);
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Refresh content report data
        /// </summary>
        public void UpdateReportData(string eventName, DateTime eventDate)
        {
            // A null or empty event name fails before any connection is opened.
            if (string.IsNullOrEmpty(eventName))
            {
                throw new ArgumentException("Event name is required");
            }

            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = Proc_loadEventSummary;
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@event_name", eventName, DbType.String, 200, ParameterDirection.Input));
                    // The date is sent as given; unlike event logging, milliseconds are not
                    // removed here.
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@event_date", eventDate, DbType.DateTime, 8, ParameterDirection.Input));

                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Check for valid query request object
        /// </summary>
        protected void ValidateRequestObject(IAnalyticsQueryRequest queryRequest)
        {
            if (queryRequest == null)
            {
                // Both GetList overloads depend on this check running before any request field is
                // read.
                throw new ArgumentNullException("The report query-request object cannot be null");
            }

            if (string.IsNullOrEmpty(queryRequest.ReportName))
            {
                throw new ArgumentException("The report name is required");
            }

            // The request object is changed in place, so later calls with the same object reuse
            // the resolved site id.
            if (queryRequest.SiteId == -1)
            {
                queryRequest.SiteId = GetSiteId();
            }
        }

        /// <summary>
        /// Helper method to fill report-query parameters with values from the query request object
        /// </summary>
        protected void AddStandardQueryParameters(DbCommand Command, IAnalyticsQueryRequest queryRequest)
        {
            // Adds the nine parameters that every report query shares; the caller must have
            // validated the request first so that ReportName and SiteId are set.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@report_name", queryRequest.ReportName, DbType.String, 200, ParameterDirection.Input));
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@site_id", queryRequest.SiteId, DbType.Int64, 8, ParameterDirection.Input));
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@user_id", queryRequest.UserId, DbType.Int64, 8, ParameterDirection.Input));
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@eventFromDate", queryRequest.EventStartDate, DbType.DateTime, 8, ParameterDirection.Input));
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@eventToDate", queryRequest.EventEndDate, DbType.DateTime, 8, ParameterDirection.Input));
            // Null XML is sent as an empty string.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@xml_parameter", queryRequest.Xml ?? "", DbType.Xml, -1, ParameterDirection.Input));
            // Throws if PagingInfo is null; the Create methods in AnalyticsQueryService always
            // assign one.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@rowsPerPage", queryRequest.PagingInfo.RecordsPerPage, DbType.Int32, 4, ParameterDirection.Input));
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@pageNumber", queryRequest.PagingInfo.CurrentPage, DbType.Int32, 4, ParameterDirection.Input));
            // Only Ascending gives 1; Descending and any other value give 0.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@sortAscending", (queryRequest.OrderByDirection == EkEnumeration.OrderByDirection.Ascending) ? 1 : 0, DbType.Boolean, 1, ParameterDirection.Input));
        }

        /// <summary>
        /// Helper method to fill report-query parameters with values from the query request object
        /// </summary>
        protected void AddOptionalContentQueryParameters(DbCommand Command, IContentQueryRequest queryRequest)
        {
            // The -1 default from CreateContentQueryRequest leaves out the folder filter; the
            // child-folder flag is sent only alongside a folder id, so 0 counts as a real folder.
            if (queryRequest.FolderId >= 0)
            {
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@folder_id", queryRequest.FolderId, DbType.Int64, 8, ParameterDirection.Input));
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@includeChildFoldersInd", queryRequest.IncludeChildFolders, DbType.Boolean, 1, ParameterDirection.Input));
            }

            // Same rule for taxonomy: an id of 0 or more adds both the id and the child-taxonomy
            // flag.
            if (queryRequest.TaxonomyId >= 0)
            {
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@taxonomy_id", queryRequest.TaxonomyId, DbType.Int64, 8, ParameterDirection.Input));
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@includeChildTaxonomyInd", queryRequest.IncludeChildTaxonomy, DbType.Boolean, 1, ParameterDirection.Input));
            }
        }

        /// <summary>
        /// Updates the item's "link" property with a valid
        /// oid (if possible) or valid quicklink replacement
        /// </summary>
        protected void SetItemLink(ContentEventItem item, String defaultLink)
        {
            // An item language of 0 or less falls back to the request's content language.
            int languageId = (item.LanguageId > 0) ? item.LanguageId : RequestInformation.ContentLanguage;

            // An alias is looked up only for a positive content id and only when both site
            // aliasing and user aliasing are enabled.
            if (item.Id > 0)
            {
                AliasSettings aliasConfiguration = ObjectFactory.GetAliasSettingsManager(RequestInformation).Get();
                if (aliasConfiguration.IsAliasingEnabled && aliasConfiguration.IsUserAliasingEnabled)
                {
                    AliasData aliasData = ObjectFactory.GetAliasManager(RequestInformation).GetAlias(item.Id, languageId, EkEnumeration.TargetType.Content);
                    // A missing or empty alias leaves the current Quicklink in place.
                    if (aliasData != null && !string.IsNullOrEmpty(aliasData.Alias))
                    {
                        item.Quicklink = aliasData.Alias;
                    }
                }
            }

            // The default link is used only when neither the alias nor the existing quicklink
            // supplied a value.
            if (string.IsNullOrEmpty(item.Quicklink))
            {
                item.Quicklink = defaultLink;
            }
        }

        /// <summary>
        /// Set once in the constructor.
        /// </summary>
        protected EkRequestInformation RequestInformation { get; set; }
    }
}
