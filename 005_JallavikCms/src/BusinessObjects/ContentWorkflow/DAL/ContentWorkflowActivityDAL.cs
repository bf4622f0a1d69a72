/*
 * Reads and writes workflow activities in SQL Server, and keeps matching rows in approval_tbl in
 * step. Add and Update write in three steps. AssignIds first draws ids from cms_GetNextTableId,
 * one call per activity. CreateDataTable then packs the list into a table shaped as
 * ContentWorkflowActivityDataType. A single cms_ContentWorkflowActivitySave call sends that table
 * as one structured parameter, so ids must be set before the table is built. GetList lets the
 * criteria object write the query, then reads the activity rows and a second result holding the
 * total count. DeleteUpdateItemApproval and UpdateItemApproval run plain-text SQL against
 * approval_tbl, scoped by content id or folder id. Every method opens its own connection. Failures
 * are logged through LogWriter and rethrown.
 */
namespace Jallavik.Cms.BusinessObjects.ContentWorkflow.DAL
{
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.Common;
    using Jallavik.Cms.Contracts.ContentWorkflow;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Class that performs database actions for ContentWorkflowActivity based objects.
    /// </summary>
    public class ContentWorkflowActivityDAL : BaseBusinessDal, IContentWorkflowActivityDAL
    {
        #region Constants
        const string SqlProcSave = "cms_ContentWorkflowActivitySave";
        /// <summary>
        /// Stored procedure that removes one activity, looked up by its activity_id.
        /// </summary>
        const string SqlProcDelete = "cms_ContentWorkflowActivityDelete";
        #endregion

        #region Private Members
        private string _connectionstring = string.Empty;
        /// <summary>
        /// Used only in catch blocks to record an exception before it is rethrown to the caller.
        /// </summary>
        private LogWriter LogWriter = new LogWriter();
        #endregion

        #region Constructor
        /// <summary>
        /// Default constructor for ContentWorkflowActivityDAL.
        /// </summary>
        private ContentWorkflowActivityDAL() : base(null)
        {
        }

        /// <summary>
        /// Non-default constructor for ContentWorkflowActivityDAL.
        /// </summary>
        /// <param name="requestInformation"></param>
        public ContentWorkflowActivityDAL(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }
        #endregion

        #region Implementation of IContentWorkflowActivityDAL

        /// <summary>
        /// Converts the list of ContentWorkflowActivityData objects to a data table.
        /// </summary>
        /// <param name="lstActivityData"></param>
        /// <returns></returns>
        private DataTable CreateDataTable(List<ContentWorkflowActivityData> lstActivityData)
        {
            //Creating Workflow Activity Data table schema
            DataTable tblActivities = new DataTable("ContentWorkflowActivityDataType");

            //Creating Columns for the table schema
            tblActivities.Columns.Add("activity_id");
            // Each column's type is set by its position right after it is added. Rows below are
            // filled positionally, so this column order must match the argument order in Rows.Add
            // exactly: id, user, user type, escalation user, escalation type, order, definition,
            // name, edit flag, interval.
            tblActivities.Columns[0].DataType = typeof(long);
            tblActivities.Columns.Add("user_id");
            tblActivities.Columns[1].DataType = typeof(long);
            tblActivities.Columns.Add("user_type");
            tblActivities.Columns[2].DataType = typeof(int);
            tblActivities.Columns.Add("escalation_user_id");
            tblActivities.Columns[3].DataType = typeof(long);
            tblActivities.Columns.Add("escalation_user_type");
            tblActivities.Columns[4].DataType = typeof(int);
            tblActivities.Columns.Add("approval_order");
            tblActivities.Columns[5].DataType = typeof(int);
            tblActivities.Columns.Add("definition_id");
            tblActivities.Columns[6].DataType = typeof(long);
            tblActivities.Columns.Add("activity_name");
            tblActivities.Columns[7].DataType = typeof(string);
            tblActivities.Columns.Add("allow_edit");
            tblActivities.Columns[8].DataType = typeof(bool);
            tblActivities.Columns.Add("escalation_time_interval");
            tblActivities.Columns[9].DataType = typeof(int);

            //Populate the table with data from activitydata objects.
            lstActivityData.ForEach(x =>
                tblActivities.Rows.Add(
                    x.Id, x.UserId, x.UserType, x.EscalationObjectId, x.EscalationUserType, x.ApprovalOrder, 
                    x.DefinitionId, x.ActivityName, x.AllowEdit, x.EscalationTimeInterval)
                );

            // An empty list still returns a table with the full schema and no rows.
            return tblActivities;
        }

        /// <summary>
        /// Assigns ids as required to the activity datas in the given list of ContentWorkflowActivityData objects.
        /// </summary>
        /// <param name="lstActivityData"></param>
        /// <returns></returns>
        private List<ContentWorkflowActivityData> AssignIds(List<ContentWorkflowActivityData> lstActivityData)
        {
            // Zero only seeds the in/out parameter. The real value comes back from each procedure
            // call.
            long nextId = 0;
            using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
            {
                cn.Open();
                using (SqlCommand Command = cn.CreateCommand())
                {
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.CommandText = "cms_GetNextTableId";
                    // The table name is passed with a length equal to its own length, so the
                    // parameter fits the name exactly.
                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("tablename", "content_workflow_activity", DbType.String, "content_workflow_activity".Length));
                    // An 8-byte Int64 in/out parameter carries each newly issued id back out.
                    Command.Parameters.Add(SqlDbParameter.SqlInOutParameter("newvalue", nextId, DbType.Int64, 8));

                    // The same command runs once per activity, and the id it returns is written
                    // into that item. Example: three activities mean three procedure calls and
                    // three new ids. An empty list opens the connection but runs nothing.
                    lstActivityData.ForEach(x =>
                    {
                        Command.ExecuteNonQuery();
                        x.Id = (long)Command.Parameters["newvalue"].Value;
                    });

                    // The same list object is returned with its items changed in place.
                    return lstActivityData;
                }
            }
        }

        /// <summary>
        /// Adds a list of new ContentWorkflowActivityData objects to the DB.
        /// </summary>
        /// <param name="lstActivityData"></param>
        /// <returns></returns>
        public List<ContentWorkflowActivityData> Add(List<ContentWorkflowActivityData> lstActivityData)
        {
            try
            {
                // Add gives every activity a new id, replacing any id it already had, before the
                // table is built.
                lstActivityData = AssignIds(lstActivityData);
                DataTable tblWfActivities = CreateDataTable(lstActivityData);

                using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    cn.Open();
                    using (SqlCommand Command = cn.CreateCommand())
                    { 
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.CommandText = SqlProcSave;
                        // The whole list travels as one structured table-valued parameter, so one
                        // save call stores all activities.
                        Command.Parameters.Add("@activities", SqlDbType.Structured).Value = tblWfActivities;
                        Command.ExecuteNonQuery();
                    }
                    cn.Close();
                }

                // The caller gets the list back with the ids assigned above.
                return lstActivityData;
            }
            catch (System.Exception ex)
            {
                LogWriter.WriteError(ex);
                // A bare throw keeps the original exception and stack trace after logging.
                throw;
            } 
        }

        /// <summary>
        /// Updates the existing ContentWorkflowActivityData objects in the DB.
        /// </summary>
        /// <param name="lstActivityData"></param>
        /// <returns></returns>
        public List<ContentWorkflowActivityData> Update(List<ContentWorkflowActivityData> lstActivityData)
        {
            try
            {
                // Update draws new ids only for activities that have none yet, so ids held before
                // the call are kept.
                AssignIds(lstActivityData.FindAll(x => x.Id <= 0));
                // The table holds the full list, covering both the activities that kept their ids
                // and those just given new ones. The save procedure is the same one Add uses.
                DataTable tblWfActivities = CreateDataTable(lstActivityData);
                using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    cn.Open();
                    using (SqlCommand Command = cn.CreateCommand())
                    {
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.CommandText = SqlProcSave;
                        Command.Parameters.Add("@activities", SqlDbType.Structured).Value = tblWfActivities;
                        Command.ExecuteNonQuery();
                    }
                    cn.Close();
                }
                return lstActivityData;
            }
            catch (System.Exception ex)
            {
                LogWriter.WriteError(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes workflow item approvals for a given content / folder from approval_tbl table. 
        /// </summary>
        /// <param name="cfdefData"></param>
        public void DeleteUpdateItemApproval(ContentWorkflowDefinitionData cfdefData)
        {
            string sql = string.Empty;
            long id = 0;
            int language_id = 0;

            // A positive ContentId picks content scope, which filters on content_language.
            // Otherwise the folder id is used, with the approval_language column.
            if (cfdefData.ContentId > 0)
            {
                id = cfdefData.ContentId;
                sql += "delete approval_tbl from approval_tbl where content_id = @id and content_language = @language_id";
            }
            else
            {
                id = cfdefData.FolderId;
                sql += "delete approval_tbl from approval_tbl where folder_id = @id and approval_language = @language_id";
            }

            // The language here comes from the definition itself. UpdateItemApproval instead uses
            // the request's content language.
            language_id = cfdefData.LanguageId;

            try
            {
                using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    cn.Open();
                    using (SqlCommand Command = cn.CreateCommand())
                    { 
                        Command.CommandType = CommandType.Text;
                        Command.CommandText = sql;
                        Command.Parameters.Add(SqlDbParameter.SqlInParameter("id", id, DbType.Int64, 8));
                        Command.Parameters.Add(SqlDbParameter.SqlInParameter("language_id", language_id, DbType.Int32, 4));
                        Command.ExecuteNonQuery();
                    }
                    cn.Close();
                }
            }
            catch (System.Exception ex)
            {
                LogWriter.WriteError(ex);
                throw;
            } 
        }

        /// <summary>
        /// Updates the item content or folder approval records.
        /// </summary>
        /// <param name="activityData"></param>
        /// <param name="cfdefData"></param>
        /// <returns></returns>
        public void UpdateItemApproval(ContentWorkflowActivityData activityData, ContentWorkflowDefinitionData cfdefData)
        {
            string sql = string.Empty;
            string set_usergroup = string.Empty;
            string where = string.Empty;
            string set_taskorder = string.Empty;
            long id = 0;
            long entity_id = 0;

            // The activity's UserId is the assignee id, whether that assignee is a single user or
            // a group.
            entity_id = activityData.UserId;

            if (cfdefData.ContentId > 0)
            {
                id = cfdefData.ContentId;
                where = "content_id = @id";
                // A content language of -1 adds no language filter, so every language row for the
                // id matches. The language parameter is still added below either way.
                if (this.RequestInformation.ContentLanguage != -1)
                {
                    where += " AND content_language=@language_id ";
                }
            }
            else
            {
                id = cfdefData.FolderId;
                where = "folder_id = @id";
                if (this.RequestInformation.ContentLanguage != -1)
                {
                    where += " AND approval_language=@language_id ";
                }
            }

            // A user assignee sets user_id and clears usergroup_id, and a group does the reverse.
            // Example: Group with UserId 7 gives "usergroup_id = 7  , user_id = null".
            switch (activityData.UserType)
            {
                case ContentWorkflowUserType.User:
                    set_usergroup = "user_id = " + entity_id + "  , usergroup_id = null";
                    break;
                case ContentWorkflowUserType.Group:
                    set_usergroup = "usergroup_id = " + entity_id + "  , user_id = null";
                    break;
            }

            //build sql statement
            set_taskorder = "set approval_order = " + activityData.ApprovalOrder;
            // The statement writes approval_order back with its own value and also matches on it,
            // so only the approval_tbl row at that step changes its assignee and last_edit_date.
            // Example: content 100, ApprovalOrder 2, User 15 updates the rows where content_id is
            // 100 and approval_order = 2. The date is formatted for the configured provider.
            sql += "update approval_tbl " + set_taskorder + " ,  " + set_usergroup + " ,  last_edit_date = " + EkFunctions.FormatDate(System.DateTime.UtcNow, this.RequestInformation.ProviderInvariantName.ToString()) +
                                "  where " + where + " and  approval_order = " + activityData.ApprovalOrder;

            try
            {
                using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    cn.Open();
                    using (SqlCommand Command = cn.CreateCommand())
                    { 
                        Command.CommandType = CommandType.Text;
                        Command.CommandText = sql;
                        Command.Parameters.Add(SqlDbParameter.SqlInParameter("id", id, DbType.Int64, 8));
                        Command.Parameters.Add(SqlDbParameter.SqlInParameter("language_id", this.RequestInformation.ContentLanguage, DbType.Int32, 4));
                        Command.ExecuteNonQuery();
                    }
                    cn.Close();
                }

            }
            catch (System.Exception ex)
            {
                LogWriter.WriteError(ex);
                throw;
            } 
        }

        /// <summary>
        /// Deletes the workflow activity with the given activityId.
        /// </summary>
        /// <param name="activityId"></param>
        public void Delete(long activityId)
        {
            try
            {
                using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    cn.Open();
                    using (SqlCommand Command = cn.CreateCommand())
                    {
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.CommandText = SqlProcDelete;
                        // Removes a single activity by id through the delete procedure.
                        Command.Parameters.Add(SqlDbParameter.SqlInParameter("activity_id", activityId, DbType.Int64, 8));
                        Command.ExecuteNonQuery();
                    }
                    cn.Close();
                }
            }
            catch (System.Exception ex)
            {
                LogWriter.WriteError(ex);
                throw;
            } 
        }

        /// <summary>
        /// Gets a list of ContentWorkflowActivityData objects using the given criteria.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<ContentWorkflowActivityData> GetList(ContentWorkflowActivityCriteria criteria)
        {
            List<ContentWorkflowActivityData> lstData = new List<ContentWorkflowActivityData>();
            // The map lets the criteria object turn property-based filters and sorts into real
            // column names.
            Dictionary<ContentWorkflowActivityProperty, string> columnMap = this.GetColumnMap();

            try
            {
                using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    cn.Open();
                    using (SqlCommand Command = cn.CreateCommand())
                    {
                        // The criteria writes the command text and parameters against the
                        // content_workflow_activity table.
                        criteria.PopulateCommand(Command, columnMap, "content_workflow_activity");
                        // CloseConnection closes the connection once the reader is disposed.
                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            //Get data
                            while (reader.Read() == true)
                            {
                                lstData.Add(this.GetDataFromReader(reader));
                            }

                            //Get count
                            reader.NextResult();
                            // The second result set has one row whose first column is the total
                            // match count. It is stored in PagingInfo so callers can page beyond
                            // the rows returned.
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                    cn.Close();
                }
            }
            catch (System.Exception ex)
            {
                LogWriter.WriteError(ex);
                throw;
            } 

            return lstData;
        }

        /// <summary>
        /// Map the columns in the database to their respective named columns.
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        private ContentWorkflowActivityData GetDataFromReader(DbDataReader reader)
        {
            ContentWorkflowActivityData data = new ContentWorkflowActivityData();

            data.Id = EkFunctions.ReadDbLong(reader["activity_id"]);
            data.UserId = EkFunctions.ReadDbLong(reader["user_id"]);
            // The two user type columns are cast straight to the enum, while the other columns go
            // through the EkFunctions read helpers.
            data.UserType = (ContentWorkflowUserType)(reader["user_type"]);
            data.EscalationObjectId = EkFunctions.ReadDbLong(reader["escalation_user_id"]);
            data.EscalationUserType = (ContentWorkflowUserType)(reader["escalation_user_type"]);
            data.DefinitionId = EkFunctions.ReadDbLong(reader["definition_id"]);
            data.ActivityName = EkFunctions.ReadDbString(reader["activity_name"]);
            // Approval order and escalation interval fall back to 0 when the helper cannot read a
            // value.
            data.ApprovalOrder = EkFunctions.ReadIntegerValue(reader["approval_order"], 0);
            data.AllowEdit = EkFunctions.ReadDbBool(reader["allow_edit"]);
            data.EscalationTimeInterval = EkFunctions.ReadIntegerValue(reader["escalation_time_interval"], 0);

            return data;
        }

        /// <summary>
        /// Map DB columns to the properties in ContentWorkflowActivityData object.
        /// </summary>
        /// <returns></returns>
        private Dictionary<ContentWorkflowActivityProperty, string> GetColumnMap()
        {
            // A new dictionary is built on every call. EscalationUserId maps to
            // escalation_user_id, the column GetDataFromReader stores in EscalationObjectId.
            return new Dictionary<ContentWorkflowActivityProperty, string>
            {
                { ContentWorkflowActivityProperty.Id, "activity_id" },
                { ContentWorkflowActivityProperty.UserId, "user_id" }, 
                { ContentWorkflowActivityProperty.UserType, "user_type" },
                { ContentWorkflowActivityProperty.EscalationUserId, "escalation_user_id" },
                { ContentWorkflowActivityProperty.EscalationUserType, "escalation_user_type" }, 
                { ContentWorkflowActivityProperty.DefinitionId, "definition_id" }, 
                { ContentWorkflowActivityProperty.ActivityName, "activity_name" },
                { ContentWorkflowActivityProperty.ApprovalOrder, "approval_order" },
                { ContentWorkflowActivityProperty.AllowEdit, "allow_edit" },
                { ContentWorkflowActivityProperty.EscalationTimeInterval, "escalation_time_interval" }
            };
        }
        #endregion
    }
}
