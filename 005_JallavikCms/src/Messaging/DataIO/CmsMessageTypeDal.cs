/*
 * Stores, deletes and lists CMS message types in SQL Server. Save and Delete run stored procedures
 * over a connection that each call opens and disposes, and Save writes the id returned by the
 * database back onto the object. GetList lets a CmsMessageTypeCriteria build the query against
 * CmsMessageType with GetColumnMap, maps each row through the static GetMessageTypeFromReader, and
 * stores the total count from a second result set in the criteria's paging info. Errors are logged
 * with EkException.LogException and rethrown.
 */
#region Namespaces
#region Using Directives

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

#endregion Using Directives

#endregion Namespaces

namespace Jallavik.Cms.Messaging.DataIO
{
    #region CmsMessageTypeDal : Jallavik.Cms.DataIO.BaseBusinessDal

    internal class CmsMessageTypeDal : BaseBusinessDal
    {
        #region Procedures

        /// <summary>
        /// There is one save procedure and one delete procedure. Listing uses a criteria-built
        /// query instead.
        /// </summary>
        private const string Proc_SaveMessageType = "cms_SaveCmsMessageType";
        private const string Proc_DeleteMessage = "cms_DeleteCmsMessageType";

        #endregion Procedures

        #region Constructors

        /// <summary>
        /// Constructs an instance of the CmsMessage Type Data Access Layer
        /// </summary>
        /// <param name="requestInformation"></param>
        public CmsMessageTypeDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion Constructors

        #region Public Methods

        #region Save

        /// <summary>
        /// Saves a message type
        /// </summary>
        /// <param name="messageType">Message type to save, find using id member of the object</param>
        public void Save(CmsMessageTypeData messageType)
        {
            // messageTypeId goes in and comes back out. The procedure's result is cast to long and
            // assigned to messageType.Id, so a DBNull result would throw InvalidCastException,
            // which is logged and rethrown.
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                using (SqlCommand comm = conn.CreateCommand())
                {
                    comm.CommandText = Proc_SaveMessageType;
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.Parameters.Add(SqlDbParameter.SqlInOutParameter("messageTypeId", messageType.Id, DbType.Int64, 8));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("scope", messageType.Scope, DbType.String, 50));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("name", messageType.Name, DbType.String, 100));

                    conn.Open();
                    comm.ExecuteNonQuery();

                    messageType.Id = (long)comm.Parameters["messageTypeId"].Value;
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion Save

        #region Delete

        /// <summary>
        /// Deletes a message type
        /// </summary>
        /// <param name="id">Id of the message type to delete</param>
        public void Delete(long id)
        {
            // Only SqlException is logged here. Any other exception reaches the caller without
            // being logged.
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                using (SqlCommand comm = conn.CreateCommand())
                {
                    comm.CommandText = Proc_DeleteMessage;
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageTypeId", id, DbType.Int64, 8));

                    conn.Open();
                    comm.ExecuteNonQuery();
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion Delete

        #region GetList

        /// <summary>
        /// Retrieves list of message types that meet the assigned criteria
        /// </summary>
        /// <param name="criteria">Criteria by which to filter message types</param>
        /// <returns>List of <see cref="CmsMessageTypeData"/></returns>
        public List<CmsMessageTypeData> GetList(CmsMessageTypeCriteria criteria)
        {
            // The criteria fills in the command for the CmsMessageType source with this class's
            // column map, and the connection closes when the reader is disposed.
            List<CmsMessageTypeData> emailMessageTypes = new List<CmsMessageTypeData>();

            Dictionary<CmsMessageTypeProperty, string> ColumnMap = GetColumnMap();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                using (SqlCommand comm = conn.CreateCommand())
                {
                    // Obtains pagination
                    criteria.PopulateCommand(comm, ColumnMap, "CmsMessageType");

                    conn.Open();
                    // the command returns two result sets: the message types, then the total record count
                    using (System.Data.Common.DbDataReader reader = comm.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            emailMessageTypes.Add(GetMessageTypeFromReader(reader));
                        }

                        // The second result set must exist and contain one row with an int total
                        // in column 0, or the reads below throw.
                        reader.NextResult();
                        reader.Read();
                        // number 0 is the SQL generated parameter for returning count of available records
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return emailMessageTypes;
        }

        /// <summary>
        /// Static and internal, so other classes can map a row without creating a DAL. The reader
        /// must already be on a row that has MessageTypeId, Scope and Name columns.
        /// </summary>
        internal static CmsMessageTypeData GetMessageTypeFromReader(System.Data.Common.DbDataReader reader)
        {
            return new CmsMessageTypeData
            {
                Id = EkFunctions.ReadDbLong(reader["MessageTypeId"]),
                Scope = EkFunctions.ReadDbString(reader["Scope"]),
                Name = EkFunctions.ReadDbString(reader["Name"])
            };
        }
        /// <summary>
        /// Maps criteria <see cref="CmsMessageTypeProperty"/> to native SQL columns
        /// </summary>
        /// <returns></returns>
        private Dictionary<CmsMessageTypeProperty, string> GetColumnMap()
        {
            // Maps each filterable CmsMessageTypeProperty to its column in CmsMessageType. A
            // property left out of this map cannot be used by the criteria.
            return new Dictionary<CmsMessageTypeProperty, string>
                {
                    { CmsMessageTypeProperty.Id, "MessageTypeId" },
                    { CmsMessageTypeProperty.Scope, "Scope" },
                    { CmsMessageTypeProperty.Name, "Name" }
                };
        }

        #endregion Get List

        #endregion Public Methods
    }

    #endregion CmsMessageTypeDal
}
