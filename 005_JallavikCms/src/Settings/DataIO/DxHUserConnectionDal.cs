/*
 * Reads, inserts, updates and deletes records that tie a visitor id to a named connector,
 * connection, connector object and external user key. Reads query a view through a criteria object
 * that adds filtering, sorting and paging, while writes call stored procedures with named
 * parameters. Each method opens and disposes its own SQL Server connection from the request's
 * connection string, so calls share only the request information given at construction. GetList
 * uses GetColumnMap to turn criteria properties into view columns and GetFromReader to turn each
 * row into a data object.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.DxH;
using Jallavik.Cms;
using System.Data.SqlClient;

namespace Jallavik.Cms.Settings.DataIO
{
    public class DxHUserConnectionDal : BaseBusinessDal
    {
        /// <summary>
        /// Stored procedure names and the view name, exposed as read-only properties so each
        /// command and the criteria builder use the same strings.
        /// </summary>
        public string PROCCreate { get { return "dxh_UserConnections_Create"; } }

        public string PROCUpdate { get { return "dxh_UserConnections_Update"; } }

        public string PROCDelete { get { return "dxh_UserConnections_Delete"; } }

        public string VIEW { get { return "DxH_User_Connectors"; } }

        private DxHUserConnectionDal()
            : base(null)
        {
        }

        public DxHUserConnectionDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #region Get methods

        /// <summary>
        /// Expects two result sets from the command: the current page of rows, then one row whose
        /// first column is the total match count. For example, a page of 10 rows out of 57 matches
        /// returns 10 items and sets criteria.PagingInfo.TotalRecords to 57, so callers read paging
        /// totals from the criteria they passed in.
        /// </summary>
        public List<DxHUserConnectionData> GetList(Criteria<DxHUserConnectionProperty> criteria)
        {
            List<DxHUserConnectionData> retValue = new List<DxHUserConnectionData>();
            Dictionary<DxHUserConnectionProperty, string> columnMap = GetColumnMap();

            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = conn.CreateCommand())
                    {
                        // populate the command object with filtering, sorting, paging
                        criteria.PopulateCommand(command, columnMap, this.VIEW);

                        conn.Open();
                        // CloseConnection makes disposing the reader also close the connection
                        // opened just above.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                retValue.Add(this.GetFromReader(reader));
                            }
                            // If the second result set is missing or has no row, Read returns
                            // false and GetInt32 throws, which the catch below wraps like any
                            // other failure.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Every exception, including one from the count read, is wrapped in an
                // ApplicationException carrying the message key with the original as inner
                // exception and handed to EkException.ThrowException.
                EkException.ThrowException(new ApplicationException("Errors.ErrorRetrieving", ex));
            }

            return retValue;
        }

        #endregion

        #region Delete methods

        /// <summary>
        /// Removes one record by its id through the delete procedure; any failure is logged and
        /// rethrown with its original stack trace.
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = conn.CreateCommand())
                    {
                        command.CommandText = this.PROCDelete;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("id", id, DbType.Int64, 8));
                        conn.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion

        #region Insert methods

        /// <summary>
        /// Inserts a record and writes the new key back into data.Id, so the same object can be
        /// passed to Update or Delete afterwards.
        /// </summary>
        public void Add(DxHUserConnectionData data)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = conn.CreateCommand())
                    {
                        command.CommandText = this.PROCCreate;
                        command.CommandType = CommandType.StoredProcedure;

                        // The id goes in as 0 and comes back set by the procedure; the cast to
                        // long below throws if the procedure leaves it null, and that error is
                        // logged and rethrown.
                        command.Parameters.Add(SqlDbParameter.SqlInOutParameter("id", 0, DbType.Int64, 8));
                        // Parameter sizes here, 100 or 200, must match those used in Update so
                        // both procedures receive strings of the same length.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("visitor_id", data.VisitorId, DbType.String, 100));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("connector_name", data.ConnectorName, DbType.String, 200));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("connection_name", data.ConnectionName, DbType.String, 200));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("connector_object_name", data.ConnectorObjectName, DbType.String, 100));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("connector_userkey", data.ExternalUserKey, DbType.String, 100)); 
                        
                        conn.Open();
                        command.ExecuteNonQuery();
                        data.Id = (long)command.Parameters["id"].Value;

                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

        }

        #endregion

        #region Update methods

        /// <summary>
        /// Finds the row by data.Id, sent as a plain input, and overwrites the other five fields
        /// with the object's values; failures are logged and rethrown.
        /// </summary>
        public void Update(DxHUserConnectionData data)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = conn.CreateCommand())
                    {
                        command.CommandText = this.PROCUpdate;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("id", data.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("visitor_id", data.VisitorId, DbType.String, 100));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("connector_name", data.ConnectorName, DbType.String, 200));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("connection_name", data.ConnectionName, DbType.String, 200));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("connector_object_name", data.ConnectorObjectName, DbType.String, 100));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("connector_userkey", data.ExternalUserKey, DbType.String, 100)); 
                        

                        conn.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Maps the current reader row by column name using the EkFunctions readers; the column
        /// names must stay in step with GetColumnMap and the view.
        /// </summary>
        private DxHUserConnectionData GetFromReader(IDataReader reader)
        {
            return new DxHUserConnectionData()
            {
                Id = EkFunctions.ReadDbLong(reader["id"]),
                VisitorId = EkFunctions.ReadDbString(reader["visitor_id"]),
                ConnectionName = EkFunctions.ReadDbString(reader["connection_name"]),
                ConnectorName = EkFunctions.ReadDbString(reader["connector_name"]),
                ConnectorObjectName = EkFunctions.ReadDbString(reader["connector_object_name"]),
                ExternalUserKey = EkFunctions.ReadDbString(reader["connector_userkey"])
            };
        }

        /// <summary>
        /// Builds a new map on each call from each filterable or sortable property to its view
        /// column, used only by GetList when the criteria writes the query.
        /// </summary>
        private Dictionary<DxHUserConnectionProperty, string> GetColumnMap()
        {
            return new Dictionary<DxHUserConnectionProperty, string>()
            {
                {DxHUserConnectionProperty.Id, "id"},
                {DxHUserConnectionProperty.VisitorId, "visitor_id"},
                {DxHUserConnectionProperty.ConnectorName, "connector_name"},
                {DxHUserConnectionProperty.ConnectionName, "connection_name"},
                {DxHUserConnectionProperty.ConnectorObjectName, "connector_object_name"},
                {DxHUserConnectionProperty.ExternalUserKey, "connector_userkey"}               
            };
        }


        #endregion
    }
}
