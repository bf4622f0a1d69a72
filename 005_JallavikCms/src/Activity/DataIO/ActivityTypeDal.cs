/*
 * Stores and reads activity type definitions in SQL Server. Add and Update call the same save
 * procedure with the same eight parameters, which all come from ActivityTypeData. Add reads the id
 * back from an in/out parameter, while Update takes the value the procedure returns as its first
 * scalar result. GetList lets the criteria build a paged query over the activity_type table
 * through the column map, then reads the type rows followed by a total count. Each method opens
 * and disposes its own connection, and none catches exceptions, so database errors reach the
 * caller unlogged.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.Activity.DataIO
{
    /// <summary>
    /// Bound to one request's information, which supplies the connection string for every call.
    /// </summary>
    public class ActivityTypeDal : BaseBusinessDal
    {

        #region Constructors
        /// <summary>
        /// The request information is kept by the base class and read through RequestInformation.
        /// </summary>
        public ActivityTypeDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }
        #endregion Constructors

        #region Constants

        /// <summary>
        /// Add and Update both use this save procedure; Delete uses its own procedure.
        /// </summary>
        protected const string Proc_ActivityType_Save = "cms_ActivityType_Save";
        protected const string Proc_ActivityType_Delete = "cms_ActivityType_Delete";
        /// <summary>
        /// This table name is passed to PopulateCommand as the source of list queries.
        /// </summary>
        protected const string Tbl_Activity_Type = "activity_type";
        #endregion Constants

        #region create, update, delete

        /// <summary>
        /// Adds an activity type to the database
        /// </summary>
        /// <param name="activityTypeData"></param>
        public long Add(ActivityTypeData activityTypeData)
        {

            // Opens and disposes its own connection for this single call.
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = Proc_ActivityType_Save;
                    command.CommandType = CommandType.StoredProcedure;
                    // ActivityTypeId is passed in and out, so the value the procedure writes back
                    // becomes the returned id.
                    command.Parameters.Add(SqlDbParameter.SqlInOutParameter("ActivityTypeId", activityTypeData.Id, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("Name", activityTypeData.Name, DbType.String, 100));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("ObjectType", activityTypeData.ObjectType, DbType.Int32, 50));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("ActionType", activityTypeData.ActionType, DbType.Int32, 50));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("ActionScope", activityTypeData.Scope, DbType.Int32, 50));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("DisplayInPreferences", activityTypeData.DisplayInPreferences, DbType.Boolean, 1));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("IsPublishDefault", activityTypeData.IsPublishByDefault, DbType.Boolean, 1));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("supportsComments", activityTypeData.SupportsComments, DbType.Boolean, 1));
                    connection.Open();
                    command.ExecuteNonQuery();
                    // The cast throws InvalidCastException if the procedure leaves the output as
                    // DBNull.
                    activityTypeData.Id = (long)command.Parameters["ActivityTypeId"].Value;
                }
            }

            // The same id is also stored on activityTypeData, so the caller sees it both ways.
            return activityTypeData.Id;
        }

        /// <summary>
        /// Updates an activity type in the database
        /// </summary>
        /// <param name="activityTypeData"></param>
        public void Update(ActivityTypeData activityTypeData)
        {
            // Sends the same parameter set as Add, so both calls must keep the same parameter
            // names.
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = Proc_ActivityType_Save;
                    command.CommandType = CommandType.StoredProcedure;
                    // Here the id is input only; the stored id comes from the scalar result
                    // instead.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("ActivityTypeId", activityTypeData.Id, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("Name", activityTypeData.Name, DbType.String, 100));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("ObjectType", activityTypeData.ObjectType, DbType.Int32, 50));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("ActionType", activityTypeData.ActionType, DbType.Int32, 50));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("ActionScope", activityTypeData.Scope, DbType.Int32, 50));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("DisplayInPreferences", activityTypeData.DisplayInPreferences, DbType.Boolean, 1));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("IsPublishDefault", activityTypeData.IsPublishByDefault, DbType.Boolean, 1));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("supportsComments", activityTypeData.SupportsComments, DbType.Boolean, 1));
                    connection.Open();
                    // Id is overwritten with the first column of the first row returned; with no
                    // rows ExecuteScalar yields null, and the stored value then depends on how
                    // ReadDbLong treats null.
                    activityTypeData.Id = EkFunctions.ReadDbLong(command.ExecuteScalar());
                }
            }
        }

        /// <summary>
        /// Deletes an activity type from the database
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {
            // Opens and disposes its own connection for the delete call.
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = Proc_ActivityType_Delete;
                    command.CommandType = CommandType.StoredProcedure;
                    // Only the id is sent; the procedure decides what the delete covers.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("ActivityTypeId", id, DbType.Int64, 8));
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }
        #endregion create, update, delete 

        #region read

        /// <summary>
        /// Gets activity types from the database
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<ActivityTypeData> GetList(Jallavik.Cms.Common.Criteria<ActivityTypeProperty> criteria)
        {

            // Stays empty when no rows match; the method never returns null.
            List<ActivityTypeData> activityTypes = new List<ActivityTypeData>();
            // Built fresh on each call, so the criteria can resolve each property to its column.
            Dictionary<ActivityTypeProperty, string> columnMap = GetActivityTypeColumnMap();

            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {


                    // The criteria write the SQL and parameters against the activity_type table;
                    // the reader below expects the rows first and then a count set.
                    criteria.PopulateCommand(command, columnMap, Tbl_Activity_Type);

                    connection.Open();

                    // CloseConnection releases the connection when the reader is disposed.
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            // The rows are added in the order the query returns them.
                            activityTypes.Add(this.GetActivityTypeFromReader(reader));
                        }


                        //Read the record count metadata
                        reader.NextResult();
                        // The return value of Read is not checked; if the count set has no row,
                        // GetInt32 throws InvalidOperationException.
                        reader.Read();
                        // PagingInfo must not be null, because the total count is written onto the
                        // caller's criteria.
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }

            return activityTypes;
        }

        /// <summary>
        /// Common code to populate the ActivityTypeData from the reader
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        private ActivityTypeData GetActivityTypeFromReader(DbDataReader reader)
        {
            // Fills the object from the same column names that GetActivityTypeColumnMap lists.
            ActivityTypeData activityType = new ActivityTypeData();

            activityType.Id = EkFunctions.ReadDbLong(reader["ActivityTypeId"]);
            activityType.Name = EkFunctions.ReadDbString(reader["Name"]);
            // Casting an integer to an enum in C# does not check the range, so a stored value with
            // no matching member is still accepted.
            activityType.ObjectType = (EkEnumeration.ActivityObjectType)EkFunctions.ReadDbWholeNumber(reader["ObjectType"]);
            activityType.ActionType = (EkEnumeration.ActivityActionType)EkFunctions.ReadDbWholeNumber(reader["ActionType"]);
            activityType.Scope = (EkEnumeration.ActivityScope)EkFunctions.ReadDbWholeNumber(reader["ActionScope"]);
            // The three flags are read as booleans from the bit columns written by Add and Update.
            activityType.DisplayInPreferences = EkFunctions.ReadDbBool(reader["DisplayInPreferences"]);
            activityType.IsPublishByDefault = EkFunctions.ReadDbBool(reader["IsPublishDefault"]);
            activityType.SupportsComments = EkFunctions.ReadDbBool(reader["SupportsComments"]);

            return activityType;
        }

        /// <summary>
        /// Builds a dictionary to map ActivityTypeData object's database fields to 
        /// the corresponding object property
        /// </summary>
        /// <returns></returns>
        private Dictionary<ActivityTypeProperty, string> GetActivityTypeColumnMap()
        {

            // Two property names differ from their columns, Scope to ActionScope and
            // IsPublishByDefault to IsPublishDefault, so the reader and the save parameters must
            // use these column names too.
            return new Dictionary<ActivityTypeProperty, string>
            {
                { ActivityTypeProperty.Id, "ActivityTypeId" },
                { ActivityTypeProperty.Name, "Name" },
                { ActivityTypeProperty.ObjectType, "ObjectType" },
                { ActivityTypeProperty.ActionType, "ActionType" },
                { ActivityTypeProperty.Scope, "ActionScope" },
                { ActivityTypeProperty.DisplayInPreferences, "DisplayInPreferences" },
                { ActivityTypeProperty.IsPublishByDefault,  "IsPublishDefault" },
                { ActivityTypeProperty.SupportsComments, "SupportsComments" }
            };

        }
        #endregion read
    }
}
