/*
 * Reads flag entries from flag_object_tbl over SqlClient. GetList lets the criteria build the
 * command from a map of properties to columns, then turns each row of the first result set into an
 * ObjectFlagData. It then reads a single count from the second result set into
 * criteria.PagingInfo.TotalRecords. The column names in the map match those read back per row, so
 * filters and row mapping refer to the same columns.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.Community
{
    public class FlagObjectDal : BaseBusinessDal
    {
        //Private constructor necessary to enforce EkRequestInformation requirement by the base class
        private FlagObjectDal() : base(null)
        {
        }

        /// <summary>
        /// RequestInformation supplies the connection string that each GetList call uses.
        /// </summary>
        public FlagObjectDal(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #region Public methods
        public List<ObjectFlagData> GetList(FlagCriteria criteria)
        {
            List<ObjectFlagData> objectFlagDataList = new List<ObjectFlagData>();
            // The map is built fresh for each call and handed to the criteria, which translates
            // filters on ObjectFlagDataProperty into these column names.
            Dictionary<ObjectFlagDataProperty, string> columnMap = GetColumnMap();
            try
            {
                // Each call opens its own connection, and the using blocks release it when the
                // read finishes or throws.
                using (DbConnection connection = new System.Data.SqlClient.SqlConnection(RequestInformation.ConnectionString))
                {
                    using (DbCommand command = connection.CreateCommand())
                    {
                         // The code after the row loop expects this command to return two result
                         // sets: the matching rows first, then a row holding the total count.
                         criteria.PopulateCommand((System.Data.Common.DbCommand)command, columnMap, "flag_object_tbl");
                        connection.Open();
                        // CloseConnection closes the connection as soon as the reader is disposed.
                        using (DbDataReader reader = command.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                objectFlagDataList.Add(GetObjectFlagDataFromReader(reader));
                            }
                            // This moves to the second result set, whose first column of its first
                            // row is taken as the total record count for paging.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return objectFlagDataList;
        }
        #endregion
        #region Private Methods
        private ObjectFlagData GetObjectFlagDataFromReader(DbDataReader reader)
    	{
            ObjectFlagData objectFlagData = new ObjectFlagData();
            objectFlagData.Id = EkFunctions.ReadDbLong(reader["flag_entry_id"]);
            objectFlagData.FlagDefinitionId = EkFunctions.ReadDbLong(reader["flag_def_id"]);
            objectFlagData.FlagOptionId = EkFunctions.ReadDbLong(reader["flag_item_id"]);
            objectFlagData.ObjectId = EkFunctions.ReadDbLong(reader["flag_object_id"]);
            objectFlagData.ObjectLanguageId = EkFunctions.ReadDbWholeNumber(reader["flag_object_language"]);
            // The stored type is read as text, parsed to an int and converted to the enum.
            // Enum.ToObject does not reject numbers without a named member, while text that is not
            // a number makes Int32.Parse throw.
            objectFlagData.ObjectType =(EkEnumeration.CMSObjectTypes) Enum.ToObject(typeof(EkEnumeration.CMSObjectTypes), Int32.Parse(reader["flag_object_type"].ToString()));
            objectFlagData.UserId = EkFunctions.ReadDbLong(reader["flag_user_id"]);
            objectFlagData.VisitorID = EkFunctions.ReadDbString(reader["visitor_id"]);
            objectFlagData.Date = EkFunctions.ReadDbDate(reader["flag_date_created"]);
            objectFlagData.Comment = EkFunctions.ReadDbString(reader["flag_comment"]);
            return objectFlagData;
    	}
        private Dictionary<ObjectFlagDataProperty, string> GetColumnMap()
        {
            // The keys are the properties callers can filter on, and the values are the matching
            // columns in flag_object_tbl.
            Dictionary<ObjectFlagDataProperty, string> columnMap = new Dictionary<ObjectFlagDataProperty, string>()
            { 
               {ObjectFlagDataProperty.FlagEntryId, "flag_entry_id"},
               {ObjectFlagDataProperty.FlagDefinitionId, "flag_def_id"},
               {ObjectFlagDataProperty.FlagOptionId, "flag_item_id"},
               {ObjectFlagDataProperty.ObjectId, "flag_object_id"},
                {ObjectFlagDataProperty.ObjectLanguageId, "flag_object_language"},
                {ObjectFlagDataProperty.ObjectType, "flag_object_type"},
               {ObjectFlagDataProperty.UserId, "flag_user_id"},
               {ObjectFlagDataProperty.VisitorId, "visitor_id"},
               {ObjectFlagDataProperty.Date, "flag_date_created"},
                {ObjectFlagDataProperty.Comment, "flag_comment"}
                
            };
            return columnMap;
        }
        #endregion
    }
}
