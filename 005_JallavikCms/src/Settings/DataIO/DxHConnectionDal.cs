/*
 * Reads, creates, updates and deletes connection records in SQL Server. Each call opens its own
 * SqlConnection just before executing, and using blocks dispose it. GetList lets the criteria
 * object build the query from a column map. It reads connection rows from the first result set and
 * a total count from the second. Add and Update both route through AddUpdate, which calls a single
 * stored procedure and sends the supported id list as a serialized Xml parameter. AddUpdate then
 * writes the returned id and any missing timestamps back onto the object it was given.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;
using System.Data.Common;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Settings.DxH;
using Newtonsoft.Json;

namespace Jallavik.Cms.Settings.DataIO
{
    public class DxHConnectionDal : BaseBusinessDal
    {
        /// <summary>
        /// Being private, this constructor can only run from inside the class, so outside code must
        /// supply the request information whose connection string every method uses.
        /// </summary>
        private DxHConnectionDal() : base(null)
        {

        }

        public DxHConnectionDal(EkRequestInformation requestInformation) : base(requestInformation)
        {

        }

        public List<DxHConnectionData> GetList(DxHConnectionCriteria criteria)
        {
            var retList = new List<DxHConnectionData>();
            var responseColumnMap = this.GetColumnMap();

            try
            {
                using (var dbConn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (var dbCmd = dbConn.CreateCommand())
                    {
                        // The criteria fills in the command text and parameters from the column
                        // map and table name, so it must run before execution. It also carries the
                        // PagingInfo that receives the total below.
                        criteria.PopulateCommand(dbCmd, responseColumnMap, "DxHConnection");
                        dbConn.Open();

                        // CloseConnection makes disposing the reader close the connection as well.
                        using (var reader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                retList.Add(this.GetDataFromReader(reader));
                            }

                            // The second result set is expected to hold one row whose first column
                            // is the total match count. For example, 10 rows returned out of 120
                            // matches sets TotalRecords to 120. If that set has no row, GetInt32
                            // throws.
                            reader.NextResult();
                            reader.Read(); // Read because results are only 1 record
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                // A bare throw rethrows with the original stack trace, so callers see exactly the
                // exception from the database code.
                throw;
            }
            return retList;
        }

        /// <summary>
        /// Deletes the connection with the given id
        /// </summary>
        public void Delete(long id)
        {
            using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandText = "cms_DeleteDxHConnection";
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@id", id, DbType.Int64, 8));
                    conn.Open();
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Adds the connection
        /// </summary>
        public DxHConnectionData Add(DxHConnectionData dxhConnectionData)
        {
            return AddUpdate(dxhConnectionData);
        }


        /// <summary>
        /// Updates the connection
        /// </summary>
        public DxHConnectionData Update(DxHConnectionData dxhConnectionData)
        {
            return AddUpdate(dxhConnectionData);
        }

        private DxHConnectionData GetDataFromReader(DbDataReader reader)
        {
            // A NULL list column reaches Deserialize as an empty string, because DBNull converts
            // to String.Empty through ToString.
            var retData = new DxHConnectionData
            {
                Id = EkFunctions.ReadDbLong(reader["Id"]),
                AdapterName = EkFunctions.ReadDbString(reader["AdapterName"]),
                ConnectionName = EkFunctions.ReadDbString(reader["ConnectionName"]),
                EndPoint = EkFunctions.ReadDbString(reader["EndPoint"]),
                CreateDate = EkFunctions.ReadDbDate(reader["CreateDate"]),
                ModifiedDate = EkFunctions.ReadDbDate(reader["ModifiedDate"]),
                SupportedObjectDefinitionIdList = this.Deserialize<List<string>>(reader["SupportedObjectDefinitionIdList"].ToString())
            };

            return retData;
        }

        /// <summary>
        /// A fresh map is built on every call and handed to PopulateCommand. Each entry pairs a
        /// criteria property with the column name it stands for.
        /// </summary>
        private Dictionary<DxHConnectionProperty, string> GetColumnMap()
        {
            return new Dictionary<DxHConnectionProperty, string>
            {
                {DxHConnectionProperty.Id, "Id"},
                {DxHConnectionProperty.AdapterName, "AdapterName"},
                {DxHConnectionProperty.ConnectionName, "ConnectionName"},
                {DxHConnectionProperty.EndPoint, "EndPoint"},
                {DxHConnectionProperty.CreateDate, "CreateDate"},
                {DxHConnectionProperty.ModifiedDate, "ModifiedDate"},
                {DxHConnectionProperty.SupportedObjectDefinitionIdList, "SupportedObjectDefinitionIdList"}
            };
        }

        private DxHConnectionData AddUpdate(DxHConnectionData dxhConnectionData)
        {
            using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    var serializedlist = this.Serialize(dxhConnectionData.SupportedObjectDefinitionIdList);
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "cms_AddUpdateDxHConnection";
                    // @id is in-out: the caller's id goes in, and the value the procedure leaves
                    // in it is read back after execution.
                    command.Parameters.Add(SqlDbParameter.SqlInOutParameter("@id", dxhConnectionData.Id, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@adapterName", dxhConnectionData.AdapterName, DbType.String, 50));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@connectionName", dxhConnectionData.ConnectionName, DbType.String, 50));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@endPoint", dxhConnectionData.EndPoint, DbType.String, 500));
                    // The serialized list is bound as Xml with no practical size limit.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@supportedObjectDefinitionIdList", serializedlist, DbType.Xml, int.MaxValue));
                    connection.Open();
                    command.ExecuteNonQuery();
                    // This test sees the id as it was before the call, so it must stay ahead of
                    // the line that overwrites Id. For example, a new object with Id 0 and a
                    // default CreateDate gets CreateDate set to UtcNow, while an update with Id 42
                    // leaves CreateDate as it was.
                    if (dxhConnectionData.Id <= 0 && dxhConnectionData.CreateDate == DateTime.MinValue)
                    {
                        dxhConnectionData.CreateDate = DateTime.UtcNow;
                    }

                    dxhConnectionData.Id = Convert.ToInt64(command.Parameters["@Id"].Value);
                    // ModifiedDate is filled only when unset, so an object that already carries
                    // one keeps it after an update. Both timestamps are set locally in UTC and are
                    // not read back from the database.
                    if (dxhConnectionData.ModifiedDate == DateTime.MinValue)
                    {
                        dxhConnectionData.ModifiedDate = DateTime.UtcNow;
                    }
                }
            }
            return dxhConnectionData;
        }

    }
}
