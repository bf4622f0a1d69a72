/*
 * Reads and writes URL alias mappings by calling stored procedures, one per operation, each over a
 * new SqlConnection built from the request's connection string. Save, the delete methods, the
 * default setters and the update methods write. The lookups return AliasData objects, each built
 * by GetAliasDataFromReader, which also turns the stored target URL into a rooted path. GetList
 * differs from the rest: it lets an AliasCriteria write the command against the mapping table,
 * uses GetColumnMap to translate alias properties into column names, and reads a total row count
 * from a second result set. No state is shared between calls beyond the request information given
 * to the constructor, so the methods can be called in any order. Where a database error is caught
 * it is logged; some methods rethrow it, while the target and default-alias lookups and the
 * default setters swallow it and return an empty object or nothing.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Settings.UrlAliasing.Exceptions;
    using Config = UrlAliasingConstants;
    using System.Data.SqlClient;
    using System.Data;


    
    /// <summary>
    /// Data-access class for alias mappings. Every method reads its connection string from
    /// RequestInformation, which is handed to the base class by the constructor, and opens and
    /// disposes its own connection within the call.
    /// </summary>
    internal class AliasMappingDal : BaseBusinessDal
    {
    
            /// <summary>
            /// Table name handed to the criteria in GetList so that it can build its query; no
            /// other method uses it.
            /// </summary>
            private const string Table_AliasMappings = "UrlAliasMapping";
            /// <summary>
            /// Stored procedure names, one per operation. Each method sets one as CommandText with
            /// CommandType.StoredProcedure, so renaming a procedure in the database means changing
            /// the matching constant here, and the parameter names each method adds must match that
            /// procedure's signature.
            /// </summary>
            private const string Proc_SaveAlias = "cms_UrlAliasAddMapping";
            private const string Proc_DeleteAlias = "cms_UrlAliasRemoveMapById";
            private const string Proc_GetAlias = "cms_UrlAliasGetAlias";
            private const string Proc_GetTarget = "cms_UrlAliasGetTargetByAlias";
            private const string Proc_GetTargetAndFallback = "cms_UrlAliasGetTgtFallback";
            private const string Proc_DeleteAllAliases = "cms_UrlAliasRemoveAllMaps";
            private const string Proc_GetDefaultContentAlias = "cms_UrlAliasGetDefAlias";
            private const string Proc_GetDefaultUserAlias = "cms_UrlAliasGetDefUser";
            private const string Proc_GetDefaultGroupAlias = "cms_UrlAliasGetDefGroup";
            private const string Proc_RemoveAliasesForContent = "cms_UrlAliasRemoveContent";
            private const string Proc_RemoveAliasesForUser = "cms_UrlAliasRemoveUser";
            private const string Proc_RemoveAliasesForGroup = "cms_UrlAliasRemoveGroup";
            private const string Proc_FixManualAliases = "cms_UrlAliasFixManual";
            private const string Proc_SetDefaultContentAlias = "cms_SetDefaultContentAlias";
            private const string Proc_SetDefaultUserAlias = "cms_SetDefaultUserAlias";
            private const string Proc_SetDefaultGroupAlias = "cms_SetDefaultGroupAlias";
            private const string Proc_ChangeTemplateForAliases = "cms_UrlAliasUpdateManual";
            private const string Proc_UpdateSiteIDForAliasMove = "cms_UrlAliasUpdateSiteIdForAliasMove";
            private const string Proc_UpdateAliasForContentExpire = "cms_UrlAliasExpireContent";

            /// <summary>
            /// The request information passed here supplies the connection string for every call.
            /// GetTargetWithFallback also reads the default content language from it.
            /// </summary>
            public AliasMappingDal(EkRequestInformation requestInformation) : base(requestInformation) { }

            /// <summary>
            /// Sends every field of the mapping to the save procedure in one call. P_MappingId is
            /// an in/out parameter, so the object passed in is updated in place with the id the
            /// database assigns when it had none.
            /// </summary>
            internal void Save(AliasData alias)
            {
                // Used as the initial value of the P_ReturnCd output parameter; the procedure's
                // return code is read back into it after execution.
                var ret = 0;
                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_SaveAlias;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            // In/out: carries the existing Id into the procedure and brings the
                            // assigned id back out for a new mapping.
                            cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("P_MappingId", alias.Id, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("P_ReturnCd", ret, DbType.Int32, 4));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasNm", alias.Alias, DbType.String, 255));
                            // A null or empty TargetURL is sent as an empty string, so the
                            // procedure receives "" rather than a null value for P_UrlTargetNm.
                            if (string.IsNullOrEmpty(alias.TargetURL))
                            {
                                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlTargetNm", "", DbType.String, 255));
                            }
                            else
                            {
                                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlTargetNm", alias.TargetURL, DbType.String, 255));
                            }
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_LanguageId", alias.LanguageId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_SiteId", alias.SiteId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_TargetId", alias.TargetId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_NodeId", alias.NodeId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_IsDefault", alias.IsDefault, DbType.Boolean, 2));
                            // The query string parameter allows up to 510 characters, twice the
                            // 255 allowed for the alias and target names.
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_QueryString", alias.QueryString, DbType.String, 510));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_QueryStringAction", alias.QueryStringAction, DbType.Int32, 4));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_IsEnabled", alias.IsEnabled, DbType.Boolean, 2));

                            // The connection is opened only after all parameters are built, so it
                            // stays open just for the single ExecuteNonQuery.
                            conn.Open();
                            cmd.ExecuteNonQuery();

                            // Only a new mapping (Id 0) takes the output id. For example, saving
                            // an alias with Id 0 for which the procedure sets P_MappingId to 57
                            // leaves alias.Id as 57, so the caller's object now refers to the
                            // stored row. A mapping that already had an id keeps it.
                            if (alias.Id == 0)
                            {
                                alias.Id = (long)cmd.Parameters["P_MappingId"].Value;
                            }

                            // The output parameter holds the procedure's return code only after
                            // execution, so it is read after ExecuteNonQuery.
                            ret = (int)cmd.Parameters["P_ReturnCd"].Value;
                        }
                    }
                }
                catch (SqlException ex)
                {
                    // Every SqlException raised here, not only a duplicate key, is logged and then
                    // surfaced to callers as a DuplicateDataException with no arguments. The SQL
                    // error details are therefore only in the log.
                    EkException.LogException(ex);
                    throw new DuplicateDataException();
                }
            }
            
            /// <summary>
            /// Removes a single mapping by its id. The parameter is a plain SqlParameter whose
            /// database type is inferred from the long value. SQL errors are logged and rethrown.
            /// </summary>
            internal void Delete(long Id)
            {
                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_DeleteAlias;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(new SqlParameter("P_UrlAliasMappingId", Id));
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }

            /// <summary>
            /// Routes deletion by target type. Only content items use languageId, so a content item
            /// loses its aliases for that one language, while a group or user loses all of its
            /// aliases. Target types not listed match no case, and no database call is made for
            /// them.
            /// </summary>
            internal void DeleteAliases(long targetId, EkEnumeration.TargetType targetType, int languageId)
            {
                switch (targetType)
                {
                    case EkEnumeration.TargetType.ContentItem:
                        this.DeleteContentAlias(targetId, languageId);
                        break;

                    case EkEnumeration.TargetType.Group:
                        this.DeleteGroupAliases(targetId);
                        break;

                    case EkEnumeration.TargetType.User:
                        this.DeleteUserAliases(targetId);
                        break;
                }
            }

            /// <summary>
            /// Removes the aliases of one content item in one language. SQL errors are logged and
            /// rethrown.
            /// </summary>
            private void DeleteContentAlias(long contentId, int languageId)
            {
                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_RemoveAliasesForContent;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_ContentId", contentId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_Language", languageId, DbType.Int32, 4));
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }

            /// <summary>
            /// Runs the manual-alias update procedure for a content item in one language. SQL
            /// errors are logged and rethrown to the caller.
            /// </summary>
            internal void UpdateContentTemplateForAliases(long Id, int languageId)
            {
                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_ChangeTemplateForAliases;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_ContentId", Id, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_LanguageId", languageId, DbType.Int32, 4));
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }

            /// <summary>
            /// Removes every alias tied to the given user id. SQL errors are logged and rethrown.
            /// </summary>
            private void DeleteUserAliases(long userId)
            {
                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_RemoveAliasesForUser;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_UserId", userId, DbType.Int64, 8));
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }

            /// <summary>
            /// Removes every alias tied to the given group id. SQL errors are logged and rethrown.
            /// </summary>
            private void DeleteGroupAliases(long groupId)
            {
                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_RemoveAliasesForGroup;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_GroupId", groupId, DbType.Int64, 8));
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }

            /// <summary>
            /// Runs the remove-all procedure with no parameters, so its scope is whatever that
            /// procedure deletes. SQL errors are logged and rethrown.
            /// </summary>
            internal void DeleteAll()
            {
                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_DeleteAllAliases;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }

            /// <summary>
            /// Fetches one mapping by id. If no row comes back, the caller gets a new, unpopulated
            /// AliasData rather than null. Because each row overwrites data, the last row wins if
            /// several are returned. SQL errors are logged and rethrown.
            /// </summary>
            internal AliasData GetItem(long Id)
            {
                var data = new AliasData();

                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_GetAlias;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlAliasMappingId", Id, DbType.Int64, 8));
                            
                            conn.Open();

                            // CommandBehavior.CloseConnection closes the connection when the
                            // reader is disposed. The outer using then disposes a connection that
                            // is already closed.
                            using (SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (reader.Read())
                                {
                                    data = this.GetAliasDataFromReader(reader);
                                }
                            }
                        }
                    }                    
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                    throw;
                }

                return data;
            }

            /// <summary>
            /// Resolves an alias name on a site and language to its mapping. A SqlException is
            /// logged but not rethrown, so the caller gets an empty AliasData both when nothing
            /// matches and when the query fails.
            /// </summary>
            internal AliasData GetTarget(string alias, long siteId, long langaugeId)
            {
                var data = new AliasData();

                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_GetTarget;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_AliasName", alias, DbType.String, 255));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_SiteId", siteId, DbType.Int64, 8));
                            // langaugeId is a long in the signature but is declared here as a
                            // four-byte Int32 parameter.
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_LanguageId", langaugeId, DbType.Int32, 4));
                            
                            conn.Open();

                            using (SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (reader.Read())
                                {
                                    data = this.GetAliasDataFromReader(reader);
                                }
                            }
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                }

                return data;
            }

            /// <summary>
            /// Like GetTarget, but also sends the site's default content language from
            /// RequestInformation as P_DefaultLangId alongside the requested language, so the
            /// procedure has both to choose from. As in GetTarget, the last row read wins, and a
            /// SqlException yields an empty AliasData.
            /// </summary>
            internal AliasData GetTargetWithFallback(string alias, long siteId, long langaugeId)
            {
                var data = new AliasData();
                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_GetTargetAndFallback;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasNm", alias, DbType.String, 255));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_SiteId", siteId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_DefaultLangId", this.RequestInformation.DefaultContentLanguage, DbType.Int32, 4));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_LanguageId", langaugeId, DbType.Int32, 4));
                            
                            conn.Open();
                            
                            using (SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (reader.Read())
                                {
                                    data = this.GetAliasDataFromReader(reader);
                                }
                            }
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                }

                return data;
            }

            /// <summary>
            /// Selects a list of UrlAlias mappings based on the criteria properties
            /// </summary>
            /// <param name="criteria"></param>
            /// <returns>A list of UrlAlias mappings based on the criteria properties</returns>
            internal List<AliasData> GetList(AliasCriteria criteria)
            {
                var data = new List<AliasData>();
                // The property-to-column map is rebuilt on each call and lets the criteria refer
                // to columns without knowing the table layout.
                var columnMap = this.GetColumnMap();

                try
                {
                    using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            // CommandText is not set here, so the command that runs is whatever
                            // criteria.PopulateCommand writes into cmd, built from the column map
                            // and the table name.
                            cmd.CommandTimeout = Config.SqlCommandTimeout;

                            criteria.PopulateCommand(cmd, columnMap, Table_AliasMappings);
                            
                            conn.Open();
                            
                            using (SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                // First result set: one mapping per row, kept in the order the
                                // query returns them.
                                while (reader.Read())
                                {
                                    data.Add(this.GetAliasDataFromReader(reader));
                                }

                                // The command must return a second result set whose first column
                                // holds the total row count. That count is stored in
                                // criteria.PagingInfo.TotalRecords so that the caller can page,
                                // and it can be larger than the number of rows returned in the
                                // first set.
                                reader.NextResult();
                                reader.Read();

                                criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Unlike the other methods, this catches any exception, including a missing
                    // second result set or a failed column read, and rethrows it after logging.
                    EkException.LogException(ex);
                    throw;
                }

                return data;
            }
            
            internal List<AliasData> GetList(AliasRuleCriteria criteria)
            {
                var data = new List<AliasData>();
                return data;
            }

            /// <summary>
            /// Returns the default alias of a content item in one language. If there is no row, or
            /// a SqlException is caught and logged, the result is a new, empty AliasData.
            /// </summary>
            internal AliasData GetContentAlias(long ContentId, int ContentLanguage)
            {
                var data = new AliasData();

                try
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_GetDefaultContentAlias;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_ContentId", ContentId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_LanguageId", ContentLanguage, DbType.Int32, 4));
                            
                            conn.Open();

                            using (SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (reader.Read())
                                {
                                    data = this.GetAliasDataFromReader(reader);
                                }
                            }
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                }

                return data;
            }

            /// <summary>
            /// Returns the default alias of a user, or an empty AliasData if there is no row or a
            /// SqlException occurs. This method sets no CommandTimeout, so the command runs with
            /// the provider's default timeout.
            /// </summary>
            internal AliasData GetUserAlias(long UserId)
            {
                var data = new AliasData();

                try
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_GetDefaultUserAlias;
                            cmd.CommandType = CommandType.StoredProcedure;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasUserId", UserId, DbType.Int64, 8));
                            
                            conn.Open();

                            using (SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (reader.Read())
                                {
                                    data = this.GetAliasDataFromReader(reader);
                                }
                            }
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                }

                return data;
            }

            /// <summary>
            /// Returns the default alias of a group, or an empty AliasData if there is no row or a
            /// SqlException occurs, which is logged but not rethrown.
            /// </summary>
            internal AliasData GetGroupAlias(long GroupId)
            {
                var data = new AliasData();
                
                try
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_GetDefaultGroupAlias;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasGroupId", GroupId, DbType.Int64, 8));
                            
                            conn.Open();

                            using (SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (reader.Read())
                                {
                                    data = this.GetAliasDataFromReader(reader);
                                }
                            }
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                }

                return data;
            }

            /// <summary>
            /// Makes the given alias id the default for a content item in one language. A
            /// SqlException is only logged, so callers get no sign that the call failed.
            /// </summary>
            internal void SetDefaultContentAlias(long TargetId, int LanguageId, long defaultAliasId)
            {
                try
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_SetDefaultContentAlias;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_ContentId", TargetId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_LanguageId", LanguageId, DbType.Int32, 4));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_AliasId", defaultAliasId, DbType.Int64, 8));
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                }
            }

            /// <summary>
            /// Makes the given alias id the default for a group. A SqlException is logged and not
            /// rethrown.
            /// </summary>
            internal void SetDefaultGroupAlias(long TargetId, long defaultAliasId)
            {
                try
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_SetDefaultGroupAlias;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_GroupId", TargetId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_AliasId", defaultAliasId, DbType.Int64, 8));
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                }
            }

            /// <summary>
            /// Makes the given alias id the default for a user. A SqlException is logged and not
            /// rethrown.
            /// </summary>
            internal void SetDefaultUserAlias(long TargetId, long defaultAliasId)
            {
                try
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_SetDefaultUserAlias;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_UserId", TargetId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_AliasId", defaultAliasId, DbType.Int64, 8));
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                }
            }

            /// <summary>
            /// Runs the fix-manual-aliases procedure for one content item, with no language
            /// parameter. SQL errors are logged and rethrown.
            /// </summary>
            internal void UpdateFolderIdForManualAliases(long contentId)
            {
                try
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_FixManualAliases;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("P_ContentId", contentId, DbType.Int64, 8));
        
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }

            /// <summary>
            /// Runs the site-id update procedure for the given folder id. SQL errors are logged and
            /// rethrown.
            /// </summary>
            internal void UpdateSiteIdForAliasMove(long folderID)
            {
                try
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_UpdateSiteIDForAliasMove;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;
                            
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("folderid", folderID, DbType.Int64, 8));
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();

                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }

            /// <summary>
            /// Updates the aliases of one content item in one language through the expire
            /// procedure. isRestored defaults to false; passing true sends p_isRestored as true for
            /// the same procedure. SQL errors are logged and rethrown.
            /// </summary>
            internal void UpdateAliasForContentExpire(long theContentId, int theLanguageId, bool isRestored = false)
            {
                try
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = Proc_UpdateAliasForContentExpire;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = Config.SqlCommandTimeout;

                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_ContentId", theContentId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_LanguageId", theLanguageId, DbType.Int32, 4));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_isRestored", isRestored, DbType.Boolean, 1));

                            conn.Open();
                            cmd.ExecuteNonQuery();

                        }
                    }
                }
                catch (SqlException ex)
                {
                    EkException.LogException(ex);
                    throw;
                }
            }

            /// <summary>
            /// Builds one AliasData from the reader's current row, reading columns by name. Any
            /// exception is logged and swallowed, so a failure partway through returns a partly
            /// filled object: fields read before the failure keep their values, and the rest stay
            /// at their defaults.
            /// </summary>
            private AliasData GetAliasDataFromReader(SqlDataReader reader)
            {
                var data = new AliasData();

                try
                {
                    data.Id = EkFunctions.ReadDbLong(reader["UrlAliasMappingId"]);
                    data.ConfigurationId = EkFunctions.ReadDbLong(reader["UrlAliasConfigId"]);
                    data.Alias = EkFunctions.ReadDbString(reader["urlaliasnm"]);
                    data.TargetURL = EkFunctions.ReadDbString(reader["urltargetnm"]);
                    // Makes the target a rooted path. "downloadAsset.aspx?id=5" contains the page
                    // name but not "workarea", so it becomes "/workarea/downloadAsset.aspx?id=5".
                    // "workarea/downloadAsset.aspx" and "about-us" just get a leading slash. A
                    // value already starting with "/" is left as it is.
                    if (!data.TargetURL.StartsWith("/"))
                        if (data.TargetURL.IndexOf("downloadAsset.aspx", StringComparison.OrdinalIgnoreCase) >= 0 && data.TargetURL.IndexOf("workarea", StringComparison.OrdinalIgnoreCase) < 0)
                            data.TargetURL = "/workarea/" + data.TargetURL;
                        else
                            data.TargetURL = "/" + data.TargetURL;
                    data.TargetId = EkFunctions.ReadDbLong(reader["TargetID"]);
                    // The stored AliasTypeID number is cast straight to AliasRuleType with no
                    // range check.
                    data.Type = (EkEnumeration.AliasRuleType)EkFunctions.ReadDbWholeNumber(reader["AliasTypeID"]);
                    // Content, folder and taxonomy aliases all resolve to content items. Any other
                    // rule type matches no case and leaves TargetType at its default value.
                    switch (data.Type)
                    {
                        case EkEnumeration.AliasRuleType.Content:
                        case EkEnumeration.AliasRuleType.Folder:
                        case EkEnumeration.AliasRuleType.Taxonomy:
                            data.TargetType = EkEnumeration.TargetType.ContentItem;
                            break;
                        case EkEnumeration.AliasRuleType.User:
                            data.TargetType = EkEnumeration.TargetType.User;
                            break;
                        case EkEnumeration.AliasRuleType.Group:
                            data.TargetType = EkEnumeration.TargetType.Group;
                            break;
                    }
                    // The language id is read as a whole number; the site and node ids are read as
                    // longs.
                    data.LanguageId = EkFunctions.ReadDbWholeNumber(reader["Languageid"]);
                    data.SiteId = EkFunctions.ReadDbLong(reader["SiteId"]);
                    data.NodeId = EkFunctions.ReadDbLong(reader["NodeID"]);
                    data.IsDefault = EkFunctions.ReadDbBool(reader["IsDefault"]);
                    data.QueryString = EkFunctions.ReadDbString(reader["QueryString"]);
                    // The query string action number is cast straight to QueryStringActionType,
                    // just as the alias type is above.
                    data.QueryStringAction = (EkEnumeration.QueryStringActionType)EkFunctions.ReadDbWholeNumber(reader["QueryStringAction"]);
                    data.IsEnabled = EkFunctions.ReadDbBool(reader["IsEnabled"]);
                }
                catch (Exception ex)
                {
                    EkException.LogException(ex);
                }

                return data;
            }

            /// <summary>
            /// Maps each AliasProperty to the mapping table column it is stored in, for GetList's
            /// criteria to use in its query. Any property the criteria looks up must have an entry
            /// here, and each name must match a column of the mapping table.
            /// </summary>
            private Dictionary<AliasProperty, string> GetColumnMap()
            {
                return new Dictionary<AliasProperty, string>
                {
                    { AliasProperty.Id, "UrlAliasMappingId" },
                    { AliasProperty.ConfigurationId, "UrlAliasConfigId" },
                    { AliasProperty.Alias, "urlaliasnm" },
                    { AliasProperty.TargetURL, "urltargetnm" },
                    { AliasProperty.LanguageId, "Languageid" },
                    { AliasProperty.SiteId, "SiteID" },
                    { AliasProperty.TargetId, "TargetID" },
                    { AliasProperty.NodeId, "NodeID" },
                    { AliasProperty.Type, "AliasTypeID" },
                    { AliasProperty.IsDefault, "IsDefault" },
                    { AliasProperty.QueryString, "QueryString" },
                    { AliasProperty.QueryStringAction, "QueryStringAction" },
                    { AliasProperty.IsEnabled, "IsEnabled" }
                };
            }
    }
}
