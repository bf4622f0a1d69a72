/*
 * Stores, reads, lists and deletes device breakpoints, each a named width and height with a file
 * label and optional adaptive-image size data. Add and Update both go through one stored procedure
 * whose in-out id parameter carries back the key of the saved row. Single and list reads share
 * GetDataFromReader, which maps fixed column names onto a DeviceBreakpointData and deserializes
 * the ExtraData column when it has text. List queries are built by the criteria object from a
 * property-to-column map, and the command must return the rows followed by a second result holding
 * the total count. Each operation opens and closes its own connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Runtime.Serialization.Json;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Settings.Mobile;

namespace Jallavik.Cms.Settings.DataIO
{
    public class DeviceBreakpointManagerDAL : BaseBusinessDal
    {
        private const string Proc_AddBreakpoint = "cms_AddEditDeviceBreakpoint";
        private const string Proc_GetBreakpoint = "cms_GetDeviceBreakpoint";

        /// <summary>
        /// One batch deletes the template mapping rows before the breakpoint row, so no row in
        /// template_to_breakpoint_tbl is left pointing at a breakpoint that is gone.
        /// </summary>
        private const string SQL_DeleteBreakpoint = @"
            delete from template_to_breakpoint_tbl where BreakpointId=@id
            delete from DeviceBreakpoint where BreakpointId=@id";

        /// <summary>
        /// Passes a null request to the base; callers use the public constructor, whose request
        /// supplies the connection string.
        /// </summary>
        private DeviceBreakpointManagerDAL() : base(null) { }

        public DeviceBreakpointManagerDAL(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Add and Update share one path; whether a row is inserted or changed depends on the Id
        /// sent to the procedure.
        /// </summary>
        public DeviceBreakpointData Add(DeviceBreakpointData deviceBreakpointData)
        {
            return AddEditBreakpoint(deviceBreakpointData);
        }

        public DeviceBreakpointData Update(DeviceBreakpointData deviceBreakpointData)
        {
            return AddEditBreakpoint(deviceBreakpointData);
        }

        public void Delete(long id)
        {
            DeleteBreakpoint(id);
        }

        public DeviceBreakpointData GetItem(long id)
        {
            return GetSingleItem(id);
        }

        public List<DeviceBreakpointData> GetList(DeviceBreakpointCriteria criteria)
        {
            return GetItemList(criteria);
        }

        private DeviceBreakpointData AddEditBreakpoint(DeviceBreakpointData data)
        {
            using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = cn.CreateCommand())
                {
                    cmd.CommandText = Proc_AddBreakpoint;
                    cmd.CommandType = CommandType.StoredProcedure;
                    // In-out, so the procedure can return the key of the saved row through the
                    // same parameter.
                    cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("@id",
                        data.Id,
                        DbType.Int64, 8));

                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@Name",
                        data.Name,
                        DbType.String, 50));

                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@FileLabel",
                        data.FileLabel,
                        DbType.String, 10));

                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@Description",
                        data.Description,
                        DbType.String, 250));

                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@Height",
                        data.Height,
                        DbType.Int32, 4));

                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@Width",
                        data.Width,
                        DbType.Int32, 4));

                    // The image size data goes to the database as serialized XML, the same text
                    // GetDataFromReader deserializes from ExtraData.
                    string xmlData = Serialize(data.AdaptiveImageData);
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@AdaptiveImageData",
                            xmlData,
                            DbType.Xml, int.MaxValue));

                    cn.Open();

                    cmd.ExecuteNonQuery();
                    // Copies the key the procedure wrote back into the passed object, which is
                    // then returned; for a new breakpoint this is where its Id comes from.
                    data.Id = Convert.ToInt64(cmd.Parameters["@Id"].Value);
                }
            }

            return data;
        }

        private DeviceBreakpointData GetSingleItem(long id)
        {
            using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = cn.CreateCommand())
                {
                    cmd.CommandText = Proc_GetBreakpoint;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@id", id, DbType.Int64, 8));
                    cn.Open();

                    using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        if (reader.Read())
                        {
                            return GetDataFromReader(reader);
                        }
                        return null;
                    }
                }
            }
        }

        /// <summary>
        /// Returns one page of breakpoints and, as a side effect, sets
        /// criteria.PagingInfo.TotalRecords from the count the query reports.
        /// </summary>
        private List<DeviceBreakpointData> GetItemList(DeviceBreakpointCriteria criteria)
        {
            var deviceBreakpointCollection = new List<DeviceBreakpointData>();
            Dictionary<DeviceBreakpointProperty, string> columnMap = GetColumnMap();

            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        // The criteria writes the SQL and its parameters into cmd, translating
                        // each property through columnMap for the DeviceBreakpoint table.
                        criteria.PopulateCommand(cmd, columnMap, "DeviceBreakpoint");

                        cn.Open();
                        using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                deviceBreakpointCollection.Add(GetDataFromReader(reader));
                            }
                            // The second result set must hold a single row whose first column is
                            // the total match count; if it is missing, Read returns false and
                            // GetInt32 throws.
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

            return deviceBreakpointCollection;
        }

        private void DeleteBreakpoint(long id)
        {
            using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = cn.CreateCommand())
                {
                    cmd.CommandText = SQL_DeleteBreakpoint;
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@id", id, DbType.Int64, 8));
                    cn.Open();

                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Maps each sortable or filterable property to its column name; AdaptiveImageData
        /// corresponds to the ExtraData column.
        /// </summary>
        private Dictionary<DeviceBreakpointProperty, string> GetColumnMap()
        {
            return new Dictionary<DeviceBreakpointProperty, string>()
            {
                {DeviceBreakpointProperty.Id, "BreakpointId"},
                {DeviceBreakpointProperty.Name, "BreakpointName"},
                {DeviceBreakpointProperty.FileLabel, "FileLabel"},
                {DeviceBreakpointProperty.Description, "Description"},
                {DeviceBreakpointProperty.Width, "BreakpointWidth"},
                {DeviceBreakpointProperty.Height, "BreakpointHeight"},
                {DeviceBreakpointProperty.AdaptiveImageData, "ExtraData"},
            };
        }

        private DeviceBreakpointData GetDataFromReader(DbDataReader reader)
        {
            DeviceBreakpointData data = new DeviceBreakpointData();
            data.Id = EkFunctions.ReadDbLong(reader["BreakpointId"]);
            data.Name = EkFunctions.ReadDbString(reader["BreakpointName"]);
            data.FileLabel = EkFunctions.ReadDbString(reader["FileLabel"]);
            data.Description = EkFunctions.ReadDbString(reader["Description"]);
            data.Width = EkFunctions.ReadDbWholeNumber(reader["BreakpointWidth"]);
            data.Height = EkFunctions.ReadDbWholeNumber(reader["BreakpointHeight"]);
            data.AdaptiveImageData = null;
            // A database NULL arrives as DBNull, whose ToString is empty text, so both NULL and an
            // empty column leave AdaptiveImageData null instead of reaching Deserialize.
            if (reader["ExtraData"] != null && !string.IsNullOrEmpty(reader["ExtraData"].ToString()))
            {
                data.AdaptiveImageData = Deserialize<DeviceBreakpointImageSizeData>(reader["ExtraData"].ToString());
            }
            return data;
        }
        
    }
}
