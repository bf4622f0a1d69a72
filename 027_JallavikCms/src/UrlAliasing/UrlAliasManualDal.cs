/*
 * Reads and writes manual URL aliases. Reads select the shared Columns list from
 * UrlAliasManualView and map each row through ReadRow, while writes touch only the stored columns
 * of urlaliasmanual_tbl. Connections come from three places: static members use
 * Utilities.GetConnectionString, instance members use the request information's connection string,
 * and the members that take a SqlTransaction run on the caller's open connection and leave commit
 * or rollback to the caller. A single-row read that finds nothing returns
 * Utilities.NullUrlAliasManualData, not null. Paged reads fill PagingInfo.TotalRecords from a
 * second result set when a page size is set.
 */
#region using

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

#endregion using

namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>
    /// Data access for manual URL aliases (urlaliasmanual_tbl, read through UrlAliasManualView,
    /// which adds the content title, the target, the display alias and the site's host name).
    /// Every value reaches the database as a parameter.
    /// </summary>
    internal class UrlAliasManualDal : EkDataAccess
    {
        #region private member
        /// <summary>
        /// Both the view queries and ReadRow depend on this list, and ReadRow reads every column by
        /// name. Dropping a column here makes the reader's name lookup throw on the first row. The
        /// paged query uses the list twice, once for the inner numbered select and once for the
        /// outer select.
        /// </summary>
        private const string Columns = "AliasId, SiteId, LibraryId, ContentId, ContentLanguage, ContentTitle, AliasName, FileExtension, QueryString, QueryStringAction, IsDefault, IsEnabled, Target, DisplayAlias, HostName";
        /// <summary>
        /// Supplies the connection string for every instance query, and the content language that
        /// GetAlias filters on.
        /// </summary>
        private EkRequestInformation _RequestInfo;
        #endregion private member

        #region constructor
        /// <summary>
        /// The base class gets the same request information, and CreateRecord relies on it when it
        /// calls GetTableMaxID.
        /// </summary>
        public UrlAliasManualDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
            _RequestInfo = requestInformation;
        }
        #endregion constructor

        #region targets and defaults

        /// <summary>
        /// The enabled alias with this name on the site in the language (or, with language
        /// awareness disabled, in the default language as well); the null row when none.
        /// </summary>
        public UrlAliasManualData GetTargetUrl(string urlAlias, string site, int languageId, int defaultLanguageId, bool disableLanguageAwareness)
        {
            // The instance and static entry points share one body and differ only in the
            // connection string: the request's here, the site default in the static overload
            // below.
            return GetTarget(_RequestInfo.ConnectionString, urlAlias, site, languageId, defaultLanguageId, disableLanguageAwareness);
        }

        public static UrlAliasManualData GetTarget(string urlAlias, string site, int languageId, int defaultLanguageId, bool disableLanguageAwareness)
        {
            return GetTarget(Utilities.GetConnectionString, urlAlias, site, languageId, defaultLanguageId, disableLanguageAwareness);
        }

        /// <summary>
        /// The stored procedure decides how the language and default-language fallback applies.
        /// Only the first row it returns is read.
        /// </summary>
        private static UrlAliasManualData GetTarget(string connectionString, string urlAlias, string site, int languageId, int defaultLanguageId, bool disableLanguageAwareness)
        {
            using (SqlConnection conn = new SqlConnection(connectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandText = "GetManualUrlAliasTarget";
                cmd.Parameters.Add("@UrlAlias", SqlDbType.NVarChar).Value = urlAlias;
                cmd.Parameters.Add("@Site", SqlDbType.NVarChar).Value = site;
                cmd.Parameters.Add("@LanguageId", SqlDbType.Int).Value = languageId;
                cmd.Parameters.Add("@DefaultLanguageId", SqlDbType.Int).Value = defaultLanguageId;
                cmd.Parameters.Add("@DisableLanguageAwareness", SqlDbType.Bit).Value = disableLanguageAwareness;
                conn.Open();
                // The procedure's first result set must carry every column ReadRow reads by name.
                return ReadFirst(cmd);
            }
        }

        /// <summary>
        /// The enabled default alias of the content in the language; the null row when none.
        /// </summary>
        public static UrlAliasManualData GetDefaultAlias(long contentId, int languageId)
        {
            using (SqlConnection conn = new SqlConnection(Utilities.GetConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                // With TOP 1 and no ORDER BY, if more than one enabled default exists for the
                // content and language, the server returns any one of them.
                cmd.CommandText = "SELECT TOP 1 " + Columns + " FROM UrlAliasManualView WHERE ContentId = @ContentId AND ContentLanguage = @ContentLanguage AND IsDefault = 1 AND IsEnabled = 1";
                cmd.Parameters.Add("@ContentId", SqlDbType.BigInt).Value = contentId;
                cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = languageId;
                conn.Open();
                return ReadFirst(cmd);
            }
        }

        /// <summary>
        /// The display alias of the content's enabled default alias in the request's language,
        /// among the aliases whose extension is in the comma-separated list; "" when none.
        /// </summary>
        public string GetAlias(long contentId, string pageExtensions)
        {
            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                // ExtensionParameters adds its @Ext parameters to cmd while the text is being
                // built, so they exist before execution. For example, a list that splits into two
                // extensions yields "FileExtension IN (@Ext0, @Ext1)".
                cmd.CommandText = "SELECT TOP 1 DisplayAlias FROM UrlAliasManualView WHERE ContentId = @ContentId AND ContentLanguage = @ContentLanguage AND IsDefault = 1 AND IsEnabled = 1 AND FileExtension IN (" + ExtensionParameters(cmd, pageExtensions) + ")";
                cmd.Parameters.Add("@ContentId", SqlDbType.BigInt).Value = contentId;
                // The language comes from the request, not from a caller argument, so the same
                // content can give different aliases per request language.
                cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = Utilities.GetContentLanguage(_RequestInfo);
                conn.Open();
                return EkFunctions.ReadDbString(cmd.ExecuteScalar());
            }
        }

        /// <summary>
        /// The device's template for a page (the device configuration's own procedure, with no
        /// breakpoint); "" when the device has none.
        /// </summary>
        public static string GetDeviceTemplate(string modelName, string modelOs, string deviceType, string url)
        {
            using (SqlConnection conn = new SqlConnection(Utilities.GetConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandText = "cms_DeviceTemplateSelect";
                cmd.Parameters.Add("@modelName", SqlDbType.NVarChar).Value = modelName;
                cmd.Parameters.Add("@modelOs", SqlDbType.NVarChar).Value = modelOs;
                // Convert.ToInt32 throws on text that is not a whole number. The parameter is a
                // TinyInt, so only 0 to 255 fit.
                cmd.Parameters.Add("@deviceType", SqlDbType.TinyInt).Value = Convert.ToInt32(deviceType);
                cmd.Parameters.Add("@templateName", SqlDbType.NVarChar).Value = url;
                cmd.Parameters.Add("@breakpointId", SqlDbType.BigInt).Value = 0L;
                // A size is given because an NVarChar output parameter needs one to receive a
                // value. Longer templates are cut to 255 characters.
                cmd.Parameters.Add("@deviceTemplate", SqlDbType.NVarChar, 255).Direction = ParameterDirection.Output;
                conn.Open();
                cmd.ExecuteNonQuery();
                // When the procedure leaves the output as DBNull, Convert.ToString returns an
                // empty string, which is how "" comes back for a device with no template.
                return Convert.ToString(cmd.Parameters["@deviceTemplate"].Value);
            }
        }

        /// <summary>Whether the page is one of the site's templates.</summary>
        public bool HasTemplate(string pageName)
        {
            // Matches the file name exactly against the template table. Any count above zero means
            // true.
            return ScalarLong("SELECT COUNT(*) FROM templates_tbl WHERE template_filename = @PageName", "@PageName", pageName) > 0;
        }

        #endregion targets and defaults

        #region lists

        /// <summary>
        /// A page of aliases; where is a filter the business layer built, handed to the select
        /// procedure as text (as the automatic aliases' select does).
        /// </summary>
        public List<UrlAliasManualData> GetAliases(PagingInfo paging, string where, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandText = "cms_UrlAliasManualSelect";
                // A RecordsPerPage of 0 asks for the whole list, sent as rows 1 to 10000.
                // Otherwise the bounds come straight from paging.
                int startRow = paging.RecordsPerPage == 0 ? 1 : paging.StartRow;
                int endRow = paging.RecordsPerPage == 0 ? 10000 : paging.EndRow;
                cmd.Parameters.Add("@StartRow", SqlDbType.Int).Value = startRow;
                cmd.Parameters.Add("@EndRow", SqlDbType.Int).Value = endRow;
                // A null filter is sent as empty text rather than as DBNull.
                cmd.Parameters.Add("@Where", SqlDbType.NVarChar).Value = where ?? string.Empty;
                // Only the fixed column names from OrderByColumn reach the procedure as the sort.
                cmd.Parameters.Add("@OrderBy", SqlDbType.NVarChar).Value = OrderByColumn(orderBy);
                conn.Open();
                // The total count is read only when a page size was set; ReadPage skips it
                // otherwise.
                return ReadPage(cmd, paging);
            }
        }

        /// <summary>
        /// A page of aliases matching every filter given (null leaves a filter off); fileExtension
        /// is a comma-separated list, searchText is looked for in the title, target and alias.
        /// </summary>
        public List<UrlAliasManualData> GetAliases(PagingInfo paging, EkEnumeration.UrlAliasingOrderBy orderBy, long? aliasId, string fileExtension, long? siteId, string aliasName, long? contentId, bool? isDefault, bool? isEnabled, int? contentLanguage, string searchText)
        {
            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                // Each filter adds its condition text and its parameter together, so the text and
                // cmd.Parameters stay in step.
                List<string> where = new List<string>();
                AddFilter(cmd, where, "AliasId", SqlDbType.BigInt, aliasId);
                AddFilter(cmd, where, "SiteId", SqlDbType.BigInt, siteId);
                AddFilter(cmd, where, "AliasName", SqlDbType.NVarChar, aliasName);
                AddFilter(cmd, where, "ContentId", SqlDbType.BigInt, contentId);
                AddFilter(cmd, where, "IsDefault", SqlDbType.Bit, isDefault);
                AddFilter(cmd, where, "IsEnabled", SqlDbType.Bit, isEnabled);
                AddFilter(cmd, where, "ContentLanguage", SqlDbType.Int, contentLanguage);
                // Only null leaves the extension filter off. Any other value goes through
                // ExtensionParameters.
                if (fileExtension != null)
                {
                    where.Add("FileExtension IN (" + ExtensionParameters(cmd, fileExtension) + ")");
                }
                if (!string.IsNullOrEmpty(searchText))
                {
                    where.Add("(ContentTitle LIKE @Search OR Target LIKE @Search OR DisplayAlias LIKE @Search)");
                    // Wrapping the text in % matches it anywhere in the field. For example, "news"
                    // becomes "%news%" and matches "Latest news items".
                    cmd.Parameters.Add("@Search", SqlDbType.NVarChar).Value = "%" + searchText + "%";
                }
                // For example, siteId 2 and isEnabled true, with every other filter null, give "
                // WHERE SiteId = @SiteId AND IsEnabled = @IsEnabled".
                string filter = where.Count > 0 ? " WHERE " + string.Join(" AND ", where.ToArray()) : string.Empty;
                int startRow = paging.RecordsPerPage == 0 ? 1 : paging.StartRow;
                // Unlike the procedure overload, the whole list here has no 10000-row cap, because
                // the upper bound is int.MaxValue.
                int endRow = paging.RecordsPerPage == 0 ? int.MaxValue : paging.EndRow;
                // One batch returns two result sets: the matching rows numbered by ROW_NUMBER over
                // the sort column and cut to StartRow..EndRow, then the count of all matches under
                // the same filter. For example, StartRow 21 and EndRow 40 give the third page of
                // 20, in sort order.
                cmd.CommandText = "SELECT " + Columns + " FROM (SELECT " + Columns + ", ROW_NUMBER() OVER (ORDER BY " + OrderByColumn(orderBy) + ") AS RowNumber FROM UrlAliasManualView" + filter + ") AS Paged WHERE RowNumber BETWEEN @StartRow AND @EndRow ORDER BY RowNumber;"
                    + " SELECT COUNT(*) FROM UrlAliasManualView" + filter + ";";
                cmd.Parameters.Add("@StartRow", SqlDbType.Int).Value = startRow;
                cmd.Parameters.Add("@EndRow", SqlDbType.Int).Value = endRow;
                conn.Open();
                // The count statement is always sent, but ReadPage reads it only when a page size
                // is set.
                return ReadPage(cmd, paging);
            }
        }

        /// <summary>The templates of the content's folder, as library items.</summary>
        public List<LibraryData> GetTemplateList(long contentId, int languageId)
        {
            List<LibraryData> templates = new List<LibraryData>();
            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                // Joins the content's folder to the templates assigned to that folder. Content
                // that is missing in the language gives an empty list.
                cmd.CommandText = "SELECT t.template_id, t.template_filename FROM content c INNER JOIN folder_to_template_tbl f ON f.folder_id = c.folder_id INNER JOIN templates_tbl t ON t.template_id = f.template_id WHERE c.content_id = @ContentId AND c.content_language = @ContentLanguage";
                cmd.Parameters.Add("@ContentId", SqlDbType.BigInt).Value = contentId;
                cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = languageId;
                conn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        LibraryData template = new LibraryData();
                        template.Id = EkFunctions.ReadDbLongNumber(reader[0]);
                        template.FileName = EkFunctions.ReadDbString(reader[1]);
                        // Every item carries the content id it was asked for, so callers can tie
                        // the template back to the content.
                        template.ContentId = contentId;
                        templates.Add(template);
                    }
                }
            }
            return templates;
        }

        /// <summary>The sites (domain folders) by id, with their names.</summary>
        public Dictionary<long, string> GetSiteList()
        {
            // Passes straight through to the site reader with the same request information.
            return new EkSiteRW(_RequestInfo).GetSiteList();
        }

        #endregion lists

        #region sites and counts

        /// <summary>The site the content's folder lies in; 0 for the root site.</summary>
        public long GetSiteId(long contentId, int languageId)
        {
            // A folder belongs to a site when its FolderPath starts with the site's FolderName
            // followed by "/". For example, a folder under the path "Site A/News" matches the site
            // "Site A". TOP 1 takes a single match.
            return ScalarLong("SELECT TOP 1 s.SiteId FROM content c INNER JOIN content_folder_tbl f ON f.folder_id = c.folder_id INNER JOIN SiteView s ON f.FolderPath LIKE s.FolderName + '/%' WHERE c.content_id = @ContentId AND c.content_language = @ContentLanguage",
                "@ContentId", contentId, "@ContentLanguage", languageId);
        }

        /// <summary>The site the folder lies in; 0 for the root site.</summary>
        public long GetSiteId(long folderId)
        {
            // Uses the same path-prefix rule as the content overload, starting from the folder
            // instead of the content.
            return ScalarLong("SELECT TOP 1 s.SiteId FROM content_folder_tbl f INNER JOIN SiteView s ON f.FolderPath LIKE s.FolderName + '/%' WHERE f.folder_id = @FolderId",
                "@FolderId", folderId);
        }

        /// <summary>The site served on the host.</summary>
        public long GetSiteId(string host)
        {
            return new EkSiteRW(_RequestInfo).GetSiteId(host);
        }

        /// <summary>The library (quick link) entry of the content in the language.</summary>
        public long GetLibraryId(long contentId, int languageId)
        {
            // Takes a single library row for the content and language.
            return ScalarLong("SELECT TOP 1 lib_id FROM library WHERE content_id = @ContentId AND content_language = @ContentLanguage",
                "@ContentId", contentId, "@ContentLanguage", languageId);
        }

        /// <summary>
        /// True when an alias of this name already exists, which is how ValidateName reads it
        /// (it reports the name as a duplicate on true).
        /// </summary>
        public bool IsNameUnique(string aliasName)
        {
            // Counts across every site, language and extension, unlike IsAliasNameUnique, which
            // narrows by all three.
            return ScalarLong("SELECT COUNT(*) FROM urlaliasmanual_tbl WHERE AliasName = @AliasName", "@AliasName", aliasName) > 0;
        }

        /// <summary>True when no alias of the site and language has this name and extension.</summary>
        public bool IsAliasNameUnique(string aliasName, string fileExtension, long siteId, int languageId)
        {
            // All four values must match to count. The same name with another extension, site or
            // language is still unique.
            return ScalarLong("SELECT COUNT(*) FROM urlaliasmanual_tbl WHERE AliasName = @AliasName AND FileExtension = @FileExtension AND SiteId = @SiteId AND ContentLanguage = @ContentLanguage",
                "@AliasName", aliasName, "@FileExtension", fileExtension, "@SiteId", siteId, "@ContentLanguage", languageId) == 0;
        }

        /// <summary>
        /// Runs inside the caller's transaction, so the count includes rows that transaction has
        /// written but not committed.
        /// </summary>
        public int GetRowCountForContent(long contentId, int languageId, SqlTransaction transaction)
        {
            using (SqlCommand cmd = Command(transaction, "SELECT COUNT(*) FROM urlaliasmanual_tbl WHERE ContentId = @ContentId AND ContentLanguage = @ContentLanguage"))
            {
                cmd.Parameters.Add("@ContentId", SqlDbType.BigInt).Value = contentId;
                cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = languageId;
                return EkFunctions.ReadDbWholeNumber(cmd.ExecuteScalar());
            }
        }

        /// <summary>Whether another alias than aliasId is the content's default in the language.</summary>
        public bool HasPrimary(long contentId, int languageId, long aliasId, SqlTransaction transaction)
        {
            // The alias being saved is excluded so it does not count against itself. For example,
            // if alias 7 is the only default, HasPrimary with aliasId 7 returns false.
            using (SqlCommand cmd = Command(transaction, "SELECT COUNT(*) FROM urlaliasmanual_tbl WHERE ContentId = @ContentId AND ContentLanguage = @ContentLanguage AND IsDefault = 1 AND AliasId <> @AliasId"))
            {
                cmd.Parameters.Add("@ContentId", SqlDbType.BigInt).Value = contentId;
                cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = languageId;
                cmd.Parameters.Add("@AliasId", SqlDbType.BigInt).Value = aliasId;
                return EkFunctions.ReadDbWholeNumber(cmd.ExecuteScalar()) > 0;
            }
        }

        #endregion sites and counts

        #region writes

        /// <summary>Inserts the alias and sets its new id.</summary>
        public void CreateRecord(SqlTransaction transaction, UrlAliasManualData row)
        {
            // The id is fetched before the insert, and row.Id holds it afterwards for the caller.
            row.Id = base.GetTableMaxID("urlaliasmanual_tbl", 1);
            // Only stored columns are written. Title, target, display alias and host name come
            // from the view on read.
            using (SqlCommand cmd = Command(transaction, "INSERT INTO urlaliasmanual_tbl (AliasId, SiteId, LibraryId, ContentId, ContentLanguage, AliasName, FileExtension, QueryString, QueryStringAction, IsDefault, IsEnabled) VALUES (@AliasId, @SiteId, @LibraryId, @ContentId, @ContentLanguage, @AliasName, @FileExtension, @QueryString, @QueryStringAction, @IsDefault, @IsEnabled)"))
            {
                AddRowParameters(cmd, row);
                cmd.ExecuteNonQuery();
            }
        }

        public void UpdateRecord(SqlTransaction transaction, UrlAliasManualData row)
        {
            using (SqlCommand cmd = Command(transaction, "UPDATE urlaliasmanual_tbl SET SiteId = @SiteId, LibraryId = @LibraryId, ContentId = @ContentId, ContentLanguage = @ContentLanguage, AliasName = @AliasName, FileExtension = @FileExtension, QueryString = @QueryString, QueryStringAction = @QueryStringAction, IsDefault = @IsDefault, IsEnabled = @IsEnabled WHERE AliasId = @AliasId"))
            {
                AddRowParameters(cmd, row);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Only row.Id is used; the other fields of the row are ignored.
        /// </summary>
        public void DeleteRecord(SqlTransaction transaction, UrlAliasManualData row)
        {
            using (SqlCommand cmd = Command(transaction, "DELETE FROM urlaliasmanual_tbl WHERE AliasId = @AliasId"))
            {
                cmd.Parameters.Add("@AliasId", SqlDbType.BigInt).Value = row.Id;
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>Clears the default flag of the content's aliases in the language.</summary>
        public void ResetDefaults(SqlTransaction transaction, long contentId, int languageId)
        {
            // After this runs, no alias of the content in that language is the default until a
            // caller sets one within the same transaction.
            using (SqlCommand cmd = Command(transaction, "UPDATE urlaliasmanual_tbl SET IsDefault = 0 WHERE ContentId = @ContentId AND ContentLanguage = @ContentLanguage"))
            {
                cmd.Parameters.Add("@ContentId", SqlDbType.BigInt).Value = contentId;
                cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = languageId;
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Runs on its own connection outside any transaction, and moves every language row of the
        /// content in that language to the site.
        /// </summary>
        public void UpdateSiteId(long contentId, int languageId, long siteId)
        {
            Execute("UPDATE urlaliasmanual_tbl SET SiteId = @SiteId WHERE ContentId = @ContentId AND ContentLanguage = @ContentLanguage",
                "@SiteId", siteId, "@ContentId", contentId, "@ContentLanguage", languageId);
        }

        public int DeleteSite(long siteId)
        {
            // Returns the number of alias rows removed.
            return Execute("DELETE FROM urlaliasmanual_tbl WHERE SiteId = @SiteId", "@SiteId", siteId);
        }

        public int DeleteLink(long libraryId)
        {
            // Returns the number of alias rows that pointed at the library entry.
            return Execute("DELETE FROM urlaliasmanual_tbl WHERE LibraryId = @LibraryId", "@LibraryId", libraryId);
        }

        #endregion writes

        #region helpers

        /// <summary>
        /// The caller owns the transaction and its open connection; the command only joins it.
        /// </summary>
        private static SqlCommand Command(SqlTransaction transaction, string sql)
        {
            SqlCommand cmd = transaction.Connection.CreateCommand();
            // SqlCommand refuses to run on a connection with a pending local transaction unless
            // its Transaction is set.
            cmd.Transaction = transaction;
            cmd.CommandText = sql;
            return cmd;
        }

        private long ScalarLong(string sql, params object[] namesAndValues)
        {
            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = sql;
                AddParameters(cmd, namesAndValues);
                conn.Open();
                return EkFunctions.ReadDbLongNumber(cmd.ExecuteScalar());
            }
        }

        /// <summary>
        /// Returns the affected row count that ExecuteNonQuery reports.
        /// </summary>
        private int Execute(string sql, params object[] namesAndValues)
        {
            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = sql;
                AddParameters(cmd, namesAndValues);
                conn.Open();
                return cmd.ExecuteNonQuery();
            }
        }

        private static void AddParameters(SqlCommand cmd, object[] namesAndValues)
        {
            for (int i = 0; i < namesAndValues.Length; i += 2)
            {
                // AddWithValue infers the SQL type from the value's runtime type, and a null value
                // is sent as DBNull.
                cmd.Parameters.AddWithValue((string)namesAndValues[i], namesAndValues[i + 1] ?? DBNull.Value);
            }
        }

        /// <summary>
        /// The parameter is named after the column, so each column can be filtered only once per
        /// command.
        /// </summary>
        private static void AddFilter(SqlCommand cmd, List<string> where, string column, SqlDbType type, object value)
        {
            if (value != null)
            {
                where.Add(column + " = @" + column);
                cmd.Parameters.Add("@" + column, type).Value = value;
            }
        }

        /// <summary>One parameter for each extension of the comma-separated list.</summary>
        private static string ExtensionParameters(SqlCommand cmd, string extensions)
        {
            List<string> names = new List<string>();
            foreach (string extension in Utilities.GetFileExtList(extensions))
            {
                // Numbering by the list's current count gives @Ext0, @Ext1 and so on, which stay
                // unique within the command.
                string name = "@Ext" + names.Count;
                cmd.Parameters.Add(name, SqlDbType.NVarChar).Value = extension;
                names.Add(name);
            }
            return string.Join(", ", names.ToArray());
        }

        private static void AddRowParameters(SqlCommand cmd, UrlAliasManualData row)
        {
            cmd.Parameters.Add("@AliasId", SqlDbType.BigInt).Value = row.Id;
            cmd.Parameters.Add("@SiteId", SqlDbType.BigInt).Value = row.SiteId;
            cmd.Parameters.Add("@LibraryId", SqlDbType.BigInt).Value = row.LibraryId;
            cmd.Parameters.Add("@ContentId", SqlDbType.BigInt).Value = row.ContentId;
            cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = row.ContentLanguage;
            cmd.Parameters.Add("@AliasName", SqlDbType.NVarChar).Value = row.AliasName;
            cmd.Parameters.Add("@FileExtension", SqlDbType.NVarChar).Value = row.FileExtension;
            // A null query string is stored as empty text.
            cmd.Parameters.Add("@QueryString", SqlDbType.NVarChar).Value = row.QueryString ?? string.Empty;
            // Stores the action as its numeric code; ReadRow turns the code back into the type
            // through the same Utilities method.
            cmd.Parameters.Add("@QueryStringAction", SqlDbType.Int).Value = Utilities.GetQueryStringType(row.QueryStringAction);
            cmd.Parameters.Add("@IsDefault", SqlDbType.Bit).Value = row.IsDefault;
            cmd.Parameters.Add("@IsEnabled", SqlDbType.Bit).Value = row.IsEnabled;
        }

        /// <summary>
        /// Turns the enumeration into a fixed column name, so only these names reach ORDER BY.
        /// </summary>
        private static string OrderByColumn(EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            switch (orderBy)
            {
                case EkEnumeration.UrlAliasingOrderBy.ContentId: return "ContentId";
                case EkEnumeration.UrlAliasingOrderBy.LibraryId: return "LibraryId";
                case EkEnumeration.UrlAliasingOrderBy.Inactive: return "IsEnabled";
                case EkEnumeration.UrlAliasingOrderBy.Target: return "Target";
                case EkEnumeration.UrlAliasingOrderBy.Language: return "ContentLanguage";
                case EkEnumeration.UrlAliasingOrderBy.SiteId: return "SiteId";
                case EkEnumeration.UrlAliasingOrderBy.Default: return "IsDefault";
                // Any other value sorts by AliasId.
                default: return "AliasId";
            }
        }

        private static UrlAliasManualData ReadFirst(SqlCommand cmd)
        {
            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                // A missing row gives the shared null row, so callers compare against that value
                // instead of null.
                return reader.Read() ? ReadRow(reader) : Utilities.NullUrlAliasManualData;
            }
        }

        /// <summary>The rows, then (when a page was asked for) the count of all matches.</summary>
        private static List<UrlAliasManualData> ReadPage(SqlCommand cmd, PagingInfo paging)
        {
            List<UrlAliasManualData> rows = new List<UrlAliasManualData>();
            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    rows.Add(ReadRow(reader));
                }
                // The count is read only for a paged request, and only if a second result set with
                // a row exists. Otherwise TotalRecords keeps its old value.
                if (paging.RecordsPerPage > 0 && reader.NextResult() && reader.Read())
                {
                    paging.TotalRecords = EkFunctions.ReadDbWholeNumber(reader[0]);
                }
            }
            return rows;
        }

        private static UrlAliasManualData ReadRow(IDataRecord reader)
        {
            // The constructor takes content id, library id, alias name and extension; the
            // remaining fields are set one by one below.
            UrlAliasManualData row = new UrlAliasManualData(EkFunctions.ReadDbLongNumber(reader["ContentId"]), EkFunctions.ReadDbLongNumber(reader["LibraryId"]), EkFunctions.ReadDbString(reader["AliasName"]), EkFunctions.ReadDbString(reader["FileExtension"]));
            row.Id = EkFunctions.ReadDbLongNumber(reader["AliasId"]);
            row.SiteId = EkFunctions.ReadDbLongNumber(reader["SiteId"]);
            row.ContentLanguage = EkFunctions.ReadDbWholeNumber(reader["ContentLanguage"]);
            row.ContentTitle = EkFunctions.ReadDbString(reader["ContentTitle"]);
            row.QueryString = EkFunctions.ReadDbString(reader["QueryString"]);
            // Turns the stored numeric code back into a query-string action, matching
            // AddRowParameters.
            row.QueryStringAction = Utilities.GetQueryStringType(EkFunctions.ReadDbWholeNumber(reader["QueryStringAction"]));
            row.IsDefault = EkFunctions.ReadDbBool(reader["IsDefault"]);
            row.IsEnabled = EkFunctions.ReadDbBool(reader["IsEnabled"]);
            row.Target = EkFunctions.ReadDbString(reader["Target"]);
            row.DisplayAlias = EkFunctions.ReadDbString(reader["DisplayAlias"]);
            row.HostName = EkFunctions.ReadDbString(reader["HostName"]);
            // The caches match a request's path on the alias with its extension.
            row.AliasPageName = row.AliasName + row.FileExtension;
            return row;
        }

        #endregion helpers
    }
}
