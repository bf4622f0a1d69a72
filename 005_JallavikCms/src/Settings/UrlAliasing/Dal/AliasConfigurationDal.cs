/*
 * Reads and writes URL alias rule configurations in SQL Server through stored procedures, plus one
 * criteria-driven query against the UrlAliasConfig table. Every public method opens its own
 * connection from RequestInformation.ConnectionString, runs a single command with the shared alias
 * timeout, and disposes both before returning, so no connection or per-call state survives between
 * calls. Every row the read methods return passes through GetAliasConfigurationFromReader, whose
 * column names match the ones GetColumnMap hands to the criteria object for list queries.
 * SqlExceptions are logged and rethrown unchanged; other exceptions reach the caller without being
 * logged, except inside the row mapper.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    /// <summary>
    /// Declares no fields besides constants, so an instance keeps nothing between calls apart from
    /// what it receives through the base class.
    /// </summary>
    internal class AliasConfigurationDal : BaseBusinessDal
    {
        #region Constructor
        /// <summary>
        /// The request information passed here supplies the connection string that every data
        /// method reads when it opens its connection.
        /// </summary>
        public AliasConfigurationDal(EkRequestInformation requestInformation) : base(requestInformation) { }
        #endregion

        #region Constants
        /// <summary>
        /// Used only by GetList, where it is passed to the criteria object together with the column
        /// map.
        /// </summary>
        private const string Table_AliasConfigurations = "UrlAliasConfig";
        /// <summary>
        /// The parameter names each method binds must match the ones these procedures declare,
        /// because stored procedure parameters are matched by name.
        /// </summary>
        private const string Proc_SaveAliasConfiguration = "cms_UrlAliasSetConfig";
        private const string Proc_DeleteAliasConfiguration = "cms_UrlAliasRemoveConfig";
        private const string Proc_GetAliasConfigurationById = "cms_UrlAliasGetConfig";
        private const string Proc_GetAliasConfigurationByChild = "cms_UrlAliasGetConfigByChild";
        private const string Proc_DisableAllConfigs = "cms_UrlAliasDisableAllCfgs";
        private const string Proc_DeleteAliasesByConfig = "cms_UrlAliasRemoveMapByConfig";
        private const string Proc_EnableAliasesByConfig = "cms_UrlAliasEnableMapByConfig";
        private const string Proc_DisableAliasesByConfig = "cms_UrlAliasDisableMapByConfig";
        #endregion

        #region Data Operations

        /// <summary>
        /// Executes the save Alias Configuration operation against the database.
        /// </summary>
        /// <param name="configuration">The Alias Rule details to be saved.</param>
        /// <returns>The Alias Rule details saved.</returns>
        public AliasRuleData Save(AliasRuleData configuration)
        {
            // Only SqlException is caught in this method; everything else, including failures
            // while building parameters, goes straight to the caller.
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // With CommandType.StoredProcedure the CommandText is taken as a procedure
                        // name rather than as SQL text.
                        cmd.CommandText = Proc_SaveAliasConfiguration;
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        // All commands in this class share the same timeout constant, so changing
                        // it affects every operation here at once.
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        // Zero is the only Id treated as a new record; any other value, negative
                        // ones included, is sent as the key of an existing row.
                        if (configuration.Id != 0)   // Update
                        {
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlAliasConfigId", configuration.Id, System.Data.DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        }
                        else                          // Insert
                        {
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlAliasConfigId", DBNull.Value, System.Data.DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        }

                        // For both Update and Insert we set parameter data here
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlAliasConfigTypeId", configuration.Type, System.Data.DbType.Int32, SqlDbParameter.s_Size_Integer_4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_LanguageId", configuration.LanguageId, System.Data.DbType.Int32, SqlDbParameter.s_Size_Integer_4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_SourceId", configuration.SourceId, System.Data.DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_SiteId", configuration.SiteId, System.Data.DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_FileExtensionId", configuration.FileExtensionId, System.Data.DbType.Int64, SqlDbParameter.s_Size_Integer_4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_PageTypeId", configuration.PageTypeId, System.Data.DbType.Int32, SqlDbParameter.s_Size_Integer_4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_ExcludedPathId", configuration.ExcludedPathId, System.Data.DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_SourceParmName", configuration.SourceParamName, System.Data.DbType.String, SqlDbParameter.s_Size_String_200));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_CommunityPrefixNm", configuration.Prefix, System.Data.DbType.String, SqlDbParameter.s_Size_String_4000));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_IsEnabled", configuration.IsEnabled, System.Data.DbType.Boolean, SqlDbParameter.s_Size_Bit_1));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlAliasConfigNm", configuration.Name, System.Data.DbType.String, SqlDbParameter.s_Size_String_510));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_UseTemplate", configuration.TargetTemplateSource, System.Data.DbType.Int32, SqlDbParameter.s_Size_Integer_4));
                        // Priorities of zero or below are replaced by 1 before saving: an
                        // AliasPriority of 0 or -3 is stored as 1, while 5 is stored as 5. Only
                        // the parameter changes; the object keeps its original value until it is
                        // read back.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_AliasPriority", (configuration.AliasPriority > 0) ? configuration.AliasPriority : 1, System.Data.DbType.Int32, SqlDbParameter.s_Size_Integer_4));
                        // The value of this output parameter is read back after execution and
                        // becomes the object's Id.
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("p_RowAffectedId", 0, System.Data.DbType.Int64, SqlDbParameter.s_Size_Long_8));

                        // The connection is opened only after all parameters are in place, so it
                        // stays open just for the single ExecuteNonQuery call.
                        conn.Open();
                        cmd.ExecuteNonQuery();

                        // ID will be set even for Update; will return 0 if update failed
                        configuration.Id = (long)cmd.Parameters["p_RowAffectedId"].Value;
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException sqlEx)
            {
                // Logging happens before the bare throw, which rethrows the same exception object
                // with its original stack trace.
                EkException.LogException(sqlEx);
                throw;
            }

            // Returns the same instance that was passed in, now carrying the Id from the
            // procedure, so callers holding the original reference see the new Id as well.
            return configuration;
        }

        /// <summary>
        /// Delete Alias Configuration operation against the database.
        /// </summary>
        /// <param name="Id">Alias Rule Id.</param>
        public void Delete(long Id)
        {
            // These supply the starting values of the two output parameters p_MapCount and
            // p_ConfigCount, and afterwards receive the counts the procedure sets.
            int aliasMapCount = 0;
            int aliasConfigCount = 0;
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = Proc_DeleteAliasConfiguration;
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        // The id is sent as given, with no check that it is nonzero or refers to
                        // an existing configuration.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_ConfigId", Id, System.Data.DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("p_MapCount", aliasMapCount, System.Data.DbType.Int32, SqlDbParameter.s_Size_Integer_4));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("p_ConfigCount", aliasConfigCount, System.Data.DbType.Int32, SqlDbParameter.s_Size_Integer_4));

                        conn.Open();
                        cmd.ExecuteNonQuery();

                        // The int casts rely on the procedure setting both outputs; ADO.NET fills
                        // output parameters only once ExecuteNonQuery has returned, so they cannot
                        // be read earlier.
                        aliasMapCount = (int)cmd.Parameters["p_MapCount"].Value;
                        aliasConfigCount = (int)cmd.Parameters["p_ConfigCount"].Value;
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                throw;
            }
        }

        /// <summary>
        /// Enables Aliases operation against the database.
        /// </summary>
        /// <param name="ConfigId">Alias Configuration Id.</param>
        public void EnableAliases(long ConfigId)
        {
            int aliasMapCount = 0;
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Apart from the procedure name, this method matches DisableAliases and
                        // DeleteAliases: one configuration id goes in and one map count comes out.
                        cmd.CommandText = Proc_EnableAliasesByConfig;
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_ConfigId", ConfigId, System.Data.DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("p_MapCount", aliasMapCount, System.Data.DbType.Int32, SqlDbParameter.s_Size_Integer_4));

                        conn.Open();
                        cmd.ExecuteNonQuery();

                        aliasMapCount = (int)cmd.Parameters["p_MapCount"].Value;
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                throw;
            }
        }

        /// <summary>
        /// Disables Aliases operation against the database.
        /// </summary>
        /// <param name="ConfigId">Alias Configuration Id.</param>
        public void DisableAliases(long ConfigId)
        {
            int aliasMapCount = 0;
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // The flow is the same as EnableAliases; the procedure named here decides
                        // what happens to the aliases of the configuration.
                        cmd.CommandText = Proc_DisableAliasesByConfig;
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_ConfigId", ConfigId, System.Data.DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("p_MapCount", aliasMapCount, System.Data.DbType.Int32, SqlDbParameter.s_Size_Integer_4));

                        conn.Open();
                        cmd.ExecuteNonQuery();

                        aliasMapCount = (int)cmd.Parameters["p_MapCount"].Value;
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                throw;
            }
        }

        /// <summary>
        /// Deletes Aliases operation against the database.
        /// </summary>
        /// <param name="ConfigId">Alias Configuration Id.</param>
        public void DeleteAliases(long ConfigId)
        {
            int aliasMapCount = 0;
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // The flow is the same as EnableAliases; the procedure named here decides
                        // what happens to the aliases of the configuration.
                        cmd.CommandText = Proc_DeleteAliasesByConfig;
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_ConfigId", ConfigId, System.Data.DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("p_MapCount", aliasMapCount, System.Data.DbType.Int32, SqlDbParameter.s_Size_Integer_4));

                        conn.Open();
                        cmd.ExecuteNonQuery();

                        aliasMapCount = (int)cmd.Parameters["p_MapCount"].Value;
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                throw;
            }
        }

        /// <summary>
        /// Executes the Get Alias Configuration operation against the database.
        /// </summary>
        /// <param name="Id">Alias Rule Id.</param>
        /// <returns>The Qualified Alias Configuration details.</returns>
        public AliasRuleData GetItem(long Id)
        {
            // Starting with an empty instance means an id that matches no row gives back a default
            // AliasRuleData rather than null, so callers must inspect its contents to detect a
            // miss.
            AliasRuleData configuration = new AliasRuleData();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = Proc_GetAliasConfigurationById;
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlAliasConfigId", Id, DbType.Int64, SqlDbParameter.s_Size_Long_8));

                        conn.Open();

                        // CloseConnection ties the connection to the reader, so disposing the
                        // reader closes the connection even before the outer using disposes it.
                        using (SqlDataReader reader = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            // Each row replaces the previous result, so if the procedure returns
                            // more than one row the last one is the one returned.
                            while (reader.Read())
                            {
                                configuration = GetAliasConfigurationFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                throw;
            }

            return configuration;
        }

        /// <summary>
        /// Executes the Get All operation against the database.
        /// </summary>
        /// <param name="criteria">scope criteria.</param>
        /// <returns>List contains records matching the scope.</returns>
        public List<AliasRuleData> GetList(AliasRuleCriteria criteria)
        {
            List<AliasRuleData> aliasRules = new List<AliasRuleData>();
            // A new map is built on each call and turns AliasRuleProperty values named in the
            // criteria into column names of the table.
            Dictionary<AliasRuleProperty, string> colMap = GetColumnMap();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        // The command's text and parameters come from the criteria object, which
                        // receives the column map and table name; before that, this method sets
                        // only the timeout and never assigns CommandText itself.
                        criteria.PopulateCommand(cmd, colMap, Table_AliasConfigurations);

                        conn.Open();

                        using (SqlDataReader reader = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // Rows are added in the order the query returns them, each mapped
                                // by column name.
                                aliasRules.Add(GetAliasConfigurationFromReader(reader));
                            }

                            // get total count of records matching the criteria
                            reader.NextResult();
                            // The query must return a second result set whose first row and column
                            // hold the count of all matching records. That count is written into
                            // criteria.PagingInfo, so the criteria passed in is changed as a side
                            // effect: if the first set holds 20 rows and the count set says 45,
                            // the list has 20 entries and TotalRecords becomes 45.
                            reader.Read();
                            // GetInt32 needs a non-null int in that column; a null or another type
                            // makes the reader throw an exception that is not a SqlException and
                            // therefore is not logged here.
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                throw;
            }
            return aliasRules;
        }

        /// <summary>
        /// Retrieves Alias Configurations that qualify for the specified source.
        /// </summary>
        /// <param name="sourceId">Source Id</param>
        /// <param name="type">Alias rule type</param>
        /// <param name="siteId">Site Id</param>
        /// <param name="languageId">Language Id</param>
        /// <returns>A list containing the qualified Alias Configuration parameters.</returns>
        public List<AliasRuleData> GetAliasConfigurationByChild(long sourceId, Common.EkEnumeration.AliasRuleType type, long siteId, int languageId)
        {
            // An empty list, never null, comes back when no configuration qualifies for the given
            // source, language, site and rule type.
            List<AliasRuleData> aliasConfigurations = new List<AliasRuleData>();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = Proc_GetAliasConfigurationByChild;
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_SourceId ", sourceId, DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_LanguageId ", languageId, DbType.Int32, SqlDbParameter.s_Size_Integer_4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_SiteId ", siteId, DbType.Int64, SqlDbParameter.s_Size_Long_8));
                        // The enum is sent as its underlying integer, so the numeric values of
                        // AliasRuleType have to agree with the type ids stored in the database.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_AliasTypeId ", Convert.ToInt32(type), DbType.Int32, SqlDbParameter.s_Size_Integer_4));

                        conn.Open();

                        using (SqlDataReader reader = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                aliasConfigurations.Add(GetAliasConfigurationFromReader(reader));
                            }
                            reader.NextResult();
                            reader.Read();
                        }
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                throw;
            }
            return aliasConfigurations;
        }

        /// <summary>
        /// Disables all Alias Configuration.
        /// </summary>
        public void DisableAll()
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // No parameters are bound, so nothing passed from here narrows what the
                        // procedure acts on.
                        cmd.CommandText = Proc_DisableAllConfigs;
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        conn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                throw;
            }
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Maps the current reader row to a new AliasRuleData by column name, so every column read
        /// below must be present in the result, in any order; GetItem, GetList and
        /// GetAliasConfigurationByChild all depend on this shape.
        /// </summary>
        private AliasRuleData GetAliasConfigurationFromReader(SqlDataReader reader)
        {
            AliasRuleData configuration = new AliasRuleData();
            // Any exception while reading a column is logged and swallowed, and the partly filled
            // object is still returned with the failing field and all later ones left at their
            // defaults. For example, a missing IsDeleted column leaves only IsDeleted unset, while
            // a missing UrlAliasConfigId leaves every field unset.
            try
            {
                configuration.Id = EkFunctions.ReadDbLong(reader["UrlAliasConfigId"]);
                // Integer columns are cast directly to enums; a number with no named member still
                // converts, since C# enum casts do not check the range.
                configuration.Type = (Common.EkEnumeration.AliasRuleType)EkFunctions.ReadDbWholeNumber(reader["UrlAliasConfigTypeId"]);
                configuration.LanguageId = EkFunctions.ReadDbWholeNumber(reader["LanguageId"]);
                configuration.SourceId = EkFunctions.ReadDbLong(reader["SourceId"]);
                configuration.SiteId = EkFunctions.ReadDbLong(reader["SiteId"]);
                configuration.FileExtensionId = EkFunctions.ReadDbLong(reader["FileExtensionId"]);
                configuration.PageTypeId = (Common.EkEnumeration.AutoAliasNameType)EkFunctions.ReadDbWholeNumber(reader["PageTypeId"]);
                configuration.ExcludedPathId = EkFunctions.ReadDbLong(reader["ExcludedPathId"]);
                configuration.SourceParamName = EkFunctions.ReadDbString(reader["SourceParmName"]);
                configuration.Prefix = EkFunctions.ReadDbString(reader["CommunityPrefixNm"]);
                configuration.IsEnabled = EkFunctions.ReadDbBool(reader["IsEnabled"]);
                configuration.Name = EkFunctions.ReadDbString(reader["UrlAliasConfigNm"]);
                configuration.TargetTemplateSource = (Common.EkEnumeration.TargetTemplateSource)EkFunctions.ReadDbWholeNumber(reader["UseTemplate"]);
                // Unlike the other fields, AliasPriority is read with an explicit fallback of 0;
                // if the result is 0, a later Save sends 1 instead.
                configuration.AliasPriority = EkFunctions.ReadIntegerValue(reader["AliasPriority"], 0);
                configuration.IsDeleted = EkFunctions.ReadDbBool(reader["IsDeleted"]);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
            }
            return configuration;
        }

        /// <summary>
        /// The keys mirror the columns read in GetAliasConfigurationFromReader, and a new
        /// dictionary is returned on each call, so a caller may change its copy without affecting
        /// later calls.
        /// </summary>
        private Dictionary<AliasRuleProperty, string> GetColumnMap()
        {
            return new Dictionary<AliasRuleProperty, string>
            {
                { AliasRuleProperty.Id, "UrlAliasConfigId"},
                { AliasRuleProperty.Type, "UrlAliasConfigTypeId"},
                { AliasRuleProperty.LanguageId, "LanguageId"},
                { AliasRuleProperty.SourceId, "SourceId"},
                { AliasRuleProperty.SiteId, "SiteId"},
                { AliasRuleProperty.FileExtensionId, "FileExtensionId"},
                { AliasRuleProperty.PageTypeId, "PageTypeId"},
                { AliasRuleProperty.ExcludedPathId, "ExcludedPathId"},
                { AliasRuleProperty.SourceParamName, "SourceParmName"},
                { AliasRuleProperty.Prefix, "CommunityPrefixNm"},
                { AliasRuleProperty.IsEnabled, "IsEnabled"},
                { AliasRuleProperty.Name, "UrlAliasConfigNm"},
                { AliasRuleProperty.TargetTemplateSource, "UseTemplate"},
                { AliasRuleProperty.AliasPriority, "AliasPriority"},
                { AliasRuleProperty.IsDeleted, "IsDeleted"},
            };
        }


        #endregion
    }
}
