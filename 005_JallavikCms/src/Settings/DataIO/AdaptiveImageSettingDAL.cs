/*
 * Reads and writes the one adaptive-image settings record kept under the config key
 * AdaptiveImageSettings. GetSettings first finds the newest row id for that key with an inline
 * query. It then calls a stored procedure with that id and builds an AdaptiveImageSettingData from
 * the returned row by deserializing its XMLData column. SaveSettings serializes the whole settings
 * object to XML and sends it with the fixed key. Every call opens and disposes its own connection
 * from RequestInformation, so nothing is held between calls.
 */
using System;
using System.Data.Common;
using System.Data.SqlClient;
using System.Data;
using Newtonsoft.Json;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Settings.Mobile;

namespace Jallavik.Cms.Settings.DataIO
{
    public class AdaptiveImageSettingDAL : BaseBusinessDal
    {
        private const string ConfigKeyValue = "AdaptiveImageSettings";
        private const string Proc_GetSettings = "cms_GetDeviceImageSetting";
        private const string Proc_SetSettings = "cms_SetDeviceImageSetting";

        /// <summary>
        /// Takes the highest DeviceAdaptiveImageSettingId for the key, so when several rows share
        /// the key the last one inserted is the one read.
        /// </summary>
        private const string SQL_GetSettingsId = "SELECT TOP 1 DeviceAdaptiveImageSettingId FROM dbo.DeviceAdaptiveImageSetting " +
                                        "WHERE ConfigKey=@p_ConfigKey ORDER BY DeviceAdaptiveImageSettingId DESC";

        /// <summary>
        /// Passes a null request to the base; outside callers must use the public constructor,
        /// whose request supplies the connection string every method reads.
        /// </summary>
        private AdaptiveImageSettingDAL() : base(null) { }

        public AdaptiveImageSettingDAL(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        public AdaptiveImageSettingData GetSettings()
        {
            // Runs on its own connection before this one is opened; when no row exists the id is
            // 0, and 0 is still passed to the procedure.
            long id = GetSettingsId();
            using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = cn.CreateCommand())
                {
                    cmd.CommandText = Proc_GetSettings;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(
                        SqlDbParameter.SqlInParameter("@p_DeviceAdaptiveImageSettingId", id, DbType.Int64, 8));
                    cn.Open();
                    // CloseConnection closes the connection when the reader is disposed; a result
                    // with no rows makes the method return null.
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

        public void SaveSettings(AdaptiveImageSettingData setting)
        {
            using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = cn.CreateCommand())
                {
                    string xmlData = Serialize(setting);
                    cmd.CommandText = Proc_SetSettings;
                    cmd.CommandType = CommandType.StoredProcedure;
                    // An Id of 0 is sent as NULL instead of 0; any other Id is passed through
                    // unchanged.
                    if (setting.Id != 0)
                    {
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@p_DeviceAdaptiveImageSettingId",
                            setting.Id,
                            DbType.Int64, 8));
                    }
                    else
                    {
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@p_DeviceAdaptiveImageSettingId",
                            DBNull.Value,
                            DbType.Int64, 8));
                    }

                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@p_ConfigKey",
                            ConfigKeyValue,
                            DbType.String, 50));
                    // Always an empty string here; the settings themselves travel only in
                    // @p_xmldata.
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@p_Value",
                        string.Empty,
                        DbType.String, 100));


                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@p_xmldata",
                            xmlData,
                            DbType.Xml, int.MaxValue));
                    
                    cn.Open();
                    cmd.ExecuteNonQuery();
                }
            }
        }

        private long GetSettingsId()
        {
            using (SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = cn.CreateCommand())
                {
                    cmd.CommandText = SQL_GetSettingsId;
                    cmd.CommandType = CommandType.Text;

                    cmd.Parameters.Add(
                        SqlDbParameter.SqlInParameter("@p_ConfigKey", ConfigKeyValue, DbType.String, 50));
                    cn.Open();
                    // ExecuteScalar yields null when no row matches, and DBNull for a NULL column;
                    // the 'as long?' cast turns both into null, and ?? maps that to 0.
                    var obj = cmd.ExecuteScalar() as long?;
                    return obj ?? 0;
                }
            }
        }

        private AdaptiveImageSettingData GetDataFromReader(DbDataReader reader)
        {
            // The row's id column overwrites any Id the XML carried, so the returned object holds
            // the database key; long.Parse throws if that column reads as empty text.
            AdaptiveImageSettingData setting = Deserialize<AdaptiveImageSettingData>(reader["XMLData"].ToString());
            setting.Id = long.Parse(reader["DeviceAdaptiveImageSettingId"].ToString());
            return setting;
        }

    }
}
