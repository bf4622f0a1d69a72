/*
 * Reads and writes the regular-expression URL alias rules kept in UrlAliasRegEx_tbl. Fetch pages
 * through rules with the cms_UrlAliasregExSelect procedure and reads columns by position. The
 * static GetListData loads all rules of one site through cms_GetUrlAliasRegEx and reads columns by
 * name, after GetOrdinal has cached their positions in static fields. CreateRecord, Update and the
 * two Delete overloads run parameterized SQL and return the affected row count. Priority is stored
 * as a SortOrder number, and the two GetPriority overloads translate it in each direction on every
 * write and read; each call opens and disposes its own connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    internal class UrlAliasRegExDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        /// <summary>
        /// Request context given to the constructor; every instance method takes its
        /// ConnectionString from it, while the static GetListData uses
        /// Utilities.GetConnectionString instead.
        /// </summary>
        private EkRequestInformation _RequestInfo = null;

        #region Readonly fields

        /// <summary>
        /// Column positions filled by GetOrdinal and read by GetDataFromReader; being static, they
        /// are shared by all instances and hold whatever the most recent GetOrdinal call found.
        /// </summary>
        private static int SiteId_Ordinal;
        private static int RegExId_Ordinal;
        private static int Expression_Ordinal;
        private static int ExpressionMap_Ordinal;
        private static int IsEnabled_Ordinal;
        private static int SortOrder_Ordinal;
        private static int ExpressionName_Ordinal;
        private static int TransformedUrl_Ordinal;

        #endregion

        public UrlAliasRegExDal(EkRequestInformation requestInfo)
            : base(requestInfo)
        {
            this._RequestInfo = requestInfo;
        }

        /// <summary>
        /// Returns one page of rules filtered by where, which goes to the procedure as text, and
        /// sorted by the chosen column, always ascending. Example: a paging of StartRow 11 and
        /// EndRow 20 asks the procedure for rows 11 to 20 and then sets paging.TotalPages from the
        /// second result set.
        /// </summary>
        public List<UrlAliasRegExData> Fetch(PagingInfo paging, string where, EkEnumeration.RegExOrderBy orderBy)
        {
            string sql = string.Empty;
            List<UrlAliasRegExData> rv = new List<UrlAliasRegExData>();
            string orderByText = string.Empty;

            int _startRow = 0;
            int _endRow = 0;

            _startRow = paging.StartRow;
            _endRow = paging.EndRow;

            orderByText = BuildOrderBy(orderBy, EkEnumeration.OrderByDirection.Ascending);

            // Zero records per page means no paging: rows 1 to 10000 are requested in place of the
            // values from paging, and TotalPages is left as it was.
            if (paging.RecordsPerPage == 0)
            {
                _startRow = 1;
                _endRow = 10000;
            }

            using (SqlConnection cnHash = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                using (SqlCommand selectCommand = cnHash.CreateCommand())
                {
                    selectCommand.CommandType = CommandType.StoredProcedure;
                    selectCommand.CommandText = "cms_UrlAliasregExSelect";
                    selectCommand.Parameters.Clear();

                    selectCommand.Parameters.Add("@StartRow", SqlDbType.Int, 4).Value = _startRow;
                    selectCommand.Parameters.Add("@EndRow", SqlDbType.Int, 4).Value = _endRow;
                    selectCommand.Parameters.Add("@Where", SqlDbType.NVarChar).Value = where;
                    selectCommand.Parameters.Add("@OrderBy", SqlDbType.NVarChar).Value = orderByText;
                    
                    // The connection is opened only after every parameter is set, and the using
                    // blocks close it even when reading throws.
                    cnHash.Open();

                    using (SqlDataReader reader = selectCommand.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Columns are read by position, so the procedure must return them in
                            // this order: SiteId, RegExId, Expression, ExpressionMap, IsEnabled,
                            // SortOrder, ExpressionName, TransformedUrl.
                            long siteId = EkFunctions.ReadDbLongNumber(reader[0]);
                            string expression = EkFunctions.ReadDbString(reader[2]);
                            string expressionMap = EkFunctions.ReadDbString(reader[3]);

                            UrlAliasRegExData data = new UrlAliasRegExData(EkFunctions.ReadDbString(reader[6]), siteId, expression, expressionMap);
                            data.RegExId = EkFunctions.ReadDbLongNumber(reader[1]);
                            // Id is set to the same value as RegExId, so the object carries one
                            // key under both properties.
                            data.Id = data.RegExId;
                            data.IsEnabled = EkFunctions.ReadDbBool(reader[4]);
                            // SortOrder values 100, 200 and 300 come back as Filter, High and
                            // Normal; any other number, including the 10000 written for other
                            // priorities, comes back as Undefined.
                            data.Priority = GetPriority(EkFunctions.ReadDbWholeNumber(reader[5]));
                            data.TransformedUrl = EkFunctions.ReadDbString(reader[7]);

                            rv.Add(data);
                        }

                        // The page count is read from a second result set only when paging is on;
                        // the first column of its first row is copied into the caller's paging
                        // object.
                        if (paging.RecordsPerPage > 0)
                        {
                            if (reader.NextResult())
                            {
                                reader.Read();

                                int totalPages = EkFunctions.ReadDbWholeNumber(reader[0]);
                            
                                paging.TotalPages = totalPages;
                            }   
                        }
                    }
                }
            }
            
            return rv;
        }

        /// <summary>
        /// Inserts data as a new row and returns the affected row count. The key comes from the
        /// base class's GetTableMaxID for UrlAliasRegEx_tbl and is written into data.RegExId before
        /// the insert, so the caller's object holds it afterwards. A zero key stops the insert with
        /// a DataException, but by then data.RegExId has already been set to zero.
        /// </summary>
        public int CreateRecord(UrlAliasRegExData data)
        {
            int Instance = 0;

            try
            {
                using (SqlConnection cnHash = new SqlConnection(this._RequestInfo.ConnectionString))
                {
                    long id = this.GetTableMaxID("UrlAliasRegEx_tbl", 1);
                    data.RegExId = id;

                    if (data.RegExId == 0)
                    {
                        throw (new DataException("Id cannot be zero." ));
                    }

                    using (SqlCommand insertCommand = cnHash.CreateCommand())
                    {
                        insertCommand.CommandText = "insert into UrlAliasRegEx_tbl ( SiteId, RegExId, Expression,  ExpressionMap,  IsEnabled,  SortOrder, ExpressionName, TransformedUrl)  Values (@SiteId,@RegExId,@Expression,@ExpressionMap,@IsEnabled,@SortOrder,@ExpressionName,@TransformedUrl)";
                        insertCommand.Parameters.Clear();
                        insertCommand.Parameters.Add("@SiteId", SqlDbType.BigInt).Value = data.SiteId;
                        insertCommand.Parameters.Add("@RegExId", SqlDbType.BigInt).Value = data.RegExId;
                        insertCommand.Parameters.Add("@Expression", SqlDbType.NVarChar, 255).Value = data.Expression;
                        insertCommand.Parameters.Add("@ExpressionMap", SqlDbType.NVarChar, 255).Value = data.ExpressionMap;
                        insertCommand.Parameters.Add("@IsEnabled", SqlDbType.Bit, 1).Value = data.IsEnabled;
                        // Priority is stored as its SortOrder number: Filter becomes 100, High
                        // 200, Normal 300 and anything else 10000.
                        insertCommand.Parameters.Add("@SortOrder", SqlDbType.Int, 4).Value = GetPriority(data.Priority);
                        insertCommand.Parameters.Add("@ExpressionName", SqlDbType.NVarChar, 255).Value = data.ExpressionName;
                        insertCommand.Parameters.Add("@TransformedUrl", SqlDbType.NVarChar, 255).Value = data.TransformedUrl;
                    
                        cnHash.Open();
                        Instance = insertCommand.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }

            return Instance;
        }

        /// <summary>
        /// Overwrites every column of the row whose RegExId matches data.RegExId and returns the
        /// affected row count. The count is 0 when no row has that key, and RegExId itself is never
        /// changed.
        /// </summary>
        public int Update(UrlAliasRegExData data)
        {
            int Instance = 0;

            try
            {
                using (SqlConnection cnHash = new SqlConnection(this._RequestInfo.ConnectionString))
                {
                    using (SqlCommand updateCommand = cnHash.CreateCommand())
                    {
                        updateCommand.CommandText = "Update UrlAliasRegEx_tbl "
                        + " set SiteId = @SiteId,"
                        + " Expression = @Expression,"
                        + " ExpressionMap = @ExpressionMap,"
                        + " IsEnabled = @IsEnabled,"
                        + " SortOrder = @SortOrder," 
                        + " ExpressionName = @ExpressionName,"                        
                        + " TransformedUrl = @TransformedUrl"
                        + " where RegExId = @RegExId";
                    
                        updateCommand.Parameters.Clear();
                        updateCommand.Parameters.Add("@SiteId", SqlDbType.BigInt).Value = data.SiteId;
                        // Expression and ExpressionMap are sent here as NVarChar of 500, while the
                        // insert uses NVarChar of 255.
                        updateCommand.Parameters.Add("@Expression", SqlDbType.NVarChar, 500).Value = data.Expression;
                        updateCommand.Parameters.Add("@ExpressionMap", SqlDbType.NVarChar, 500).Value = data.ExpressionMap;
                        updateCommand.Parameters.Add("@IsEnabled", SqlDbType.Bit, 1).Value = data.IsEnabled;
                        updateCommand.Parameters.Add("@SortOrder", SqlDbType.Int, 4).Value = GetPriority(data.Priority);                        
                        updateCommand.Parameters.Add("@RegExId", SqlDbType.BigInt).Value = data.RegExId;
                        updateCommand.Parameters.Add("@ExpressionName", SqlDbType.NVarChar, 255).Value = data.ExpressionName;
                        updateCommand.Parameters.Add("@TransformedUrl", SqlDbType.NVarChar, 255).Value = data.TransformedUrl;
                    
                        cnHash.Open();
                        Instance = updateCommand.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }

            return Instance;
        }

        /// <summary>
        /// Removes the one rule keyed by data.RegExId, the only property of data that is used, and
        /// returns 0 when no row matches.
        /// </summary>
        public int Delete(UrlAliasRegExData data)
        {
            int Instance = 0;

            using (SqlConnection cnHash = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                using (SqlCommand deleteCommand = cnHash.CreateCommand())
                {
                    deleteCommand.CommandText = "Delete from UrlAliasRegEx_tbl "
                    + " where RegExId = @RegExId";

                    deleteCommand.Parameters.Clear();
                    deleteCommand.Parameters.Add("@RegExId", SqlDbType.BigInt).Value = data.RegExId;

                    cnHash.Open();
                    Instance = deleteCommand.ExecuteNonQuery();
                }

            }

            return Instance;
        }

        /// <summary>
        /// Removes every rule of the given site in one statement and returns how many rows were
        /// deleted, which is 0 for a site with none.
        /// </summary>
        public int Delete(long siteId)
        {
            int Instance = 0;

            using (SqlConnection cnHash = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                using (SqlCommand deleteCommand = cnHash.CreateCommand())
                {
                    deleteCommand.CommandText = "Delete from UrlAliasRegEx_tbl "
                    + " where SiteId = @SiteId";

                    deleteCommand.Parameters.Clear();
                    deleteCommand.Parameters.Add("@SiteId", SqlDbType.BigInt).Value = siteId;

                    cnHash.Open();
                    Instance = deleteCommand.ExecuteNonQuery();
                }

            }

            return Instance;
        }

        /// <summary>
        /// Maps a priority to the SortOrder number stored in the table. Filter gets the lowest
        /// number, then High, then Normal, so an ascending sort on SortOrder lists them in that
        /// order. Undefined and any other value fall to 10000, which sorts after all three.
        /// </summary>
        private static int GetPriority(EkEnumeration.RegExPriority priority)
        {
            int rv;

            if (priority == EkEnumeration.RegExPriority.Filter)
            {
                rv = 100;
            }
            else
                if (priority == EkEnumeration.RegExPriority.High)
                {
                    rv = 200;
                }
                else
                    if (priority == EkEnumeration.RegExPriority.Normal)
                    {
                        rv = 300;
                    }
                    else
                    {
                        rv = 10000;
                    }

            return rv;
        }

        /// <summary>
        /// Reverses the other overload for exactly 100, 200 and 300. Every other number, such as
        /// 150 or 10000, yields Undefined, so a priority outside the three named ones comes back as
        /// Undefined after a save and reload.
        /// </summary>
        private static EkEnumeration.RegExPriority GetPriority(int priority)
        {
            EkEnumeration.RegExPriority rv;

            if (priority == 100)
            {
                rv = EkEnumeration.RegExPriority.Filter;
            }
            else
                if (priority == 200)
                {
                    rv = EkEnumeration.RegExPriority.High;
                }
                else
                    if (priority == 300)
                    {
                        rv = EkEnumeration.RegExPriority.Normal;
                    }
                    else
                    {
                        rv = EkEnumeration.RegExPriority.Undefined;
                    }

            return rv;
        }

        private static string BuildOrderBy(EkEnumeration.RegExOrderBy orderBy, EkEnumeration.OrderByDirection orderDirection)
        {
            string rv = string.Empty;

            switch (orderBy)
            {
                case EkEnumeration.RegExOrderBy.IsEnabled:
                    rv = "IsEnabled";
                    break;
                case EkEnumeration.RegExOrderBy.Expression:
                    rv = "Expression";
                    break;
                case EkEnumeration.RegExOrderBy.SortOrder:
                    rv = "SortOrder";
                    break;
                case EkEnumeration.RegExOrderBy.ExpressionMap:                
                    rv = "ExpressionMap";
                    break;
                case EkEnumeration.RegExOrderBy.ExpressionName:
                    rv = "ExpressionName";
                    break;
                case EkEnumeration.RegExOrderBy.TransformedUrl:
                    rv = "TransformedUrl";
                    break;
                default:
                    rv = "SortOrder";
                    break;
            }

            if (string.IsNullOrEmpty(rv) == false)
            {
                if (orderDirection == EkEnumeration.OrderByDirection.Descending)
                {
                    rv += " desc";
                }
                else
                {
                    rv += " asc";
                }
            }

            return rv;
        }

        /// <summary>
        /// Looks up each column's position by name in the current result set;
        /// SqlDataReader.GetOrdinal throws IndexOutOfRangeException when a name is absent. This
        /// must run on a result of the same shape before GetDataFromReader, which reads only these
        /// cached positions.
        /// </summary>
        private static void GetOrdinal(SqlDataReader reader)
        {
            SiteId_Ordinal = reader.GetOrdinal("SiteId");
            RegExId_Ordinal = reader.GetOrdinal("RegExId");
            Expression_Ordinal = reader.GetOrdinal("Expression");
            ExpressionMap_Ordinal = reader.GetOrdinal("ExpressionMap");
            IsEnabled_Ordinal = reader.GetOrdinal("IsEnabled");
            SortOrder_Ordinal = reader.GetOrdinal("SortOrder");
            ExpressionName_Ordinal = reader.GetOrdinal("ExpressionName");
            TransformedUrl_Ordinal = reader.GetOrdinal("TransformedUrl");
        }

        /// <summary>
        /// Builds one rule from the current row through the positions cached by GetOrdinal. It
        /// starts from Utilities.NullUrlAliasRegExData, overwrites each stored field, and
        /// translates SortOrder back to a priority.
        /// </summary>
        private static UrlAliasRegExData GetDataFromReader(SqlDataReader reader)
        {
            UrlAliasRegExData entity = Utilities.NullUrlAliasRegExData;

            entity.SiteId = EkFunctions.ReadDbLongNumber(reader[SiteId_Ordinal]);
            entity.Expression = EkFunctions.ReadDbString(reader[Expression_Ordinal]);
            entity.ExpressionMap = EkFunctions.ReadDbString(reader[ExpressionMap_Ordinal]);                  
            entity.ExpressionName = EkFunctions.ReadDbString(reader[ExpressionName_Ordinal]); 
            entity.RegExId = EkFunctions.ReadDbLongNumber(reader[RegExId_Ordinal]);
            entity.IsEnabled = EkFunctions.ReadDbBool(reader[IsEnabled_Ordinal]);            
            entity.Priority = GetPriority(EkFunctions.ReadDbWholeNumber(reader[SortOrder_Ordinal]));
            entity.TransformedUrl = EkFunctions.ReadDbString(reader[TransformedUrl_Ordinal]);    

            return entity;
        }

        /// <summary>
        /// Loads all rules of one site through cms_GetUrlAliasRegEx; being static, it needs no
        /// request context and returns an empty list when the site has no rules.
        /// </summary>
        public static List<UrlAliasRegExData> GetListData(long SiteId)
        {
            List<UrlAliasRegExData> rv = new List<UrlAliasRegExData>();

            using (SqlConnection cnHash = new SqlConnection(Utilities.GetConnectionString))
            {
                using (SqlCommand selectCommand = cnHash.CreateCommand())
                {
                    selectCommand.CommandType = CommandType.StoredProcedure;
                    selectCommand.CommandText = "cms_GetUrlAliasRegEx";
                    selectCommand.Parameters.Clear();
                    selectCommand.Parameters.Add("@SiteId", SqlDbType.BigInt).Value = SiteId;
                    cnHash.Open();
                                   
                    using (SqlDataReader reader = selectCommand.ExecuteReader())
                    {
                        // Ordinals are resolved only when there is a row to read; for an empty
                        // result the loop below never runs and the static ordinals keep their
                        // earlier values.
                        if (reader.HasRows)
                        {
                            GetOrdinal(reader);
                        }

                        while (reader.Read())
                        {
                            rv.Add(GetDataFromReader(reader));
                        }
                    }
                }
            }

            return rv;
        }
    }
}
