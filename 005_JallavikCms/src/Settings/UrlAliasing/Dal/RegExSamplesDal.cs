/*
 * Lists, inserts, updates and deletes regular-expression sample rows in RegExSamples_tbl. Each
 * method opens and disposes its own SQL connection, using the connection string from the request
 * information kept at construction. Fetch builds its SELECT by appending the where and order-by
 * text the caller provides and reads the columns by position. CreateRecord takes the new id from
 * GetTableMaxID before inserting, while Update and Delete address a row by ExpressionId. The write
 * methods pass their values as named command parameters.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;

    /// <summary>
    /// Data access class to perform CRUD operations on regular-expression samples.
    /// </summary>
    internal class RegExSamplesDal : BaseBusinessDal
    {
        #region Fields

        /// <summary>
        /// Kept from the constructor and used for the connection string in every method; the same
        /// object is also handed to the base.
        /// </summary>
        private EkRequestInformation _RequestInfo;
        #endregion

        #region Constructor

        public RegExSamplesDal(EkRequestInformation requestInfo)
            : base(requestInfo)
        {
            this._RequestInfo = requestInfo;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Fetches list of RegEx sample on based on where and orderby parameters
        /// </summary>
        /// <param name="where">Where Clause</param>
        /// <param name="orderBy">Order By Clause</param>
        /// <returns> List of RegEx sample</returns>
        public List<RegExSampleData> Fetch(string where, string orderBy = "")
        {
            string selectQuery = string.Empty;
            List<RegExSampleData> regExSampleDataList = new List<RegExSampleData>();

            // Both arguments are SQL fragments without their keywords, and a keyword is prefixed
            // only when its fragment is non-empty, so an empty argument adds nothing. For example,
            // where = "ExpressionId > 5" and orderBy = "Expression" produce "... from
            // RegExSamples_tbl  where ExpressionId > 5 Order By Expression".
            if (!string.IsNullOrEmpty(where))
            {
                where = " where " + where;
            }

            if (!string.IsNullOrEmpty(orderBy))
            {
                orderBy = " Order By " + orderBy;
            }

            selectQuery = "Select ExpressionId, Expression, ExpressionMap, TransformedUrl, Description from RegExSamples_tbl ";
            selectQuery += where + orderBy;

            using (SqlConnection connection = new SqlConnection(_RequestInfo.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = selectQuery;
                    connection.Open();

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Columns are read by position, so the SELECT list above must keep the
                            // order ExpressionId, Expression, ExpressionMap, TransformedUrl,
                            // Description.
                            string expression = EkFunctions.ReadDbString(reader[1]);
                            string expressionMap = EkFunctions.ReadDbString(reader[2]);

                            RegExSampleData RegExSampleObj = new RegExSampleData(expression, expressionMap);
                            RegExSampleObj.ExpressionId = (long)EkFunctions.ReadDbWholeNumber(reader[0], 0);
                            RegExSampleObj.TransformedUrl = EkFunctions.ReadDbString(reader[3]);
                            RegExSampleObj.Description = EkFunctions.ReadDbString(reader[4]);
                            regExSampleDataList.Add(RegExSampleObj);
                        }
                    }
                }
            }

            // Empty when no row matches the where text.
            return regExSampleDataList;
        }

        /// <summary>
        /// Creates RegEx sample
        /// </summary>
        /// <param name="data">RegEx sample</param>
        public void CreateRecord(RegExSampleData data)
        {
            // Get the ID for the new alias
            long expressionId = GetTableMaxID("RegExSamples_tbl", 1);

            // Set ID for data object
            data.ExpressionId = expressionId;

            // A zero id from GetTableMaxID is rejected before any connection is opened, so no row
            // with ExpressionId 0 is inserted. The id has already been written to data even when
            // this throws.
            if (data.ExpressionId == 0)
            {
                throw new DataException("ExpressionId cannot be zero.");
            }

            string RegExSampleInsertQuery = "insert into RegExSamples_tbl ( ExpressionId, Expression, ExpressionMap,  TransformedUrl,  Description) "
                + " Values (@ExpressionId,@Expression,@ExpressionMap,@TransformedUrl,@Description)";

            using (SqlConnection connection = new SqlConnection(_RequestInfo.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.Parameters.Clear();
                    // Parameter names match the placeholders in the insert text, and SqlClient
                    // binds them by name, so the order of these Add calls does not matter.
                    command.Parameters.Add("@ExpressionId", System.Data.SqlDbType.Int, 4).Value = data.ExpressionId;
                    command.Parameters.Add("@Expression", System.Data.SqlDbType.VarChar, 500).Value = data.Expression;
                    command.Parameters.Add("@ExpressionMap", System.Data.SqlDbType.VarChar, 500).Value = data.ExpressionMap;
                    command.Parameters.Add("@TransformedUrl", System.Data.SqlDbType.VarChar, 500).Value = data.TransformedUrl;
                    command.Parameters.Add("@Description", System.Data.SqlDbType.NVarChar, 500).Value = data.Description;
                    command.CommandText = RegExSampleInsertQuery;
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Update RegEx sample.
        /// </summary>
        /// <param name="data">RegEx sample</param>
        public void Update(RegExSampleData data)
        {
            // Overwrites the four text columns of the row whose ExpressionId matches. The
            // affected-row count from ExecuteNonQuery is not checked, so an id with no row changes
            // nothing and raises no error.
            string updateRegEx = "Update RegExSamples_tbl " +
                " set Expression = @Expression," +
                " ExpressionMap = @ExpressionMap," +
                " TransformedUrl = @TransformedUrl," +
                " Description = @Description" +
                " where ExpressionId = @ExpressionId";

            using (SqlConnection connection = new SqlConnection(_RequestInfo.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.Parameters.Clear();
                    command.Parameters.Add("@Expression", System.Data.SqlDbType.VarChar, 500).Value = data.Expression;
                    command.Parameters.Add("@ExpressionMap", System.Data.SqlDbType.VarChar, 500).Value = data.ExpressionMap;
                    command.Parameters.Add("@TransformedUrl", System.Data.SqlDbType.VarChar, 500).Value = data.TransformedUrl;
                    command.Parameters.Add("@Description", System.Data.SqlDbType.NVarChar, 500).Value = data.Description;
                    command.Parameters.Add("@ExpressionId", System.Data.SqlDbType.BigInt).Value = data.ExpressionId;
                    command.CommandText = updateRegEx;
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Deletes a RegEx sample
        /// </summary>
        /// <param name="expressionId">expression Id</param>
        public void Delete(long expressionId)
        {
            // Removes the row with the given id. As in Update, an id with no row leaves the table
            // unchanged and raises nothing here.
            string deleteQuery = "Delete from RegExSamples_tbl " +
                                    " where ExpressionId = @ExpressionId";

            using (SqlConnection connection = new SqlConnection(_RequestInfo.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = deleteQuery;
                    command.Parameters.Clear();
                    command.Parameters.Add("@ExpressionId", System.Data.SqlDbType.BigInt).Value = expressionId;
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }
        #endregion
    }
}
