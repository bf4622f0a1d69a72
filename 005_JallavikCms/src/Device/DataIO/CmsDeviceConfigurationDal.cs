/*
 * Reads and writes device configurations and their model names through SQL Server stored
 * procedures and one parameterized query. Every method opens its own SqlConnection from the
 * request's connection string and disposes it before returning. Save writes the configuration row
 * first, which yields the Id used by each model row. It then saves the models one at a time and,
 * for a configuration that already existed, passes the full kept-model list so that other models
 * can be removed. GetList reads one page of configurations together with a total count, and loads
 * the model names for each row with a separate query.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

using Jallavik.Cms.Common;
using Jallavik.Cms.Device;

namespace Jallavik.Cms.Device.DataIO
{
    /// <summary>
    /// Most methods log a failure through EkException.LogException and rethrow it with a bare
    /// throw, which keeps the original stack trace. GetDeviceTemplate has no catch block, so its
    /// failures propagate without being logged.
    /// </summary>
    class CmsDeviceConfigurationDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        private const string Proc_SaveDeviceConfiguration = "cms_SaveCmsDeviceConfiguration";
        private const string Proc_DeleteDeviceConfiguration = "cms_DeleteCmsDeviceConfiguration";
        private const string Proc_SaveDeviceModel = "cms_SaveCmsDeviceModel";
        private const string Proc_UpdateDeviceModels = "cms_UpdateDeviceModels";

        public CmsDeviceConfigurationDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Returns the configuration's Id and also writes it back into the passed object, so a new
        /// record leaves the object holding its assigned Id.
        /// </summary>
        public long Save(CmsDeviceConfigurationData deviceConfiguration)
        {
            string innerDeviceModels = string.Empty;
            bool existingDevice = true;
            // Recorded before the save because the procedure overwrites Id. An Id of 0 means the
            // record is new, and a new record has no earlier models to prune.
            if (deviceConfiguration.Id == 0)
                existingDevice = false;

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = Proc_SaveDeviceConfiguration;
                        cmd.CommandType = CommandType.StoredProcedure;
                        // An in/out parameter: it sends the current Id (0 for a new record) and,
                        // after execution, holds the Id the procedure kept or assigned.
                        cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("deviceConfigurationId", deviceConfiguration.Id, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("name", deviceConfiguration.Name, DbType.String, 100));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("width", deviceConfiguration.Width, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("height", deviceConfiguration.Height, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("devicetype", deviceConfiguration.DeviceType, DbType.Int16, 2));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("displayfor", deviceConfiguration.DisplayFor, DbType.Int16, 2));
                        // deviceOrder is added only when Order has a value. Otherwise the
                        // parameter is left out entirely and the procedure's own default applies.
                        if (deviceConfiguration.Order.HasValue) cmd.Parameters.Add(SqlDbParameter.SqlInParameter("deviceOrder", deviceConfiguration.Order, DbType.Int32, 4));
                        conn.Open();
                        cmd.ExecuteNonQuery();
                        // The cast to long expects the output to come back as a non-null 64-bit
                        // integer. A DBNull value would throw InvalidCastException here.
                        deviceConfiguration.Id = (long)cmd.Parameters["deviceConfigurationId"].Value;
                    }
                }

                // Models are written only after the configuration has a positive Id and only when
                // the list has at least one entry. With a null or empty list, neither saving nor
                // pruning runs, so stored models are left as they were.
                if ((deviceConfiguration.Id > 0) && (deviceConfiguration.Models != null && deviceConfiguration.Models.Count > 0))
                {
                    foreach (string model in deviceConfiguration.Models)
                    {
                        // Builds the list of kept models; for models "A" and "B" it becomes "A,B,"
                        // and the trailing comma is trimmed before use.
                        innerDeviceModels = innerDeviceModels + model + ",";
                        // Each model is saved with its own connection and command, so the
                        // procedure runs once per model.
                        using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                        {
                            using (SqlCommand cmd = conn.CreateCommand())
                            {
                                cmd.CommandText = Proc_SaveDeviceModel;
                                cmd.CommandType = CommandType.StoredProcedure;
                                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("deviceConfigurationId", deviceConfiguration.Id, DbType.Int64, 8));
                                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("model", model, DbType.String, 100));
                                conn.Open();
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                    //once you have created all new models delete the orphan models
                    if (existingDevice)
                       DeleteOrphanModels(innerDeviceModels.TrimEnd(','), deviceConfiguration.Id);
                }
            }
            catch (Exception exp)
            {
                Jallavik.Cms.EkException.LogException(exp);
                throw;
            }
            return deviceConfiguration.Id;
        }

        public void Delete(long id)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.Connection = conn;
                        cmd.CommandText = Proc_DeleteDeviceConfiguration;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("deviceConfigurationId", id, DbType.Int64, 8));
                        conn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException exp)
            {
                Jallavik.Cms.EkException.LogException(exp);
                throw;
            }
        }

        public List<CmsDeviceConfigurationData> GetList(Criteria<CmsDeviceConfigurationProperty> criteria)
        {
            List<CmsDeviceConfigurationData> list = new List<CmsDeviceConfigurationData>();
            Dictionary<CmsDeviceConfigurationProperty, string> columnMap = this.GetColumnMap();
            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // The criteria object fills in the command, using columnMap to turn
                        // property names into the column names of the "CmsDeviceConfiguration"
                        // table.
                        criteria.PopulateCommand(cmd, columnMap, "CmsDeviceConfiguration");
                        conn.Open();
                        // CommandBehavior.CloseConnection closes the connection when the reader is
                        // disposed.
                        using (System.Data.Common.DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // Each row triggers GetDeviceModels, which opens a second
                                // connection while this reader is still open, so a page of N rows
                                // runs N extra queries.
                                list.Add(this.GetDeviceConfigurationFromReader(reader));
                            }

                            // The command is expected to return a second result set with one row
                            // whose first column is the total record count. That count is stored
                            // on criteria.PagingInfo so callers can page.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception exp)
            {
                Jallavik.Cms.EkException.LogException(exp);
                throw;
            }
            return list;
        }
        public string GetDeviceTemplate(string modelName, string modelOs, string deviceType, string url, long breakpoint)
        {
            string phtmlName = string.Empty;
            // Convert.ToInt32 turns null into 0 and throws on non-numeric text. The value is sent
            // as TinyInt, so it must fall within 0 to 255.
            int currentDeviceType = Convert.ToInt32(deviceType);

            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandText = "cms_DeviceTemplateSelect";

                    cmd.Parameters.Clear();

                    cmd.Parameters.Add("@modelName", SqlDbType.NVarChar).Value = modelName;
                    cmd.Parameters.Add("@modelOs", SqlDbType.NVarChar).Value = modelOs;
                    cmd.Parameters.Add("@deviceType", SqlDbType.TinyInt).Value = currentDeviceType;
                    cmd.Parameters.Add("@templateName", SqlDbType.NVarChar).Value = url;
                    cmd.Parameters.Add("@breakpointId", SqlDbType.BigInt).Value = breakpoint;
                    // The output parameter holds at most 255 characters of template name.
                    cmd.Parameters.Add("@deviceTemplate", SqlDbType.NVarChar, 255).Direction = ParameterDirection.Output;
                    conn.Open();
                    cmd.ExecuteNonQuery();

                    // A DBNull output becomes an empty string through Convert.ToString, so a
                    // caller gets "" when no template is found rather than null.
                    phtmlName = Convert.ToString(cmd.Parameters["@deviceTemplate"].Value);
                }
            }
            return phtmlName;
        }

        private CmsDeviceConfigurationData GetDeviceConfigurationFromReader(System.Data.Common.DbDataReader reader)
        {
            CmsDeviceConfigurationData deviceConfigurationRet = new CmsDeviceConfigurationData();

            // These column names must match the ones in GetColumnMap and the procedure's result
            // set.
            deviceConfigurationRet.Id = EkFunctions.ReadDbLong(reader["DeviceConfigurationId"]);
            deviceConfigurationRet.Name = EkFunctions.ReadDbString(reader["Name"]);
            // The second argument to ReadIntegerValue is 200 for Width, 500 for Height and 0 for
            // the other integer columns.
            deviceConfigurationRet.Width = EkFunctions.ReadIntegerValue(reader["Width"], 200);
            deviceConfigurationRet.Order = EkFunctions.ReadIntegerValue(reader["DeviceOrder"], 0);
            deviceConfigurationRet.Height = EkFunctions.ReadIntegerValue(reader["Height"], 500);

            deviceConfigurationRet.DisplayFor = EkFunctions.ReadIntegerValue(reader["DisplayFor"], 0);
            deviceConfigurationRet.DeviceType = EkFunctions.ReadIntegerValue(reader["DeviceType"], 0);
            deviceConfigurationRet.Models = GetDeviceModels(deviceConfigurationRet.Id);
            return deviceConfigurationRet;
        }

        /// <summary>
        /// A new map is built on each call. It links every CmsDeviceConfigurationProperty that
        /// criteria may sort or filter on to its database column.
        /// </summary>
        private Dictionary<CmsDeviceConfigurationProperty, string> GetColumnMap()
        {
            Dictionary<CmsDeviceConfigurationProperty, string> columnMap = new Dictionary<CmsDeviceConfigurationProperty, string>();
            columnMap.Add(CmsDeviceConfigurationProperty.Id, "DeviceConfigurationId");
            columnMap.Add(CmsDeviceConfigurationProperty.Name, "Name");
            columnMap.Add(CmsDeviceConfigurationProperty.Order, "DeviceOrder");
            columnMap.Add(CmsDeviceConfigurationProperty.Width, "Width");
            columnMap.Add(CmsDeviceConfigurationProperty.Height, "Height");
            columnMap.Add(CmsDeviceConfigurationProperty.DisplayFor, "DisplayFor");
            columnMap.Add(CmsDeviceConfigurationProperty.DeviceType, "DeviceType");
            return columnMap;
        }

        /// <summary>
        /// Returns every model name stored for one configuration Id, with an empty list when none
        /// exist.
        /// </summary>
        private List<string> GetDeviceModels(long deviceId)
        {
            List<string> acc = new List<string>();
            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "SELECT ModelName FROM CmsDeviceModels WHERE DeviceConfigurationId = @DeviceConfigurationId";
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("DeviceConfigurationId", deviceId, DbType.Int64, 8));
                        conn.Open();
                        using (System.Data.Common.DbDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                acc.Add(EkFunctions.ReadDbString(reader["ModelName"]));
                            }
                        }
                    }
                }
                return acc;
            }
            catch (SqlException exp)
            {
                Jallavik.Cms.EkException.LogException(exp);
                throw;
            }
        }

        /// <summary>
        /// Passes the comma-joined list of kept model names together with the configuration Id to
        /// the update procedure. The parameter is declared at 4000 characters, which limits how
        /// long the joined list can be.
        /// </summary>
        private void DeleteOrphanModels(string notInList, long DeviceConfigurationId)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = Proc_UpdateDeviceModels;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("NotInList", notInList, DbType.String, 4000));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("DeviceConfigurationId", DeviceConfigurationId, DbType.Int64, 8));
                        conn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException exp)
            {
                Jallavik.Cms.EkException.LogException(exp);
                throw;
            }
        }
    }
}
