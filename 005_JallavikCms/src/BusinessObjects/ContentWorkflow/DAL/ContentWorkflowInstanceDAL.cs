/*
 * Reads and writes content workflow instance rows, opening a new SqlConnection from
 * RequestInformation.ConnectionString on each call. Add, Update and Delete call stored procedures.
 * Add and Update send the same eleven fields, but Add passes the internal ID as an in/out
 * parameter and copies the value the procedure returns back into the data object. GetList lets the
 * criteria build its own command against the content_workflow_instance table using a
 * property-to-column map, turns each row of the first result set into a data object, and stores
 * the count from the second result set in the criteria's paging info. Each method logs any
 * exception through its LogWriter and rethrows it with its original stack trace.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts.Common;
using Jallavik.Cms.Contracts.ContentWorkflow;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.BusinessObjects.ContentWorkflow.DAL
{
    public class ContentWorkflowInstanceDAL : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        #region Stored Procedures
        private const string SqlProcAdd = "cms_ContentWorkflowInstanceAdd";
        private const string SqlProcUpdate = "cms_ContentWorkflowInstanceUpdate";
        private const string SqlProcDelete = "cms_ContentWorkflowInstanceDelete";
        private const string SqlProcGetList = "cms_ContentWorkflowInstanceGetList";
        #endregion

        #region Private Members

        private string _connectionstring = string.Empty;

        /// <summary>
        /// One writer per DAL instance, used to record exceptions before they are rethrown.
        /// </summary>
        LogWriter LogWriter = new LogWriter();
        #endregion

        #region Constructors

        /// <summary>
        /// Private and passes null request information, so outside code must use the public
        /// constructor.
        /// </summary>
        private ContentWorkflowInstanceDAL() : base(null) { }

        public ContentWorkflowInstanceDAL(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }
        #endregion

        #region Interface implementation

        public ContentWorkflowInstanceData Add(ContentWorkflowInstanceData instanceData)
        {
            try
            {
                // Each call opens and disposes its own connection, and the using block closes it
                // even when the command throws.
                using (SqlConnection Connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    Connection.Open();
                    using (SqlCommand cmd = Connection.CreateCommand())
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandText = ContentWorkflowInstanceDAL.SqlProcAdd;

                        // In/out, so the stored procedure can return the internal ID it assigns;
                        // the value sent in is the object's current Id.
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInOutParameter("instance_internal_id", instanceData.Id, DbType.Int64, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("definition_id", instanceData.DefinitionId, DbType.Int64, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("approver_id", instanceData.ApproverId, DbType.Int64, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("content_id", instanceData.ContentId, DbType.Int64, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("instance_id", instanceData.InstanceId, DbType.Guid, 16));
                        // Each string size comes from the value's Length, so a null Status,
                        // CurrentState or PreviousState throws NullReferenceException before the
                        // command runs.
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("status", instanceData.Status, DbType.String, instanceData.Status.Length));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("current_state", instanceData.CurrentState, DbType.String, instanceData.CurrentState.Length));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("previous_state", instanceData.PreviousState, DbType.String, instanceData.PreviousState.Length));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("date_started", instanceData.DateStarted, DbType.DateTime, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("date_modified", instanceData.DateModified, DbType.DateTime, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("isescalated", instanceData.IsEscalated, DbType.Boolean, 1));
                        cmd.ExecuteNonQuery();
                        // The output value is unboxed straight to long, so a DBNull output would
                        // throw InvalidCastException here.
                        instanceData.Id = (long)cmd.Parameters["instance_internal_id"].Value;
                    }
                    Connection.Close();
                }
                return instanceData;
            }
            catch (Exception ex)
            {
                LogWriter.WriteError(ex);
                throw;
            }
        }

        public ContentWorkflowInstanceData Update(ContentWorkflowInstanceData instanceData)
        {
            try
            {
                using (SqlConnection Connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    Connection.Open();
                    using (SqlCommand cmd = Connection.CreateCommand())
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandText = ContentWorkflowInstanceDAL.SqlProcUpdate;

                        // Input only here: the internal ID selects the row and is not read back,
                        // and the same object is returned unchanged.
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("instance_internal_id", instanceData.Id, DbType.Int64, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("definition_id", instanceData.DefinitionId, DbType.Int64, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("approver_id", instanceData.ApproverId, DbType.Int64, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("content_id", instanceData.ContentId, DbType.Int64, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("instance_id", instanceData.InstanceId, DbType.Guid, 16));
                        // Same Length-based sizes as in Add, so these strings must not be null.
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("status", instanceData.Status, DbType.String, instanceData.Status.Length));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("current_state", instanceData.CurrentState, DbType.String, instanceData.CurrentState.Length));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("previous_state", instanceData.PreviousState, DbType.String, instanceData.PreviousState.Length));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("date_started", instanceData.DateStarted, DbType.DateTime, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("date_modified", instanceData.DateModified, DbType.DateTime, 8));
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("isescalated", instanceData.IsEscalated, DbType.Boolean, 1));
                        cmd.ExecuteNonQuery();
                    }
                    Connection.Close();
                }
                return instanceData;
            }
            catch (Exception ex)
            {
                LogWriter.WriteError(ex);
                throw;
            }
        }

        public void Delete(long Id)
        {
            try
            {
                using (SqlConnection Connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    Connection.Open();
                    using (SqlCommand cmd = Connection.CreateCommand())
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandText = ContentWorkflowInstanceDAL.SqlProcDelete;

                        // Only the internal ID is sent; the rest of the instance is not needed for
                        // the delete.
                        cmd.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("instance_internal_id", Id, DbType.Int64, 8));
                        cmd.ExecuteNonQuery();
                    }
                    Connection.Close();
                }
            }
            catch (Exception ex)
            {
                LogWriter.WriteError(ex);
                throw;
            }
        }

        public List<ContentWorkflowInstanceData> GetList(ContentWorkflowInstanceCriteria criteria)
        {
            List<ContentWorkflowInstanceData> results = new List<ContentWorkflowInstanceData>();
            // A new map on each call, giving the column names the criteria uses when it builds its
            // command.
            Dictionary<ContentWorkflowInstanceProperty, string> columnMap = GetColumnMap();
            try
            {
                using (SqlConnection Connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    Connection.Open();
                    using (DbCommand cmd = Connection.CreateCommand())
                    {
                        // The criteria sets the command text and parameters itself for the
                        // content_workflow_instance table; none of this class's stored procedure
                        // names is used here.
                        criteria.PopulateCommand(cmd, columnMap, "content_workflow_instance");
                        // CloseConnection makes disposing the reader close the connection. The
                        // later Close call on the already closed SqlConnection does nothing.
                        using (DbDataReader reader =
                            cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // The first result set holds the matching rows, one data object per
                            // row.
                            while (reader.Read())
                            {
                                results.Add(GetDataFromReader(reader));
                            }
                            // The second result set must hold a row whose first column is the
                            // total count. If it is missing, Read returns false and GetInt32
                            // throws. The criteria's PagingInfo must not be null.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                    Connection.Close();
                }
            }
            catch (Exception ex)
            {
                LogWriter.WriteError(ex);
                throw;
            }
            return results;
        }
        #endregion

        #region Helper Methods
        /// <summary>
        /// Maps one reader row to a new object, using the same column names as GetColumnMap.
        /// instance_id is cast directly, so a DBNull there throws InvalidCastException; the other
        /// columns go through the EkFunctions read helpers.
        /// </summary>
        private ContentWorkflowInstanceData GetDataFromReader(DbDataReader reader)
        {
            ContentWorkflowInstanceData result = new ContentWorkflowInstanceData();
            result.Id = Jallavik.Cms.Common.EkFunctions.ReadDbLong(reader["instance_internal_id"]);
            result.DefinitionId = Jallavik.Cms.Common.EkFunctions.ReadDbLong(reader["definition_id"]);
            result.ContentId = Jallavik.Cms.Common.EkFunctions.ReadDbLong(reader["content_id"]);
            result.ApproverId = Jallavik.Cms.Common.EkFunctions.ReadDbLong(reader["approver_id"]);
            result.InstanceId = (Guid)(reader["instance_id"]);
            result.Status = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader["status"]);
            result.CurrentState = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader["current_state"]);
            result.PreviousState = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader["previous_state"]);
            result.DateStarted = Jallavik.Cms.Common.EkFunctions.ReadDbDate(reader["date_started"]);
            result.DateModified = Jallavik.Cms.Common.EkFunctions.ReadDbDate(reader["date_modified"]);
            result.IsEscalated = Jallavik.Cms.Common.EkFunctions.ReadDbBool(reader["isescalated"]);
            return result;
        }

        /// <summary>
        /// Property-to-column pairs for all eleven instance fields. Each name matches the
        /// parameters and reader columns used above.
        /// </summary>
        private Dictionary<ContentWorkflowInstanceProperty, string> GetColumnMap()
        {
            // This map exists since upper cased properties may not exist as column names.
            return new Dictionary<ContentWorkflowInstanceProperty, string>
            {
                {ContentWorkflowInstanceProperty.Id, "instance_internal_id"},
                {ContentWorkflowInstanceProperty.Status, "status"},
                {ContentWorkflowInstanceProperty.DefinitionId, "definition_id"},
                {ContentWorkflowInstanceProperty.ContentId, "content_id"},
                {ContentWorkflowInstanceProperty.ApproverId, "approver_id"},
                {ContentWorkflowInstanceProperty.InstanceId, "instance_id"}, 
                {ContentWorkflowInstanceProperty.CurrentState, "current_state"}, 
                {ContentWorkflowInstanceProperty.PreviousState, "previous_state"}, 
                {ContentWorkflowInstanceProperty.DateModified, "date_modified"}, 
                {ContentWorkflowInstanceProperty.DateStarted, "date_started"}, 
                {ContentWorkflowInstanceProperty.IsEscalated, "isescalated"}
            };
        }
        #endregion
    }
}
