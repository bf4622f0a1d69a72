#region Using Directives

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms;
using Jallavik.Cms.Settings.Mobile;

#endregion

namespace Jallavik.Cms.Settings.DataIO
{
    /// <summary>
    /// Data access for template-to-device-group mappings. A mapping is keyed by the pair of
    /// template id and device group id (stored in the column breakPointId). Single-row reads and
    /// deletes use inline parameterized SQL, and writes use one add-or-update procedure.
    /// </summary>
    public class TemplateToDeviceGroupManagerDAL : BaseBusinessDal
    {
        #region Constatnts

        private const string Proc_AddUpdate = "cms_AddUpdateTemplateToBreakpoint";
        /// <summary>
        /// Both ids are passed as parameters and never concatenated into the text. The select list
        /// must include every column that GetDataFromReader reads.
        /// </summary>
        private const string Sql_GetItem = "select template_id,breakPointId,template_filename,is_enabled from  template_to_breakpoint_tbl where template_id=@tid and breakPointId=@bid";
        /// <summary>
        /// Deleting a pair that does not exist affects zero rows and raises no error.
        /// </summary>
        private const string Sql_DeleteBreakpoint = "delete from  template_to_breakpoint_tbl where template_id=@tid and breakPointId=@bid";

        #endregion
       
        /// <summary>
        /// The parameterless constructor is private, so every instance is built with request
        /// information.
        /// </summary>
        private TemplateToDeviceGroupManagerDAL() 
            : base(null)
        {
        }
        
          /// <summary>
        /// The constructor for the class. Initializes data members.
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation object holds user/site information</param>
        public TemplateToDeviceGroupManagerDAL(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        /// <summary>
        /// Adds a template to device group mapping in the database.
        /// </summary>
        /// <param name="templateToBreakpointData">TemplateToDeviceGroupData object holds data</param>
        /// <returns>TemplateToDeviceGroupData object holds data</returns>
        public TemplateToDeviceGroupData Add(TemplateToDeviceGroupData templateToBreakpointData)
        {
            // Add and Update share one procedure, which is expected to insert or update depending
            // on whether the key pair already exists.
            return AddEdit(templateToBreakpointData);
        }
          /// <summary>
        /// Updates a template to device group mapping in the database.
        /// </summary>
        /// <param name="templateToBreakpointData">TemplateToDeviceGroupData object holds data</param>
        /// <returns>TemplateToDeviceGroupData object holds data</returns>
        public TemplateToDeviceGroupData Update(TemplateToDeviceGroupData templateToBreakpointData)
        {
            return AddEdit(templateToBreakpointData);
        }
        /// <summary>
        /// Deletes a template to device group mapping from the database.
        /// </summary>
        /// <param name="templateID"> numeric value holds template id</param>
        /// <param name="BreakpointID">numeric value holds BreakPoint id</param>
        public void Delete(long templateID, long BreakpointID)
        {
            DeleteItem(templateID, BreakpointID);
        }
        /// <summary>
        ///  Retrieves a template to device group mapping.
        /// </summary>
        /// <param name="templateID">numeric value</param>
        /// <param name="BreakpointID">numeric value</param>
        /// <returns>TemplateToDeviceGroupData object holds data</returns>
        public TemplateToDeviceGroupData GetItem(long templateID, long BreakpointID)
        {
            return GetSingleItem(templateID, BreakpointID);
        }
        /// <summary>
        /// lists data.
        /// </summary>
        /// <param name="templateToBreakpointCriteria">TemplateToDeviceGroupCriteria object</param>
        /// <returns>List object with TemplateToDeviceGroupData objects</returns>
        public List<TemplateToDeviceGroupData> GetList(TemplateToDeviceGroupCriteria templateToBreakpointCriteria)
        {
            return GetItemListBreakpoint(templateToBreakpointCriteria);
        }

        /// <summary>
        /// Same paging contract as GetList, but this reads device_to_template_tbl, where the device
        /// group id comes from DeviceConfigurationId.
        /// </summary>
        public List<TemplateToDeviceGroupData> GetListModelOs(TemplateToDeviceGroupCriteria templateToBreakpointCriteria)
        {
            return GetItemListDeviceModelOs(templateToBreakpointCriteria);
        }
        #region Privates

        /// <summary>
        /// Returns the same object it was given, with the two key values replaced by whatever the
        /// procedure wrote back. This method has no try/catch, so database errors reach the caller
        /// without being logged.
        /// </summary>
        private TemplateToDeviceGroupData AddEdit(TemplateToDeviceGroupData data)
        {
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {
                    // Set up the command
                    command.CommandText = TemplateToDeviceGroupManagerDAL.Proc_AddUpdate;
                    command.CommandType = CommandType.StoredProcedure;
                    // Both keys are in/out parameters so that the procedure can return the stored
                    // key pair.
                    command.Parameters.Add(SqlDbParameter.SqlInOutParameter("@template_id", data.TemplateId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInOutParameter("@breakPointId", data.DeviceGroupID, DbType.Int64, 8));
                    // The file name goes in as a parameter of size 50, so a longer name may be cut
                    // off or rejected, depending on how the procedure is declared.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@template_filename", data.TemplateFileName, DbType.String, 50));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@is_enabled", data.Enabled, DbType.Boolean, 10));
                    conn.Open();
                    // Execute the command
                    command.ExecuteNonQuery();
                    // Convert.ToInt64 accepts any numeric type, but a DBNull value would throw
                    // here.
                    data.TemplateId = Convert.ToInt64(command.Parameters["@template_id"].Value);
                    data.DeviceGroupID = Convert.ToInt64(command.Parameters["@breakPointId"].Value);
                }
            }
            return data;
        }
        /// <summary>
        /// Retrives the template to breakpoint mappings matching the supplied search criteria
        /// </summary>
        /// <param name="criteria">Criteria object</param>
        /// <returns>List<TemplateToDeviceGroupData></returns>
        private List<TemplateToDeviceGroupData> GetItemListBreakpoint(TemplateToDeviceGroupCriteria criteria)
        {
            List<TemplateToDeviceGroupData> retValue = new List<TemplateToDeviceGroupData>();
            Dictionary<TemplateToDeviceGroupProperty, string> columnMap = this.GetColumnMapBreakpoint();

            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = conn.CreateCommand())
                    {
                        // populate the command object with filtering, sorting, paging
                        criteria.PopulateCommand(command, columnMap, "template_to_breakpoint_tbl");

                        conn.Open();

                        // Closing the reader also closes the connection because of
                        // CloseConnection.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                retValue.Add(this.GetDataFromReader(reader));
                            }
                            // The criteria-built query returns the page rows first and the total
                            // count as a single-row second result set. A missing count row makes
                            // GetInt32 throw.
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
            return retValue;
        }

        /// <summary>
        /// Retrives the template to device model/OS mappings matching the supplied search criteria
        /// </summary>
        /// <param name="criteria">Criteria object</param>
        /// <returns>List<TemplateToDeviceGroupData></returns>
        private List<TemplateToDeviceGroupData> GetItemListDeviceModelOs(TemplateToDeviceGroupCriteria criteria)
        {
            List<TemplateToDeviceGroupData> retValue = new List<TemplateToDeviceGroupData>();
            // This uses the model/OS column map, so filters on DeviceGroupId apply to
            // DeviceConfigurationId in this table.
            Dictionary<TemplateToDeviceGroupProperty, string> columnMap = this.GetColumnMapDeviceModelOS();

            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = conn.CreateCommand())
                    {
                        // populate the command object with filtering, sorting, paging
                        criteria.PopulateCommand(command, columnMap, "device_to_template_tbl");

                        conn.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // Rows from this table need the model/OS reader. GetDataFromReader
                                // looks for breakPointId, which is not in the model/OS column map.
                                retValue.Add(this.GetDataFromReaderModelOs(reader));
                            }
                            // Same two-result-set contract as GetItemListBreakpoint.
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
            return retValue;
        }


        /// <summary>
        /// Retrives the template to breakpoint mapping for the supplied template and breakpoint ids
        /// </summary>
        /// <param name="templateID">template id</param>
        /// <param name="BreakpointID">breakpoint id</param>
        /// <returns>TemplateToDeviceGroupData, or null when not found</returns>
        private TemplateToDeviceGroupData GetSingleItem(long templateID, long BreakpointID)
        {
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {

                    // Set up the command
                    command.CommandText = TemplateToDeviceGroupManagerDAL.Sql_GetItem;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@tid", templateID, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@bid", BreakpointID, DbType.Int64, 8));
                    conn.Open();
                    using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        // Only the first row is used. The pair is treated as a key, so any further
                        // rows are ignored.
                        if (reader.Read())
                            return GetDataFromReader(reader);
                        else
                            return null;
                    }

                }
            }
        }
        /// <summary>
        /// Delete the template to breakpoint mapping for the supplied template and breakpoint ids
        /// </summary>
        /// <param name="templateID">template id</param>
        /// <param name="BreakpointID">breakpoint id</param>
        private void DeleteItem(long templateID, long BreakpointID)
        {
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {

                    command.CommandText = TemplateToDeviceGroupManagerDAL.Sql_DeleteBreakpoint;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@tid", templateID, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@bid", BreakpointID, DbType.Int64, 8));
                    conn.Open();
                    command.ExecuteNonQuery();

                }
            }

        }
        /// <summary>
        /// Returns the column map for the template to breakpoint table.
        /// </summary>
        /// <returns>String dictionary with column mapping</returns>
        private Dictionary<TemplateToDeviceGroupProperty, string> GetColumnMapBreakpoint()
        {
            // Keys are filter and sort properties, and values are column names in
            // template_to_breakpoint_tbl. They must agree with Sql_GetItem and GetDataFromReader.
            return new Dictionary<TemplateToDeviceGroupProperty, string>(){
                {TemplateToDeviceGroupProperty.TemplateId, "template_id"},
                {TemplateToDeviceGroupProperty.DeviceGroupId, "breakPointId"},
                {TemplateToDeviceGroupProperty.TemplateFileName, "template_filename"},
                {TemplateToDeviceGroupProperty.Enabled, "is_enabled"}
            };
        }

        private Dictionary<TemplateToDeviceGroupProperty, string> GetColumnMapDeviceModelOS()
        {
            // Here DeviceGroupId points to DeviceConfigurationId instead of breakPointId. The
            // other columns are shared with the breakpoint map.
            return new Dictionary<TemplateToDeviceGroupProperty, string>(){
                {TemplateToDeviceGroupProperty.TemplateId, "template_id"},
                {TemplateToDeviceGroupProperty.DeviceGroupId, "DeviceConfigurationId"},
                {TemplateToDeviceGroupProperty.TemplateFileName, "template_filename"},
                {TemplateToDeviceGroupProperty.Enabled, "is_enabled"}
            };
        }
        /// <summary>
        /// Populates the TemplateToDeviceGroupData object from the current row of the reader
        /// </summary>
        /// <param name="reader">data reader positioned on a row</param>
        /// <returns>TemplateToDeviceGroupData object</returns>
          private TemplateToDeviceGroupData GetDataFromReader(DbDataReader reader)
        {
            // The reader must expose all four columns by name, otherwise the indexer throws.
            return new TemplateToDeviceGroupData()
            {
                TemplateId = EkFunctions.ReadDbLong(reader["template_id"]),
                DeviceGroupID = EkFunctions.ReadDbLong(reader["breakPointId"]),
                TemplateFileName = EkFunctions.ReadDbString(reader["template_filename"]),
                Enabled = EkFunctions.ReadDbBool(reader["is_enabled"])
            };
        }
          /// <summary>
          /// The same mapping as GetDataFromReader, except the device group id is read from
          /// DeviceConfigurationId.
          /// </summary>
          private TemplateToDeviceGroupData GetDataFromReaderModelOs(DbDataReader reader)
          {
              return new TemplateToDeviceGroupData()
              {
                  TemplateId = EkFunctions.ReadDbLong(reader["template_id"]),
                  DeviceGroupID = EkFunctions.ReadDbLong(reader["DeviceConfigurationId"]),
                  TemplateFileName = EkFunctions.ReadDbString(reader["template_filename"]),
                  Enabled = EkFunctions.ReadDbBool(reader["is_enabled"])
              };
          }


            #endregion
    }
}
