/*
 * Saves, deletes and lists per-site setting values, each call on its own SqlConnection. Save sends
 * the setting id to cms_SaveSiteSetting as an in-out parameter and writes the returned id back
 * onto the object it was given. Delete needs both the setting id and the site id. GetList uses the
 * paging pattern of two result sets, with a column map over site_setting whose names
 * GetSiteSettingFromReader also reads.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Core;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace Jallavik.Cms.DataIO
{
    internal class SiteSettingDal : BaseBusinessDal
    {
        /// <summary>
        /// Stored procedure names used by Save and Delete.
        /// </summary>
        private const string Proc_SaveSiteSetting = "cms_SaveSiteSetting";
        private const string Proc_DeleteSiteSetting = "cms_DeleteSiteSetting";

        public SiteSettingDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        public void Save(SiteSettingData setting)
        {
            try
            {
                using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = SiteSettingDal.Proc_SaveSiteSetting;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("settingId", setting.Id, DbType.Int64, 8));
                        // Made input-output so the procedure can send the setting's id back after
                        // saving.
                        command.Parameters["settingId"].Direction = ParameterDirection.InputOutput;
                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("siteId", setting.SiteId, DbType.Int64, 8));
                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("value", setting.Value, DbType.String, 1024));

                        connection.Open();
                        command.ExecuteNonQuery();
                        // This unboxing cast needs a non-null Int64 value. A DBNull would throw
                        // InvalidCastException.
                        setting.Id = (long)command.Parameters["settingId"].Value;
                    }
                }
            }
            catch (Exception ex)
            {
                // Every exception is logged and then rethrown unchanged, whereas Delete logs only
                // a SqlException.
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long id, long siteId)
        {
            try
            {
                using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = SiteSettingDal.Proc_DeleteSiteSetting;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("settingId", id, DbType.Int64, 8));
                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("siteId", siteId, DbType.Int64, 8));

                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<SiteSettingData> GetList(Criteria<SiteSettingProperty> criteria)
        {
            var settings = new List<SiteSettingData>();

            var columnMap = GetColumnMap();

            try
            {
                using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var command = connection.CreateCommand())
                    {
                        // The criteria builds the query over site_setting from the map. The reader
                        // then needs a page of rows followed by a one-row total count.
                        criteria.PopulateCommand(command, columnMap, "site_setting");
                        connection.Open();

                        using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                settings.Add(SiteSettingDal.GetSiteSettingFromReader(reader));
                            }

                            reader.NextResult();
                            reader.Read();

                            // The total count across all pages, read from the first column of the
                            // second result set.
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return settings;
        }

        internal static SiteSettingData GetSiteSettingFromReader(DbDataReader reader)
        {
            // Reads SettingId, SiteId and Value by name, the same names GetColumnMap uses.
            return new SiteSettingData {
                Id = EkFunctions.ReadDbLong(reader["SettingId"]),
                SiteId = EkFunctions.ReadDbLong(reader["SiteId"]),
                Value = EkFunctions.ReadDbString(reader["Value"])
            };
        }

        private Dictionary<SiteSettingProperty, string> GetColumnMap()
        {
            // Builds a new dictionary on each call, turning the three SiteSettingProperty keys
            // into site_setting column names.
            return new Dictionary<SiteSettingProperty, string>()
            {
                    {SiteSettingProperty.Id, "SettingId"},
                    {SiteSettingProperty.SiteId, "SiteId"},
                    {SiteSettingProperty.Value, "Value"}
            };
        }
    }
}
