/*
 * Maps named dictionaries and their name/value variables between SQL Server and CmsDictionaryData
 * objects, supplying the procedure names, flags, column map and reader and parameter callbacks
 * that ICMSDataObjectDAL declares. Writes go through SetValue, which runs a save procedure for one
 * variable of one dictionary. Reads go through GetList, which turns a criteria object into a query
 * over the object named by GetCommandText and folds the joined rows into one item per dictionary.
 * GetColumnMap links CmsDictionaryProperty filters to column names, and GetFromReader builds each
 * item's Name and Id from the current row.
 */
namespace Jallavik.Cms.DataIO
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;
    using System;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;

    /// <summary>
    /// Keeps no fields of its own; every query opens and disposes its own connection using the
    /// connection string from the request information.
    /// </summary>
    public class CmsDictionaryDAL : CMSGenericDAL<CmsDictionaryData, CmsDictionaryProperty>, ICMSDataObjectDAL<CmsDictionaryData, CmsDictionaryProperty>
    {
        public CmsDictionaryDAL(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// SetValue runs this procedure to save a single variable.
        /// </summary>
        public string PROCSave { get { return "cms_DictionaryKey_Save"; } }

        public string PROCCreate { get { return "cms_Dictionary_Create"; } }

        public string PROCUpdate { get { return "cms_Dictionary_Update"; } }

        public string PROCDelete { get { return "cms_Dictionary_Delete"; } }

        /// <summary>
        /// TableDirect names the object below directly; GetList instead passes that name to
        /// criteria.PopulateCommand as the object to query.
        /// </summary>
        public CommandType GetCommandType { get { return CommandType.TableDirect; } }

        public string GetCommandText { get { return "vw_cms_Dictionary"; } }

        public bool AddOverride { get { return false; } }

        public bool UpdateOverride { get { return false; } }

        public bool DeleteOverride { get { return false; } }

        public bool GetOverride { get { return false; } }

        /// <summary>
        /// Only the list read is marked as overridden, and this class supplies its own GetList that
        /// groups rows per dictionary.
        /// </summary>
        public bool GetListOverride { get { return true; } }

        /// <summary>
        /// Builds an item from the current row's Name and id only; GetList fills Values separately
        /// from the variable columns of the same row.
        /// </summary>
        public CmsDictionaryData GetFromReader(IDataReader reader)
        {
            var x = new CmsDictionaryData(EkFunctions.ReadDbString(reader["Name"])) {
                Id = EkFunctions.ReadDbLong(reader["id"])
            };
            return x;
        }


        /// <summary>
        /// Only Name is sent, as a 50-character string, the same size SetValue uses for a variable
        /// name.
        /// </summary>
        public List<GenericDALParameter> Parameters(CmsDictionaryData item)
        {
            return new List<GenericDALParameter> {
                new GenericDALParameter(ParameterDirection.Input, "Name", item.Name, DbType.String, 50)
            };
        }

        /// <summary>
        /// Column names that criteria.PopulateCommand uses to translate property filters.
        /// VariableVal maps to Val, which GetList reads back as val through the data reader's
        /// case-insensitive name lookup.
        /// </summary>
        public Dictionary<CmsDictionaryProperty, string> GetColumnMap()
        {
            return new Dictionary<CmsDictionaryProperty, string> {
                { CmsDictionaryProperty.Id, "id" },
                { CmsDictionaryProperty.Name, "Name" },
                { CmsDictionaryProperty.VariableId, "VariableId" },
                { CmsDictionaryProperty.VariableName, "VariableName" },
                { CmsDictionaryProperty.VariableVal, "Val" }
            };
        }

        /// <summary>
        /// Saves one variable, name and value, under the dictionary named by CmsDictionary. Name
        /// and DictionaryName are sent as 50-character strings and the value as 250. Any failure is
        /// wrapped in an ApplicationException and passed to EkException.ThrowException.
        /// </summary>
        public void SetValue(string CmsDictionary, string name, string value)
        {
            try
            {
                using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = PROCSave;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("Name", name, DbType.String, 50));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("Val", value, DbType.String, 250));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("DictionaryName", CmsDictionary, DbType.String, 50));

                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException("Errors.ErrorRetrieving", ex));
            }
        }

        /// <summary>
        /// Rows arrive one per dictionary variable and are folded into one item per dictionary by
        /// comparing each row's Name with the previous row's, so rows for the same dictionary must
        /// be adjacent. For example, rows (A, var 1, x), (A, var 2, y), (B, var 0) give item A with
        /// Values {x, y} and item B with an empty Values collection.
        /// </summary>
        public List<CmsDictionaryData> GetList(Criteria<CmsDictionaryProperty> criteria )
        {
            var returnList = new List<CmsDictionaryData>();
            Dictionary<CmsDictionaryProperty, string> colMap = Instance.GetColumnMap();

            try
            {
                using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        criteria.PopulateCommand(command, colMap, Instance.GetCommandText);
                        connection.Open();

                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            string lastName = "";
                            while (reader.Read())
                            {
                                string name = EkFunctions.ReadDbString(reader["Name"]);
                                string variableName = EkFunctions.ReadDbString(reader["VariableName"]);
                                long variableId = EkFunctions.ReadDbLong(reader["VariableId"]);
                                // An empty lastName always counts as a change, so consecutive rows
                                // with an empty Name each become a separate item.
                                if (string.IsNullOrEmpty(lastName) || name != lastName)
                                {
                                    returnList.Add(Instance.GetFromReader(reader));
                                    lastName = name;
                                }

                                // GetFromReader does not set Values, so each new item gets a
                                // collection here before any variable is added.
                                if (returnList[returnList.Count - 1].Values == null)
                                {
                                    returnList[returnList.Count - 1].Values = new NameValueCollection();
                                }

                                // A VariableId of 0 or less marks a row with no variable; the item
                                // is kept but nothing is added. A repeated variable name is
                                // appended by NameValueCollection to the existing key rather than
                                // replacing it.
                                if (variableId > 0)
                                {
                                    returnList[returnList.Count - 1].Values.Add(variableName, EkFunctions.ReadDbString(reader["val"]));
                                }
                            }

                            // TotalRecords counts grouped dictionaries, not rows read, and is set
                            // only after every row has been consumed.
                            criteria.PagingInfo.TotalRecords = returnList.Count;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException("Errors.ErrorRetrieving", ex));
            }

            return returnList;
        }
    }
}
