/*
 * Drives the stored procedures that build, refresh and remove taxonomy-based URL aliases, for one
 * content item, one taxonomy or a whole alias configuration. Each public method opens its own
 * connection, runs one procedure with its ids and returns nothing. Most commands run with the
 * shared UrlAliasingConstants.SqlCommandTimeout instead of the default. Every method catches
 * SqlException, logs it through EkException.LogException and rethrows it, so the caller still gets
 * the error. The methods share no state besides the request information, and none of them needs
 * another to run first.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    internal class TaxonomyAliasDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        private const string Proc_GenerateTaxonomyAliasForContent = "cms_UrlAliasGenerateTaxAliasForContent";
        private const string Proc_UpdateTaxonomyAliasForContent = "cms_UrlAliasUpdateTaxonomyForContent";
        private const string Proc_RemoveTaxonomyAliasForContent = "cms_UrlAliasRemoveTaxAliasForContent";
        private const string Proc_GenerateTaxonomyAliasesForConfig = "cms_UrlAliasMapTaxonomy";
        private const string Proc_CreateTaxonomyAliases = "cms_UrlAliasReGenerateTaxAliases";
        private const string Proc_RemoveTaxonomyAliases = "cms_UrlAliasRemoveTaxonomy";
        private const string Proc_RegenerateTaxonomyAliasForContent = "cms_UrlAliasReGenContentTax";

        public TaxonomyAliasDal(Common.EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Maps taxonomy aliases for a whole alias configuration by configId, through the
        /// cms_UrlAliasMapTaxonomy procedure.
        /// </summary>
        [Obsolete("This function was obsoleted. Use CreateTaxonomyAliases function instead")]
        public void GenerateTaxonomyAliasesForConfiguration(long configId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_GenerateTaxonomyAliasesForConfig;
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
        /// Refreshes the taxonomy aliases of one content item in one language.
        /// </summary>
        public void UpdateTaxonomyAliasForContent(long contentId, int languageId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_UpdateTaxonomyAliasForContent;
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
        /// Creates the alias of one content item and language under one taxonomy; the taxonomy id
        /// is added first, then content and language.
        /// </summary>
        public void GenerateTaxonomyAliasesForContent(long contentId, int languageId, long taxonomyId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_GenerateTaxonomyAliasForContent;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_TaxonomyId", taxonomyId, DbType.Int64, 8));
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
        /// The reverse of GenerateTaxonomyAliasesForContent: it takes the same three ids and
        /// removes the alias of that content item under that taxonomy.
        /// </summary>
        public void RemoveTaxonomyAliasesForContent(long contentId, int languageId, long taxonomyId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_RemoveTaxonomyAliasForContent;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_TaxonomyId", taxonomyId, DbType.Int64, 8));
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
        /// Generates again the aliases of one taxonomy in one language; the attribute on
        /// GenerateTaxonomyAliasesForConfiguration points callers here.
        /// </summary>
        public void CreateTaxonomyAliases(long taxonomyId, int languageId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_CreateTaxonomyAliases;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_TaxonomyId", taxonomyId, DbType.Int64, 8));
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
        /// Removes the aliases of one taxonomy in one language.
        /// </summary>
        public void RemoveTaxonomyAliases(long taxonomyId, int languageId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_RemoveTaxonomyAliases;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_TaxonomyId", taxonomyId, DbType.Int64, 8));
                        // Unlike the other methods of this class, the language id is declared here
                        // as Int64 with size 8.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("p_LanguageId", languageId, DbType.Int64, 8));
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
        /// Regenerates the taxonomy aliases of one content item and language; no CommandTimeout is
        /// set, so the provider's default applies instead of the shared alias timeout.
        /// </summary>
        public void RegenerateAliases(long contentId, int languageId)
        {
            try
            {
                using (var cn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_RegenerateTaxonomyAliasForContent;
                        cmd.CommandType = CommandType.StoredProcedure;
                        // Unlike the folder version of RegenerateAliases, this procedure takes the
                        // p_ContentId and p_LanguageId names used by the other taxonomy
                        // procedures.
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
    }
}
