/*
 * Reads regular-expression URL aliases from the database for the filter, sort and paging criteria
 * a caller supplies. GetList passes the criteria, the view name UrlAliasRegExView and the
 * property-to-column map from GetColumnMap to the criteria's PopulateCommand. It turns each row of
 * the first result set into a UrlAliasRegExData through GetDataFromReader. It then takes the total
 * record count from a second result set and writes it back into the criteria's paging info.
 * GetPriority converts the stored sort order number into the priority enumeration.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.UrlAliasing;

    /// <summary>
    /// Data access class to perform CRUD operations on regular-expression aliases.
    /// </summary>
    internal class RegExAliasDal : BaseBusinessDal
    {
        #region constructor

        private RegExAliasDal()
            : base((EkRequestInformation)null)
        {
        }

        /// <summary>
        /// Initializes an instance with the given request information object.
        /// </summary>
        /// <param name="requestInformation">Contains details about request for the current object.</param>
        public RegExAliasDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        #endregion

        #region methods

        /// <summary>
        /// Retrieves a list of regular expression aliases based on given criteria.
        /// </summary>
        /// <param name="criteria">Filter, sort and paging criteria.</param>
        /// <returns>List of regular expression aliases.</returns>
        public List<UrlAliasRegExData> GetList(RegExAliasCriteria criteria)
        {
            List<UrlAliasRegExData> dataList = new List<UrlAliasRegExData>();
            // Translates each criteria property into its column in the view; PopulateCommand
            // receives it below, so the criteria's filters and sorts address those columns.
            Dictionary<RegExAliasProperty, string> columnMap = GetColumnMap();

            // For DB Criteria
            try
            {
                // Each call opens its own connection from the request information, and the using
                // block disposes it at the end.
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = connection.CreateCommand())
                    {
                        ((Criteria<RegExAliasProperty>)criteria)
                            .PopulateCommand(cmd, columnMap, "UrlAliasRegExView");
                        connection.Open();
                        // CloseConnection closes the connection when the reader is disposed, in
                        // addition to the outer using block.
                        using (var reader =
                            cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                dataList.Add(GetDataFromReader(reader));
                            }
                            // The command yields two result sets: the rows of the current page
                            // first, then a row whose first column holds the total count.
                            // NextResult and Read move to that row, so the count is read only
                            // after every page row has been consumed.
                            reader.NextResult();
                            reader.Read();
                            ((Criteria<RegExAliasProperty>)criteria).PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            // Empty when no rows match; the total count has still been set on the criteria by
            // then.
            return dataList;
        }

        #endregion methods

        #region methods - helpers

        /// <summary>
        /// Builds one alias from the current row by column name, so the order of columns in the
        /// view does not matter. RegExId is read twice, into RegExId and into the Id of the CmsData
        /// base, so both always hold the same value.
        /// </summary>
        private UrlAliasRegExData GetDataFromReader(System.Data.Common.DbDataReader reader)
        {
            UrlAliasRegExData data = new UrlAliasRegExData(
                     EkFunctions.ReadDbString(reader["ExpressionName"]),
                     EkFunctions.ReadDbLong(reader["SiteId"]),
                     EkFunctions.ReadDbString(reader["Expression"]),
                     EkFunctions.ReadDbString(reader["ExpressionMap"]))
                     {
                         IsEnabled = EkFunctions.ReadDbBool(reader["IsEnabled"]),
                         RegExId = EkFunctions.ReadDbLong(reader["RegExId"])
                     };
            ((CmsData<UrlAliasRegExData>)data).Id = EkFunctions.ReadDbLong(reader["RegExId"]);
            data.TransformedUrl = EkFunctions.ReadDbString(reader["TransformedUrl"]);
            // SortOrder is read as a whole number and mapped by GetPriority; a number matching
            // none of the three named priorities becomes OutOfRange.
            data.Priority = GetPriority(EkFunctions.ReadDbWholeNumber(reader["SortOrder"], 0));
            return data;
        }

        /// <summary>
        /// Returns a map of object properties and corresponding columns in database.
        /// </summary>
        /// <returns>Map of properties to column names.</returns>
        private Dictionary<RegExAliasProperty, string> GetColumnMap()
        {
            // ExpressionId maps to RegExId, ExpressionText to Expression and ExpressionPriority to
            // SortOrder; these are the same columns GetDataFromReader reads, so the map and the
            // reader must change together.
            Dictionary<RegExAliasProperty, string> columnMap = new Dictionary<RegExAliasProperty, string>() { 
                    { RegExAliasProperty.ExpressionId, "RegExId" },
                    { RegExAliasProperty.SiteId, "SiteId" },
                    { RegExAliasProperty.ExpressionName, "ExpressionName" },
                    { RegExAliasProperty.ExpressionText, "Expression" },
                    { RegExAliasProperty.ExpressionMap, "ExpressionMap" },
                    { RegExAliasProperty.ExpressionTransformedUrl, "TransformedUrl" },
                    { RegExAliasProperty.IsExpressionEnabled, "IsEnabled" },
                    { RegExAliasProperty.ExpressionPriority, "SortOrder" }
            };
            return columnMap;
        }

        /// <summary>
        /// Accepts only the exact integer values of HighPriority, MediumPriority and LowPriority;
        /// every other number falls through to OutOfRange.
        /// </summary>
        private static Jallavik.Cms.Common.EkEnumeration.RegExPriority GetPriority(int priority)
        {
            Common.EkEnumeration.RegExPriority result = Common.EkEnumeration.RegExPriority.OutOfRange;
            if (priority == (int)EkEnumeration.RegExPriority.HighPriority)
            {
                result = EkEnumeration.RegExPriority.HighPriority;
            }
            else if (priority == (int)EkEnumeration.RegExPriority.MediumPriority)
            {
                result = EkEnumeration.RegExPriority.MediumPriority;
            }
            else if (priority == (int)EkEnumeration.RegExPriority.LowPriority)
            {
                result = EkEnumeration.RegExPriority.LowPriority;
            }
            else
            {
                result = EkEnumeration.RegExPriority.OutOfRange;
            }
            return result;
        }
        #endregion methods - helpers
    }
}
