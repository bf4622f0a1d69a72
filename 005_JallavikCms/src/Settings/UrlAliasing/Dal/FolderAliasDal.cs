/*
 * Drives the stored procedures that build, refresh and remove folder-based URL aliases. Each
 * public method takes ids, opens its own connection, runs one procedure with them and returns
 * nothing. Most commands use the shared UrlAliasingConstants.SqlCommandTimeout, since a folder or
 * configuration can cover many items. Any SqlException is logged through EkException.LogException
 * and then rethrown unchanged, so callers still see the failure. The methods share no state
 * besides the request information, and no order of calls is enforced here.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    internal class FolderAliasDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        private const string Proc_GenerateFolderAliasForContent = "cms_UrlAliasGenerateFldrAliasForContent";
        private const string Proc_UpdateFolderAliasForContent = "cms_UrlAliasUpdateFolderForContent";
        private const string Proc_RemoveFolderAliases = "cms_UrlAliasRemoveFolder";
        private const string Proc_GenerateFolderAliasesForConfig = "cms_UrlAliasMapFolder";
        private const string Proc_CreateFolderAliases = "cms_UrlAliasReGenerateFldrAliases";
        private const string Proc_RegenerateFolderAliasForContent = "cms_UrlAliasReGenContentFldr";

        public FolderAliasDal(Common.EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Maps folder aliases for a whole alias configuration, identified by configId.
        /// </summary>
        public void GenerateFolderAliasesForConfiguration(long configId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_GenerateFolderAliasesForConfig;
                        cmd.CommandType = CommandType.StoredProcedure;
                        // Replaces the provider's default timeout with the shared alias timeout.
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_AliasConfigId", configId, DbType.Int64, 8));
                        cn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                Cms.EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Refreshes the folder alias of one content item in one language.
        /// </summary>
        public void UpdateFolderAliasForContent(long contentId, int languageId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_UpdateFolderAliasForContent;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_ContentId", contentId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_LanguageId", languageId, DbType.Int64, 4));
                        cn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                Cms.EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Creates the folder alias of one content item and language inside the given folder.
        /// </summary>
        public void GenerateFolderAliasesForContent(long contentId, int languageId, long folderId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_GenerateFolderAliasForContent;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_FolderId", folderId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_ContentId", contentId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_LanguageId", languageId, DbType.Int32, 4));
                        cn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                Cms.EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Removes the aliases tied to one folder.
        /// </summary>
        public void RemoveFolderAliases(long folderId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_RemoveFolderAliases;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_FolderId", folderId, DbType.Int64, 8));
                        cn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                Cms.EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Generates the aliases of one folder again from its id; this procedure's parameter is
        /// named p_folderId in lower camel case.
        /// </summary>
        public void CreateFolderAliases(long folderId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_CreateFolderAliases;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_folderId", folderId, DbType.Int64, 8));
                        cn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                Cms.EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Regenerates the folder alias of one content item and language; no CommandTimeout is set,
        /// so the provider's default applies instead of the shared alias timeout.
        /// </summary>
        public void RegenerateAliases(long contentId, int languageId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_RegenerateFolderAliasForContent;
                        cmd.CommandType = CommandType.StoredProcedure;
                        // This procedure takes p_content_id and p_content_language, not the
                        // p_ContentId and p_LanguageId names the other procedures use.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_content_id", contentId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_content_language", languageId, DbType.Int32, 4));
                        cn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                Cms.EkException.LogException(ex);
                throw;
            }
        }
    }
}
