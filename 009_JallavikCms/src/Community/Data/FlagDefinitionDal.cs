/*
 * Adds, updates, deletes and pages flag definitions and their items in SQL Server through stored
 * procedures. It takes the connection string and content language from the request information
 * given to the constructor. Add and Update both go through AddEditFlaggingDefinition, which saves
 * the definition row on one connection and then saves each item on a second connection, stamping
 * every item with the definition's id and language. GetList lets the criteria object build the
 * list command, reads one result set of definitions and then a second one holding the total count,
 * and runs a separate item query for each definition row. In each database method, a SqlException
 * is wrapped in an ApplicationException and passed to EkException.ThrowException, and any other
 * exception becomes a new ApplicationException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Community.Data
{
    /// <summary>
    /// Uses RequestInformation, Log and GetTableMaxID without declaring them here, so they come
    /// from BaseBusinessDal.
    /// </summary>
    public class FlagDefinitionDal : BaseBusinessDal
    {
        #region Construction

        /// <summary>
        /// Being private, this constructor means code outside the class must supply request
        /// information to get an instance.
        /// </summary>
        private FlagDefinitionDal() : base(null) { }

        /// <summary>
        /// Every connection, language fallback and id lookup below reads from this object, so its
        /// ConnectionString must be usable before any method is called.
        /// </summary>
        public FlagDefinitionDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        #endregion

        #region API

        /// <summary>
        /// Returns the same object it was given, now carrying freshly assigned definition and item
        /// ids and the request language.
        /// </summary>
        public FlagDefData Add(FlagDefData flagDefinitionData)
        {
            Log.WriteStartMethod();

            try
            {
                return AddEditFlaggingDefinition(flagDefinitionData, true);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Unlike Add, this keeps the definition Id and every item ID exactly as the caller
        /// supplied them.
        /// </summary>
        public FlagDefData Update(FlagDefData flagDefinitionData)
        {
            Log.WriteStartMethod();

            try
            {
                return AddEditFlaggingDefinition(flagDefinitionData, false);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// An id of zero or less returns at once without opening a connection.
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                if (id > 0)
                {
                    using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                    {
                        using (var command = connection.CreateCommand())
                        {
                            command.CommandType = CommandType.StoredProcedure;
                            command.CommandText = "cms_flag_def_del";

                            command.Parameters.Add(SqlDbParameter.SqlInParameter("id", id, DbType.Int64, 8));

                            // The language falls back when ContentLanguage is zero or negative:
                            // for example, ContentLanguage 0 sends DefaultContentLanguage, while
                            // ContentLanguage 3 sends 3.
                            if (RequestInformation.ContentLanguage <= 0)
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("lang", RequestInformation.DefaultContentLanguage, DbType.Int32, 4));
                            else
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("lang", RequestInformation.ContentLanguage, DbType.Int32, 4));

                            connection.Open();

                            command.ExecuteNonQuery();
                        }
                    }
                }
            }
            catch (SqlException sex)
            {
                // Keeps the SqlException as the inner exception, unlike the general catch below,
                // which passes on only the message.
                EkException.ThrowException(new ApplicationException(sex.Message, sex));
            }
            catch (Exception ex)
            {
                // Will throw an application exception regardless
                throw new ApplicationException(ex.Message);
            }
        }

        #endregion

        #region Flag Definition

        /// <summary>
        /// Returns one page of flag definitions and sets the total record count on the criteria. If
        /// anything fails, an application exception is thrown.
        /// </summary>
        public List<FlagDefData> GetList(Jallavik.Cms.Flag.FlagDefinitionCriteria criteria)
        {
            Log.WriteStartMethod();

            // Created before the try block so it can be returned after the finally block runs.
            List<FlagDefData> datalist = new List<FlagDefData>();
            Dictionary<FlagDefinitionProperty, string> columnMap = GetColumnMap();

            try
            {
                using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // The command type, text and parameters all come from the criteria, which
                        // gets the property-to-column map and the procedure name to work with.
                        criteria.PopulateCommand(command, columnMap, "cms_flagDefinitionListview");

                        connection.Open();

                        // CloseConnection ties the connection's lifetime to the reader, and the
                        // enclosing using blocks dispose both as well.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // Each row opens its own connection inside
                                // GetFlagDefinitionDataFromReader to load its items while this
                                // reader is still open, so a page of 10 definitions costs 11 round
                                // trips.
                                datalist.Add(GetFlagDefinitionDataFromReader(reader));
                            }

                            // The procedure is expected to return a second result set whose first
                            // row holds the total record count in column 0, read as Int32.
                            reader.NextResult();
                            reader.Read();

                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (SqlException sex)
            {
                EkException.ThrowException(new ApplicationException(sex.Message, sex));
            }
            catch (Exception ex)
            {
                // Will throw an application exception regardless
                throw new ApplicationException(ex.Message);
            }
            finally
            {
                Log.WriteEndMethod();
            }

            return datalist;
        }

        /// <summary>
        /// Reads Flag definition data from the reader
        /// </summary>
        private FlagDefData GetFlagDefinitionDataFromReader(DbDataReader reader)
        {
            FlagDefData data = new FlagDefData();
            // ID and Id both take the same column value, and the item lookup further down reads
            // that column again.
            data.ID = EkFunctions.ReadDbLongNumber(reader["flag_def_id"], 0L);
            data.Id = EkFunctions.ReadDbLongNumber(reader["flag_def_id"], 0L);
            data.Language = EkFunctions.ReadIntegerValue(reader["flag_def_lang"], 0);
            data.Name = EkFunctions.ReadDbString(reader["flag_def_name"], true);
            data.Description = EkFunctions.ReadDbString(reader["flag_def_desc"]);
            // Items are loaded in the language just read from this row, not the request language.
            data.Items = this.GetFlagItemDataList(EkFunctions.ReadDbLongNumber(reader["flag_def_id"], 0L), data.Language).ToArray();
            data.Hidden = EkFunctions.ReadDbBool (reader["hidden"]);

            return data;
        }

        /// <summary>
        /// Reads Flag Item data from the reader
        /// </summary>
        private FlagItemData GetFlagItemDataFromReader(DbDataReader reader)
        {
            FlagItemData data = new FlagItemData();
            data.ID = EkFunctions.ReadDbLongNumber(reader["flag_item_id"], 0L);
            data.FlagDefinitionID = EkFunctions.ReadDbLongNumber(reader["flag_def_id"], 0L);
            data.FlagDefinitionLanguage = EkFunctions.ReadIntegerValue(reader["flag_def_lang"], 0);
            data.Name = EkFunctions.ReadDbString(reader["flag_item_name"]);
            data.Description = EkFunctions.ReadDbString(reader["flag_item_desc"]);
            data.SortOrder = EkFunctions.ReadIntegerValue(reader["display_order"], 1);
            data.DateModified = EkFunctions.ReadDbDate(reader["last_edit_date"]);

            return data;
        }

        /// <summary>
        /// Gets the column corresponding to each of the FlagDefinitionProperty values.
        /// </summary>
        private Dictionary<FlagDefinitionProperty, string> GetColumnMap()
        {
            // Rebuilt on every GetList call; DateModified is mapped here even though
            // GetFlagDefinitionDataFromReader never reads last_edit_date.
            Dictionary<FlagDefinitionProperty, string> columnMap = new Dictionary<FlagDefinitionProperty, string>();
            columnMap.Add(FlagDefinitionProperty.Id, "flag_def_id");
            columnMap.Add(FlagDefinitionProperty.Language, "flag_def_lang");
            columnMap.Add(FlagDefinitionProperty.Name, "flag_def_name");
            columnMap.Add(FlagDefinitionProperty.Description, "flag_def_desc");
            columnMap.Add(FlagDefinitionProperty.Hidden, "hidden");
            columnMap.Add(FlagDefinitionProperty.DateModified, "last_edit_date");

            return columnMap;
        }

        #endregion

        #region Flag Item

        /// <summary>
        /// Retrieves a list of items that are associated with the specified Flag Definition 
        /// </summary>
        private List<FlagItemData> GetFlagItemDataList(long flagDefinitionId, long languageId)
        {
            // Returned empty when flagDefinitionId is zero or less, because no query is run in
            // that case.
            List<FlagItemData> flagItemDataList = new List<FlagItemData>();

            try
            {
                if (flagDefinitionId > 0)
                {
                    FlagItemData flagItemData;

                    using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                    {
                        using (SqlCommand command = connection.CreateCommand())
                        {
                            command.CommandType = CommandType.StoredProcedure;
                            command.CommandText = "cms_GetFlagItemData";
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("flagDefinitionId", flagDefinitionId, DbType.Int64, 8));
                            // The long language id is sent as a 32-bit parameter.
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("lang", languageId, DbType.Int32, 4));

                            connection.Open();

                            using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (reader.Read())
                                {
                                    flagItemData = new FlagItemData();
                                    // Each row becomes a complete FlagItemData built by
                                    // GetFlagItemDataFromReader.
                                    flagItemData = GetFlagItemDataFromReader(reader);
                                    flagItemDataList.Add(flagItemData);
                                }
                            }
                        }
                    }
                }
            }
            catch (SqlException sex)
            {
                EkException.ThrowException(new ApplicationException(sex.Message, sex));
            }
            catch (Exception ex)
            {
                // Will throw an application exception regardless
                throw new ApplicationException(ex.Message);
            }

            return flagItemDataList;
        }

        #endregion

        #region Flag internal methods

        /// <summary>
        /// The boolean picks the mode: true gives the definition and its items new ids from
        /// GetTableMaxID, false saves them with their existing ids. Both paths use the same two
        /// stored procedures.
        /// </summary>
        private FlagDefData AddEditFlaggingDefinition(FlagDefData flagDefinitionData, bool addFlagDefinition)
        {
            // Counts items as they are saved, starting at 1, and serves as the fallback sort
            // order.
            int addEditCounter = 0;
            try
            {
                // Overwrites whatever language the caller set; the loop below copies this same
                // value onto every item.
                flagDefinitionData.Language = RequestInformation.ContentLanguage > 0 ? RequestInformation.ContentLanguage : RequestInformation.DefaultContentLanguage;

                if (addFlagDefinition)
                {
                    // Get it from the table!
                    flagDefinitionData.Id = GetTableMaxID("flag_def_tbl", 1);
                }

                /* Save the Flag Definition */
                using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandText = "cms_flag_def_ae";
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("id", flagDefinitionData.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("lang", flagDefinitionData.Language, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_name", EkFunctions.NormalizeData(flagDefinitionData.Name), DbType.String, 50));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_desc", EkFunctions.NormalizeData(flagDefinitionData.Description), DbType.String, 255));
                        // Each save stamps the row with the current UTC time rather than any date
                        // held on the data object.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_last_edit_date", DateTime.UtcNow, DbType.DateTime, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("hidden", flagDefinitionData.Hidden, DbType.Boolean, 1));

                        connection.Open();

                        command.ExecuteNonQuery();
                    }
                }

                /* Save the Flag Items */
                using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    // One command and one open connection are reused for every item, so its
                    // parameters must be rebuilt on each pass.
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandText = "cms_flag_item_ae";

                        connection.Open();

                        // A null Items collection throws here, and the general catch turns that
                        // into an ApplicationException after the definition row has already been
                        // saved.
                        foreach (FlagItemData data in flagDefinitionData.Items)
                        {
                            data.FlagDefinitionLanguage = flagDefinitionData.Language;
                            data.FlagDefinitionID = flagDefinitionData.Id;
                            // Incremented before use, so the first item sees 1, the second 2, and
                            // so on.
                            addEditCounter++;

                            if (addFlagDefinition)
                            {
                                // Get it from the table!
                                data.ID = GetTableMaxID("flag_item_tbl", 1);
                            }

                            command.Parameters.Add(SqlDbParameter.SqlInParameter("id", data.ID, DbType.Int64, 8));
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("def_id", flagDefinitionData.Id, DbType.Int64, 8));
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("def_lang", flagDefinitionData.Language, DbType.Int32, 4));
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("p_name", EkFunctions.NormalizeData(data.Name), DbType.String, 50));
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("p_desc", EkFunctions.NormalizeData(data.Description), DbType.String, 255));
                            // A positive SortOrder is kept, otherwise the item's position is used:
                            // items with SortOrder 0, 5, 0 are sent as 1, 5, 3.
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("p_sort", (data.SortOrder > 0 ? data.SortOrder : addEditCounter), DbType.Int32, 4));
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("p_last_edit_date", DateTime.UtcNow, DbType.DateTime, 8));

                            command.ExecuteNonQuery();

                            // Without this, the second item would carry two sets of identically
                            // named parameters on the reused command.
                            command.Parameters.Clear();
                        }
                    }
                }
            }
            catch (SqlException sex)
            {
                EkException.ThrowException(new ApplicationException(sex.Message, sex));
            }
            catch (Exception ex)
            {
                // Will throw an application exception regardless
                throw new ApplicationException(ex.Message);
            }

            // Returns the caller's own instance, changed in place with language, ids and item
            // links.
            return flagDefinitionData;
        }

        #endregion
    }
}
