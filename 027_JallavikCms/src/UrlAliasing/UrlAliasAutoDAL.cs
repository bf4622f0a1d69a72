/*
 * Reads and writes automatic URL alias rules in UrlAliasAuto_tbl and reads related folder,
 * taxonomy and resolved alias data, opening a new SqlConnection for each call. Instance methods
 * take their connection string from the request information given to the constructor. The two
 * static lookups at the end use Utilities.GetConnectionString instead, so they need no instance.
 * Paired private helpers convert enums to the stored integers on write and back on read: taxonomy
 * 1, folder 2; title 1, page id 2, source id parameter 3. The enum overload of Fetch builds an
 * ascending order clause and delegates to the string overload, which calls a stored procedure and
 * can fill in paging totals.
 */
#region using

using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Web.UI.WebControls;

#endregion using

namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>
    /// Data access for automatic alias rules; each public method is self-contained and does not
    /// depend on a prior call on the same instance.
    /// </summary>
    internal class UrlAliasAutoDal : EkDataAccess
    {
        #region private member
        /// <summary>
        /// Kept so that every instance query can read its connection string; the same object is
        /// also handed to the base class.
        /// </summary>
        private EkRequestInformation _RequestInfo;
        #endregion private member

        #region constructor
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="requestInformation"></param>
        public UrlAliasAutoDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
            _RequestInfo = requestInformation;
        }
        #endregion constructor

        /// <summary>
        /// Lists the folders offered as alias sources for one site, reading column 0 as the id and
        /// column 1 as the name.
        /// </summary>
        public List<FolderData> GetFolderSource(long siteId)
        {
            List<FolderData> retList = new List<FolderData>();

            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand cmd = conn.CreateCommand();
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.CommandText = "cms_GetAliasFoldersList";
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@siteId", System.Data.SqlDbType.BigInt).Value = siteId;
                conn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var item = new FolderData();
                        item.Id = EkFunctions.ReadDbLongNumber(reader[0]);
                        item.Name = EkFunctions.ReadDbString(reader[1]);
                        retList.Add(item);
                    }

                    // Ensures the result is never empty. When the procedure returns no rows, a
                    // single entry named "No Folders" with id -1 is returned, so callers must
                    // treat id -1 as "nothing to choose" rather than a real folder.
                    if (retList.Count == 0)
                    {
                        var item = new FolderData();
                        item.Name = "No Folders";
                        item.Id = -1;
                        retList.Add(item);
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Lists taxonomies for a language; the column order differs from the folder list: name,
        /// then id, then language id.
        /// </summary>
        public List<TaxonomyData> GetTaxonomySource(int languageId)
        {
            List<TaxonomyData> retList = new List<TaxonomyData>();

            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand cmd = conn.CreateCommand();
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.CommandText = "cms_GetAliasTaxonomyList";
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int, 4).Value = languageId;
                conn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var item = new TaxonomyData();
                        item.Name = EkFunctions.ReadDbString(reader[0]);
                        item.Id = EkFunctions.ReadDbLongNumber(reader[1]);
                        item.LanguageId = EkFunctions.ReadDbWholeNumber(reader[2]);
                        retList.Add(item);
                    }

                    // As with folders, an empty result becomes one entry named "No Taxonomy" with
                    // id -1 and language 0, so the list always holds at least one item.
                    if (retList.Count == 0)
                    {
                        var item = new TaxonomyData();
                        item.Name = "No Taxonomy";
                        item.Id = -1;
                        item.LanguageId = 0;
                        retList.Add(item);
                    }
                }
            }

            return retList;
        }

        #region Core

        /// <summary>
        /// Returns alias, target and production host rows from the folder alias view. Any non-empty
        /// where and orderBy text is appended to the statement verbatim after its keyword is added.
        /// </summary>
        public List<UrlAliasAutoData> FetchFolderList(string where, string orderBy)
        {
            string sql = string.Empty;
            var retList = new List<UrlAliasAutoData>();
            // A null or empty filter adds nothing. Otherwise the text gets a " where " prefix, so
            // the caller passes only the condition itself.
            if (false == string.IsNullOrEmpty(where))
            {
                where = " where " + where;
            }
            if (false == string.IsNullOrEmpty(orderBy))
            {
                // For example, orderBy "Alias" becomes " Order By Alias". A null or empty value
                // leaves the query unordered.
                orderBy = " Order By " + orderBy;
            }

            // WITH(NoExpand) is the SQL Server hint that makes the query read the indexed view's
            // own stored rows instead of expanding it to its base tables.
            sql = "Select Alias,  Target, productionhost_domain_name from " +
                  "UrlAliasFolderView WITH(NoExpand) ";
            sql = sql + where + orderBy;

            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sql;
                    conn.Open();
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Rows from the view carry no source, site or extension, so each item
                            // is built with source id 0, site id 0 and an empty extension, and
                            // only alias, target and host are filled in.
                            var item = new UrlAliasAutoData((long)0
                                                                , EkEnumeration.AutoAliasType.Folder
                                                                , (long)0
                                                                , string.Empty);

                            item.AliasName = EkFunctions.ReadDbString(reader[0]);
                            item.Target = EkFunctions.ReadDbString(reader[1]);
                            item.HostName = EkFunctions.ReadDbString(reader[2]);
                            retList.Add(item);
                        }
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Same shape as FetchFolderList but reads the taxonomy alias view and tags each item as a
        /// Taxonomy alias.
        /// </summary>
        public List<UrlAliasAutoData> FetchTaxonomyList(string where, string orderBy)
        {
            string sql = string.Empty;
            var retList = new List<UrlAliasAutoData>();
            if (false == string.IsNullOrEmpty(where))
            {
                where = " where " + where;
            }
            if (false == string.IsNullOrEmpty(orderBy))
            {
                orderBy = " Order By " + orderBy;
            }

            sql = "Select Alias, Target, productionhost_domain_name from " +
                  "UrlAliasTaxonomyView WITH(NoExpand) ";
            sql = sql + where + orderBy;

            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand cmd = conn.CreateCommand();
                cmd.CommandText = sql;
                conn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var item = new UrlAliasAutoData((long)0
                                                            , EkEnumeration.AutoAliasType.Taxonomy
                                                            , (long)0
                                                            , string.Empty);

                        item.AliasName = EkFunctions.ReadDbString(reader[0]);
                        item.Target = EkFunctions.ReadDbString(reader[1]);
                        item.HostName = EkFunctions.ReadDbString(reader[2]);
                        retList.Add(item);
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Converts the order choice to a column name with an ascending direction and hands off to
        /// the string overload. For example, SourceName becomes "SourceName asc".
        /// </summary>
        public List<UrlAliasAutoData> Fetch(PagingInfo paging, string where, Jallavik.Cms.Common.EkEnumeration.AutoAliasOrderBy orderBy)
        {
            List<UrlAliasAutoData> retList = new List<UrlAliasAutoData>();
            string orderByString = string.Empty;
            orderByString = BuildOrderBy(orderBy, Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending);
            retList = Fetch(paging, where, orderByString);
            return retList;
        }

        /// <summary>
        /// Calls cms_UrlAliasAutoSelect for a window of rules, passing the where and order text as
        /// parameters. The paging object is also an output: its TotalRecords is set from a second
        /// result set.
        /// </summary>
        public List<UrlAliasAutoData> Fetch(PagingInfo paging, string where, string orderBy)
        {
            string sql = string.Empty;
            List<UrlAliasAutoData> retList = new List<UrlAliasAutoData>();
            int nStartCount = 0;
            int nStopCount = 0;

            nStartCount = paging.StartRow;
            nStopCount = paging.EndRow;
            // RecordsPerPage of 0 means no paging. The window is then forced to rows 1 through
            // 10000, and the total count is not read further down. Otherwise StartRow and EndRow
            // pass through unchanged, e.g. 21 and 30 for the third page of ten.
            if (paging.RecordsPerPage == 0)
            {
                nStartCount = 1;
                nStopCount = 10000;
            }
            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand cmd = conn.CreateCommand();
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.CommandText = "cms_UrlAliasAutoSelect";
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@StartRow", System.Data.SqlDbType.Int, 4).Value = nStartCount;
                cmd.Parameters.Add("@EndRow", System.Data.SqlDbType.Int, 4).Value = nStopCount;
                cmd.Parameters.Add("@Where", System.Data.SqlDbType.NVarChar).Value = where;
                cmd.Parameters.Add("@OrderBy", System.Data.SqlDbType.NVarChar).Value = orderBy;
                conn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        #region constructor parameters
                        long sourceId = EkFunctions.ReadDbLongNumber(reader[1]);
                        EkEnumeration.AutoAliasType autoAliasType;
                        // 1 = taxonomy, 2 = folder
                        autoAliasType = GetAutoAliasType(EkFunctions.ReadDbWholeNumber(reader[2]));
                        long siteId;
                        siteId = EkFunctions.ReadDbLongNumber(reader[5]);
                        string fileExtension;
                        fileExtension = EkFunctions.ReadDbString(reader[4]);

                        #endregion constructor parameters

                        // Source id, type, site id and extension go through the constructor. The
                        // remaining columns are set as properties: 0 is the rule id, 3 the
                        // language and 6 the source name.
                        var item = new UrlAliasAutoData(sourceId,
                                                        autoAliasType,
                                                        siteId,
                                                        fileExtension);
                        item.Id = EkFunctions.ReadDbLongNumber(reader[0]);
                        item.LanguageId = EkFunctions.ReadDbWholeNumber(reader[3]);
                        item.SourceName = EkFunctions.ReadDbString(reader[6]);
                        // field[7] is site Name
                        item.IsEnabled = EkFunctions.ReadDbBool(reader[8], false);
                        item.Example = EkFunctions.ReadDbString(reader[9]);
                        // Like the type column, a page-name type outside 1 to 3 throws a
                        // DataException.
                        item.PageNameType = GetPageNameType(EkFunctions.ReadDbWholeNumber(reader[10]));
                        item.ReplacementCharacter = EkFunctions.ReadDbString(reader[11]);
                        item.SelectedPath = EkFunctions.ReadDbString(reader[13]);
                        item.ExcludedPath = EkFunctions.ReadDbString(reader[14]);
                        item.SourceParmName = EkFunctions.ReadDbString(reader[15]);
                        retList.Add(item);
                    }

                    // The count result set is only consulted when paging is on. NextResult guards
                    // against the procedure not returning one, and TotalRecords then keeps its
                    // previous value.
                    if (paging.RecordsPerPage > 0)
                    {
                        // get record count
                        if (reader.NextResult())
                        {
                            reader.Read();
                            int recordCount = EkFunctions.ReadDbWholeNumber(reader[0]);
                            paging.TotalRecords = recordCount;
                        }
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Inserts a new rule and writes the generated id back into data.Id, so the caller can use
        /// the same object afterwards to update or delete the row.
        /// </summary>
        public void CreateRecord(UrlAliasAutoData data)
        {
            // The id comes from the base class helper for this table and is set on the object
            // before the check below. A rejected zero therefore leaves data.Id at 0.
            data.Id = base.GetTableMaxID("UrlAliasAuto_tbl", 1);

            // Stops before any insert when no usable id was produced, rather than writing a row
            // keyed 0.
            if (data.Id == 0)
            {
                throw new System.Data.DataException("Id cannot be zero.");
            }

            string sql = "insert into UrlAliasAuto_tbl ( AutoId, SiteId,  AutoAliasType,  LanguageId,  FileExtension,  SourceId, IsEnabled, Example, PageNameType, ReplacementCharacter, SelectedPath, SourceParmName, ExcludedPath) Values ( @AutoId, @SiteId, @AutoAliasType, @LanguageId, @FileExtension, @SourceId, @IsEnabled, @Example, @PageNameType, @ReplacementCharacter, @SelectedPath, @SourceParmName, @ExcludedPath)";

            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand cmd = conn.CreateCommand();
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@AutoId", System.Data.SqlDbType.BigInt).Value = data.Id;
                cmd.Parameters.Add("@SiteId", System.Data.SqlDbType.BigInt).Value = data.SiteId;
                // Enum values are stored as integers. A type other than Taxonomy or Folder is
                // written as 0, which the read helpers would later reject.
                cmd.Parameters.Add("@AutoAliasType", System.Data.SqlDbType.Int, 4).Value = GetAutoAliasType(data.AutoAliasType);
                cmd.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int, 4).Value = data.LanguageId;
                cmd.Parameters.Add("@FileExtension", System.Data.SqlDbType.VarChar).Value = data.FileExtension;
                cmd.Parameters.Add("@SourceId", System.Data.SqlDbType.BigInt).Value = data.SourceId;
                cmd.Parameters.Add("@IsEnabled", System.Data.SqlDbType.Bit, 1).Value = data.IsEnabled;
                cmd.Parameters.Add("@Example", System.Data.SqlDbType.VarChar, 255).Value = data.Example;
                // Page-name types map to 1, 2 or 3. Any other enum value is written as 0, which
                // Fetch would reject when reading it back.
                cmd.Parameters.Add("@PageNameType", System.Data.SqlDbType.Int).Value = GetPageNameType(data.PageNameType);
                cmd.Parameters.Add("@ReplacementCharacter", System.Data.SqlDbType.VarChar, 1).Value = data.ReplacementCharacter;
                cmd.Parameters.Add("@SelectedPath", System.Data.SqlDbType.NVarChar).Value = data.SelectedPath;
                cmd.Parameters.Add("@SourceParmName", System.Data.SqlDbType.NVarChar).Value = data.SourceParmName;
                cmd.Parameters.Add("@ExcludedPath", System.Data.SqlDbType.NVarChar).Value = data.ExcludedPath;
                cmd.CommandText = sql;
                conn.Open();
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Overwrites every stored column of the rule whose AutoId equals data.Id. It returns the
        /// number of rows changed, 0 when no rule has that id.
        /// </summary>
        public int Update(UrlAliasAutoData data)
        {
            string sql;
            int nRowsAffected = 0;

            sql = "Update UrlAliasAuto_tbl " +
                        " set SiteId = @SiteId, AutoAliasType = @AutoAliasType, LanguageId = @LanguageId, FileExtension = @FileExtension, SourceId = @SourceId, IsEnabled = @IsEnabled, Example = @Example, PageNameType = @PageNameType, ReplacementCharacter = @ReplacementCharacter, SelectedPath = @SelectedPath, ExcludedPath = @ExcludedPath, SourceParmName = @SourceParmName" +
                        " where AutoId = @AutoId";

            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand cmd = conn.CreateCommand();
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@AutoId", System.Data.SqlDbType.BigInt).Value = data.Id;
                cmd.Parameters.Add("@SiteId", System.Data.SqlDbType.BigInt).Value = data.SiteId;
                cmd.Parameters.Add("@AutoAliasType", System.Data.SqlDbType.Int, 4).Value = GetAutoAliasType(data.AutoAliasType);
                cmd.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int, 4).Value = data.LanguageId;
                cmd.Parameters.Add("@FileExtension", System.Data.SqlDbType.VarChar).Value = data.FileExtension;
                cmd.Parameters.Add("@SourceId", System.Data.SqlDbType.BigInt).Value = data.SourceId;
                cmd.Parameters.Add("@IsEnabled", System.Data.SqlDbType.Bit, 1).Value = data.IsEnabled;
                cmd.Parameters.Add("@Example", System.Data.SqlDbType.VarChar, 255).Value = data.Example;
                cmd.Parameters.Add("@PageNameType", System.Data.SqlDbType.Int).Value = GetPageNameType(data.PageNameType);
                cmd.Parameters.Add("@ReplacementCharacter", System.Data.SqlDbType.VarChar, 1).Value = data.ReplacementCharacter;
                cmd.Parameters.Add("@SelectedPath", System.Data.SqlDbType.NVarChar).Value = data.SelectedPath;
                cmd.Parameters.Add("@SourceParmName", System.Data.SqlDbType.NVarChar).Value = data.SourceParmName;
                cmd.Parameters.Add("@ExcludedPath", System.Data.SqlDbType.NVarChar).Value = data.ExcludedPath;
                cmd.CommandText = sql;
                conn.Open();
                nRowsAffected = cmd.ExecuteNonQuery();
            }
            return nRowsAffected;
        }

        /// <summary>
        /// Removes one rule by its id and returns the rows deleted: 0 or 1 when AutoId is unique.
        /// </summary>
        public int Delete(UrlAliasAutoData data)
        {
            string sql;
            int nRowsAffected = 0;

            sql = "Delete from UrlAliasAuto_tbl " +
                          " where AutoId = @AutoId";

            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand cmd = conn.CreateCommand();
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@AutoId", System.Data.SqlDbType.BigInt).Value = data.Id;
                cmd.CommandText = sql;
                conn.Open();
                nRowsAffected = cmd.ExecuteNonQuery();
            }
            return nRowsAffected;
        }

        /// <summary>
        /// Removes every rule that points at a given folder or taxonomy source. Both the id and the
        /// type must match, because a folder and a taxonomy can share the same numeric id.
        /// </summary>
        public int Delete(long sourceId, EkEnumeration.AutoAliasType autoAliasType)
        {
            string sql;
            int nRowsAffected = 0;

            sql = "Delete from UrlAliasAuto_tbl " +
                          " where SourceId = @SourceId " +
                          " and AutoAliasType = @AutoAliasType";

            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand cmd = conn.CreateCommand();
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@SourceId", System.Data.SqlDbType.BigInt).Value = sourceId;
                cmd.Parameters.Add("@AutoAliasType", System.Data.SqlDbType.Int).Value = GetAutoAliasType(autoAliasType);
                cmd.CommandText = sql;
                conn.Open();
                nRowsAffected = cmd.ExecuteNonQuery();
            }
            return nRowsAffected;

        }

        /// <summary>
        /// Removes all rules for one site and returns how many were deleted.
        /// </summary>
        public int Delete(long siteId)
        {
            string sql;
            int nRowsAffected = 0;

            sql = "Delete from UrlAliasAuto_tbl " +
                          " where SiteId = @SiteId ";

            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand cmd = conn.CreateCommand();
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@SiteId", System.Data.SqlDbType.BigInt).Value = siteId;
                cmd.CommandText = sql;
                conn.Open();
                nRowsAffected = cmd.ExecuteNonQuery();
            }
            return nRowsAffected;
        }

        /// <summary>
        /// Maps the type enum to its stored number. Anything other than Taxonomy or Folder falls
        /// through to 0.
        /// </summary>
        private static int GetAutoAliasType(EkEnumeration.AutoAliasType autoType)
        {
            int retVal = 0;
            switch (autoType)
            {
                case EkEnumeration.AutoAliasType.Taxonomy:
                    retVal = 1;
                    break;
                case EkEnumeration.AutoAliasType.Folder:
                    retVal = 2;
                    break;
            }
            return retVal;
        }

        /// <summary>
        /// Inverse of the overload above. For example, 2 gives Folder, while 0 or any other number
        /// throws a DataException that includes the number.
        /// </summary>
        private static Jallavik.Cms.Common.EkEnumeration.AutoAliasType GetAutoAliasType(int autoTypeInt)
        {
            switch (autoTypeInt)
            {
                case 1:
                    return Jallavik.Cms.Common.EkEnumeration.AutoAliasType.Taxonomy;
                case 2:
                    return Jallavik.Cms.Common.EkEnumeration.AutoAliasType.Folder;
            }

            throw new System.Data.DataException("Cannot determine automatic alias for " + autoTypeInt.ToString());
        }

        /// <summary>
        /// Stored numbers: Title 1, PageId 2, SourceIdParm 3. Any other value yields 0.
        /// </summary>
        private int GetPageNameType(EkEnumeration.AutoAliasNameType pageNameType)
        {
            int retVal = 0;
            switch (pageNameType)
            {
                case EkEnumeration.AutoAliasNameType.Title:
                    retVal = 1;
                    break;
                case EkEnumeration.AutoAliasNameType.PageId:
                    retVal = 2;
                    break;
                case EkEnumeration.AutoAliasNameType.SourceIdParm:
                    retVal = 3;
                    break;
            }
            return retVal;
        }

        /// <summary>
        /// Reverses the mapping above. For example, 3 gives SourceIdParm, and an unknown number
        /// throws with that number in the message.
        /// </summary>
        private EkEnumeration.AutoAliasNameType GetPageNameType(int pageNameType)
        {
            switch (pageNameType)
            {
                case 1:
                    return EkEnumeration.AutoAliasNameType.Title;
                case 2:
                    return EkEnumeration.AutoAliasNameType.PageId;
                case 3:
                    return EkEnumeration.AutoAliasNameType.SourceIdParm;
            }

            throw new System.Data.DataException("Cannot determine automatic alias for " + pageNameType.ToString());
        }

        /// <summary>
        /// Builds the column-and-direction text that the string overload of Fetch passes on as the
        /// order clause.
        /// </summary>
        private static string BuildOrderBy(EkEnumeration.AutoAliasOrderBy orderBy, EkEnumeration.OrderByDirection orderDirection)
        {
            string orderBySql = string.Empty;

            switch (orderBy)
            {
                case EkEnumeration.AutoAliasOrderBy.Active:
                    orderBySql = "IsEnabled";
                    break;
                case EkEnumeration.AutoAliasOrderBy.LanguageId:
                    orderBySql = "LanguageId";
                    break;
                case EkEnumeration.AutoAliasOrderBy.SourceName:
                    orderBySql = "SourceName";
                    break;
                case EkEnumeration.AutoAliasOrderBy.Type:
                    orderBySql = "AutoAliasType";
                    break;
                // Any order choice without its own case sorts by AutoId. Because of this default
                // the string is always filled, and a direction suffix is always added.
                default:
                    orderBySql = "AutoId";
                    break;
            }

            if (!string.IsNullOrEmpty(orderBySql))
            {
                // Only Ascending gives " asc"; every other direction value gives " desc". For
                // example, Type with Descending becomes "AutoAliasType desc".
                if (orderDirection == EkEnumeration.OrderByDirection.Ascending)
                {
                    orderBySql = orderBySql + " asc";
                }
                else
                {
                    orderBySql = orderBySql + " desc";
                }
            }

            return orderBySql;
        }

        #endregion

        #region fetch extra info
        /// <summary>
        /// Looks up the stored path of one taxonomy in one language. ExecuteScalar returns the
        /// first column of the first row, or null when nothing matches, and ReadDbString converts
        /// that value.
        /// </summary>
        public string GetTaxonomyPath(long taxonomyId, int languageId)
        {
            string retVal = string.Empty;
            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "select taxonomy_path from taxonomy_tbl where taxonomy_id = @TaxonomyId and taxonomy_language_id = @LanguageId";
                    cmd.Parameters.Add("@TaxonomyId", System.Data.SqlDbType.BigInt).Value = taxonomyId;
                    cmd.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int).Value = languageId;
                    retVal = EkFunctions.ReadDbString(cmd.ExecuteScalar());
                }
            }
            return retVal;
        }

        /// <summary>
        /// Returns the stored path of a folder by id, read the same way as the taxonomy path.
        /// </summary>
        public string GetFolderPath(long folderId)
        {
            string retVal = string.Empty;
            using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "select FolderPath from content_folder_tbl where folder_id = @FolderId";
                    cmd.Parameters.Add("@FolderId", System.Data.SqlDbType.BigInt).Value = folderId;
                    retVal = EkFunctions.ReadDbString(cmd.ExecuteScalar());
                }
            }
            return retVal;
        }

        #endregion fetch extra info

        #region fetch aliases for UrlAliasingManager
        public static UrlAliasAutoData GetTarget(string aliasPage, string hostName, int languageId, int defaultLanguageId, bool isLanguageSpecific)
        {
            string target = string.Empty;
            // This is the result when the procedure returns no row, so callers should compare
            // against Utilities.NullUrlAliasAutoData to detect "not found".
            var urlAutoData = Utilities.NullUrlAliasAutoData;

            using (SqlConnection conn = new SqlConnection(Utilities.GetConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "cms_UrlAliasAutoTarget";
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@AliasPageName", System.Data.SqlDbType.NVarChar).Value = aliasPage;
                    cmd.Parameters.Add("@HostName", System.Data.SqlDbType.NVarChar).Value = hostName;
                    cmd.Parameters.Add("@LanguageId", System.Data.SqlDbType.NVarChar).Value = languageId;
                    cmd.Parameters.Add("@DefaultLanguageId", System.Data.SqlDbType.NVarChar).Value = defaultLanguageId;
                    cmd.Parameters.Add("@DisableLanguageAwareness", System.Data.SqlDbType.Bit).Value = isLanguageSpecific;
                    conn.Open();

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // alias_name, target, productionhostname, content_id, content_language, extension, is_active, page_name_src_type 
                            urlAutoData.AliasName = EkFunctions.ReadDbString(reader[0]);
                            urlAutoData.Target = EkFunctions.ReadDbString(reader[1]);
                            urlAutoData.HostName = EkFunctions.ReadDbString(reader[2]);
                            urlAutoData.ContentId = EkFunctions.ReadDbLong(reader[3]);
                            urlAutoData.LanguageId = EkFunctions.ReadDbWholeNumber(reader[4]);
                            urlAutoData.FileExtension = EkFunctions.ReadDbString(reader[5]);
                            urlAutoData.IsEnabled = EkFunctions.ReadDbBool(reader[6]);
                            // The last column is mapped with the int overload, so a type other
                            // than 1 or 2 throws instead of returning a partial result.
                            urlAutoData.AutoAliasType = GetAutoAliasType(EkFunctions.ReadDbWholeNumber(reader[7]));
                        }
                    }
                }
            }
            return urlAutoData;
        }

        /// <summary>
        /// Finds the default automatic alias for one content item and language through
        /// cms_UrlAliasAutoDefault. It reads the same eight-column layout as GetTarget and returns
        /// Utilities.NullUrlAliasAutoData when no row comes back.
        /// </summary>
        public static UrlAliasAutoData GetDefaultAlias(Int64 ContentId, int LanguageId)
        {
            string target = string.Empty;
            var urlAutoData = Utilities.NullUrlAliasAutoData;

            using (SqlConnection conn = new SqlConnection(Utilities.GetConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "cms_UrlAliasAutoDefault";
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@ContentId", System.Data.SqlDbType.NVarChar).Value = ContentId;
                    cmd.Parameters.Add("@LanguageId", System.Data.SqlDbType.NVarChar).Value = LanguageId;
                    conn.Open();

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // alias_name, target, productionhostname, content_id, content_language, extension, is_active, page_name_src_type 
                            urlAutoData.AliasName = EkFunctions.ReadDbString(reader[0]);
                            urlAutoData.Target = EkFunctions.ReadDbString(reader[1]);
                            urlAutoData.HostName = EkFunctions.ReadDbString(reader[2]);
                            urlAutoData.ContentId = EkFunctions.ReadDbLong(reader[3]);
                            urlAutoData.LanguageId = EkFunctions.ReadDbWholeNumber(reader[4]);
                            urlAutoData.FileExtension = EkFunctions.ReadDbString(reader[5]);
                            urlAutoData.IsEnabled = EkFunctions.ReadDbBool(reader[6]);
                            // As in GetTarget, an unknown type number in column 7 raises a
                            // DataException.
                            urlAutoData.AutoAliasType = GetAutoAliasType(EkFunctions.ReadDbWholeNumber(reader[7]));
                        }
                    }
                }
            }
            return urlAutoData;
        }
        #endregion fetch aliases for UrlAliasingManager
    }
}
