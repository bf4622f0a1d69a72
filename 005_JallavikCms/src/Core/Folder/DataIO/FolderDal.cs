/*
 * Reads folder records and sitemap breadcrumbs from SQL Server for the current request's user and
 * languages. GetList and GetAssignedFolders both map rows through GetFolderDataFromReader, so the
 * view and the taxonomy stored procedure must expose the same column names. GetColumnMap supplies
 * the property-to-column names that the criteria object uses to build its query against
 * cms_FolderListView. GetList also writes default filters into the caller's criteria and reads a
 * second result set for the total count. Each call opens and closes its own connection, using the
 * connection string, user id and languages from RequestInformation.
 */
namespace Jallavik.Cms.Core.Folder.DataIO
{
    using global::System.Collections.Generic;
    using global::System.Data;
    using global::System.Data.Common;
    using global::System.Data.SqlClient;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;

    internal class FolderDal : BaseBusinessDal
    {
        private const FolderProperty IsAllowedProperty = (FolderProperty)1100;

        public FolderDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        public List<FolderData> GetList(Criteria<FolderProperty> criteria)
        {
            // Visibility rule for signed-in users: non-private folders are always shown, and
            // private folders only where dbo.FolderIsAllowed returns 1 for this user. With UserId
            // 42 the fragment reads dbo.FolderIsAllowed(folder_id,42) = 1.
            string restrictAccess =
                "(private_content = 0 OR (private_content = 1 AND dbo.FolderIsAllowed(folder_id," + this.RequestInformation.UserId.ToString() + ") = 1)) ";

            List<FolderData> result = new List<FolderData>();
            Dictionary<FolderProperty, string> map = this.GetColumnMap();

            // Hidden folders are excluded by default, but a caller who already filters on
            // IsHiddenProperty keeps that filter. The filter is added to the passed criteria, so
            // this call changes the caller's object.
            if (criteria.FindFieldFilter(FolderProperty.IsHiddenProperty) == null)
            {
                criteria.RequiredFilterGroup.AddFilter(FolderProperty.IsHiddenProperty, CriteriaFilterOperator.EqualTo, false);
            }

            // UserId 0 is treated as anonymous: such users see only non-private folders unless the
            // caller already set a PrivateContent filter. Any other user gets the FolderIsAllowed
            // SQL, which replaces whatever RequiredFilterSql held before.
            if (this.RequestInformation.UserId == 0)
            {
                if (criteria.FindFieldFilter(FolderProperty.PrivateContent) == null)
                {
                    criteria.RequiredFilterGroup.AddFilter(FolderProperty.PrivateContent, CriteriaFilterOperator.EqualTo, false);
                }
            }
            else
            {
                criteria.RequiredFilterSql = restrictAccess;
            }

            try
            {
                using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        // PopulateCommand builds the command text and parameters for the view from
                        // the criteria, translating each FolderProperty through the column map.
                        criteria.PopulateCommand(cmd, map, "cms_FolderListView");

                        conn.Open();
                        // CloseConnection ties the connection to the reader, so disposing the
                        // reader also closes the connection.
                        using (var reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                result.Add(this.GetFolderDataFromReader(reader));
                            }

                            // The first result set holds the page of folders. The second is a
                            // single row whose first column is the total match count. The folder
                            // rows are read first, then the count is written back into
                            // criteria.PagingInfo for the caller's paging.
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

            return result;
        }

        /// <summary>
        /// Returns the folders linked to a taxonomy. An id of zero or less skips the database and
        /// returns an empty list.
        /// </summary>
        public List<FolderData> GetAssignedFolders(long taxonomyId)
        {
            List<FolderData> result = new List<FolderData>();

            try
            {
                if (taxonomyId > 0)
                {
                    using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (SqlCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandText = "cms_getallfoldersbytaxonomy";
                            // Size 8 matches the byte width of a BigInt.
                            cmd.Parameters.Add("@taxonomyid", SqlDbType.BigInt, 8).Value = taxonomyId;
                            conn.Open();
                            using (SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (reader.Read())
                                {
                                    result.Add(this.GetFolderDataFromReader(reader));
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return result;
        }

        /// <summary>
        /// Builds the breadcrumb trail for a folder, in the order the stored procedure returns its
        /// rows. Both the request's content language and the default content language are sent as
        /// parameters.
        /// </summary>
        public List<SitemapPath> GetSitemapPath(long folderId)
        {
            List<SitemapPath> result = new List<SitemapPath>();

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandText = "cms_GetFolderSitemapPath";

                        cmd.Parameters.Add(new SqlParameter("@FolderId", SqlDbType.BigInt) { Value = folderId });
                        cmd.Parameters.Add(new SqlParameter("@PreferredLanguageId", SqlDbType.Int) { Value = this.RequestInformation.ContentLanguage });
                        cmd.Parameters.Add(new SqlParameter("@DefaultLanguageId", SqlDbType.Int) { Value = this.RequestInformation.DefaultContentLanguage });
                        conn.Open();

                        using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                result.Add(this.GetSitemapPathFromReader(reader));
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return result;
        }

        #region Private Methods

        /// <summary>
        /// Maps each queryable FolderProperty to its column in cms_FolderListView. A new dictionary
        /// is built on every call.
        /// </summary>
        private Dictionary<FolderProperty, string> GetColumnMap()
        {
            Dictionary<FolderProperty, string> result = new Dictionary<FolderProperty, string>()
            {
                { FolderProperty.IdProperty, "folder_id" }
            ,   { FolderProperty.ParentIdProperty, "parent_id" }
            ,   { FolderProperty.NameProperty, "folder_name" }
            ,   { FolderProperty.DescriptionProperty, "folder_description" }
            ,   { FolderProperty.PrivateContent, "private_content" }
            ,   { FolderProperty.NameWithPathProperty, "FolderPath" }
            ,   { FolderProperty.FolderTypeProperty, "folder_type" }
            ,   { FolderProperty.IsDomainFolderProperty, "is_domain_folder" }
            ,   { FolderProperty.IsCommunityFolder, "is_community_folder" }
            ,   { FolderProperty.IsHiddenProperty, "hidden" }
            ,   { FolderProperty.InheritedProperty, "inherit_permissions" }
            ,   { FolderProperty.InheritedFromProperty, "inherit_permissions_from" }
            ,   { FolderProperty.XmlInheritedProperty, "inherit_xml" }
            ,   { FolderProperty.XmlInheritedFromProperty, "inherit_xml_from" }
            ,   { FolderProperty.StyleSheet, "style_sheet" }
            ,   { FolderProperty.ApprovalMethod, "approval_method" }
            ,   { FolderProperty.MetaInherited, "inherit_metadata" }
            ,   { FolderProperty.MetaInheritedFrom, "inherit_metadata_from" }
            ,   { FolderProperty.DomainStaging, "staginghost_domain_name" }
            ,   { FolderProperty.DomainProduction, "productionhost_domain_name" }
            ,   { FolderProperty.SitemapInherited, "inherit_sitemap" }
            ,   { FolderProperty.SitemapInheritedFrom, "inherit_sitemap_from" }
            ,   { FolderProperty.TaxonomyInherited, "inherit_taxonomy" }
            ,   { FolderProperty.TaxonomyInheritedFrom, "inherit_taxonomy_from" }
            ,   { FolderProperty.FlagInherited, "inherit_flag_def" }
            ,   { FolderProperty.FlagInheritedFrom, "inherit_flag_def_from" }
            ,   { FolderProperty.CategoryRequired, "category_required" }
            ,   { FolderProperty.HasChildren, "hasChildren" }
            ,   { FolderProperty.AliasInherited, "inherit_alias" }
            ,   { FolderProperty.AliasInheritedFrom, "inherit_alias_from" }
            ,   { FolderProperty.AliasRequie, "alias_required" }
            ,   { FolderProperty.TemplateFileName, "template_fileName" }
            ,   { FolderProperty.TemplateInherited, "inherit_template" }
            ,   { FolderProperty.TotalContent, "TotalContent" }
            ,   { FolderProperty.SearchableContent, "inherit_content_searchable" }
            ,   { FolderProperty.SearchableContentFrom, "inherit_content_searchable_from" }
            ,   { FolderProperty.IsSearchableContent, "is_content_searchable" }
            ,   { FolderProperty.DisplaySettings, "display_settings" }
            ,   { FolderProperty.DispalySettingsFrom, "inherit_display_settings_from" }
            ,   { FolderProperty.DisplaySettingsInherited, "inherit_display_settings" }
            ,   { FolderProperty.TemplateInheritedFrom, "inherit_template_from" }
            ,   { FolderProperty.FolderIdWithPathProperty, "FolderIdPath" }
            };

            return result;
        }

        /// <summary>
        /// Reads one breadcrumb row by column name. ContentLanguage and OrderLocation are read as
        /// whole numbers.
        /// </summary>
        private SitemapPath GetSitemapPathFromReader(DbDataReader reader)
        {
            SitemapPath result = new SitemapPath()
            {
                Description = EkFunctions.ReadDbString(reader["Description"])
            ,   FolderId = EkFunctions.ReadDbLong(reader["FolderId"])
            ,   Language = EkFunctions.ReadDbWholeNumber(reader["ContentLanguage"])
            ,   Order = EkFunctions.ReadDbWholeNumber(reader["OrderLocation"])
            ,   Title = EkFunctions.ReadDbString(reader["Title"])
            ,   Url = EkFunctions.ReadDbString(reader["Url"])
            };

            return result;
        }

        /// <summary>
        /// Copies one row into a FolderData by column name, so every column read here must exist in
        /// the result set or the reader's indexer throws. Most inheritance settings come as a pair:
        /// an inherit_ flag plus an _from folder id.
        /// </summary>
        private FolderData GetFolderDataFromReader(DbDataReader reader)
        {
            FolderData result = new FolderData();
            result.Id = EkFunctions.ReadDbLong(reader["folder_id"]);
            result.ParentId = EkFunctions.ReadDbLong(reader["parent_id"]);
            result.Name = EkFunctions.ReadDbString(reader["folder_name"]);
            result.Description = EkFunctions.ReadDbString(reader["folder_description"]);
            result.IsHidden = EkFunctions.ReadDbBool(reader["hidden"]);
            result.PrivateContent = EkFunctions.ReadDbBool(reader["private_content"]);
            result.NameWithPath = EkFunctions.ReadDbString(reader["FolderPath"]);
            result.FolderType = EkFunctions.ReadDbWholeNumber(reader["folder_type"]);
            result.FolderIdWithPath = EkFunctions.ReadDbString(reader["FolderIdPath"]);
            result.IsDomainFolder = EkFunctions.ReadDbBool(reader["is_domain_folder"]);
            result.IsHidden = EkFunctions.ReadDbBool(reader["hidden"]);
            // inherited info
            result.Inherited = EkFunctions.ReadDbBool(reader["inherit_permissions"]);
            result.InheritedFrom = EkFunctions.ReadDbLong(reader["inherit_permissions_from"]);
            result.XmlInherited = EkFunctions.ReadDbBool(reader["inherit_xml"]);
            result.XmlInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_xml_from"]);
            result.StyleSheet = EkFunctions.ReadDbString(reader["style_sheet"]);
            result.ApprovalMethod = EkFunctions.ReadDbWholeNumber(reader["approval_method"]);
            // inherit_metadata and inherit_sitemap are each read twice. They go once as whole
            // numbers into MetaInherited and SitemapInherited, and once as bools into
            // IsMetaInherited and IsSitemapInherited.
            result.MetaInherited = EkFunctions.ReadDbWholeNumber(reader["inherit_metadata"]);
            result.MetaInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_metadata_from"]);
            result.DomainStaging = EkFunctions.ReadDbString(reader["staginghost_domain_name"]);
            result.DomainProduction = EkFunctions.ReadDbString(reader["productionhost_domain_name"]);
            result.SitemapInherited = EkFunctions.ReadDbWholeNumber(reader["inherit_sitemap"]);
            result.SitemapInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_sitemap_from"]);
            result.TaxonomyInherited = EkFunctions.ReadDbBool(reader["inherit_taxonomy"]);
            result.TaxonomyInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_taxonomy_from"]);
            result.FlagInherited = EkFunctions.ReadDbBool(reader["inherit_flag_def"]);
            result.FlagInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_flag_def_from"]);
            result.IsCategoryRequired = EkFunctions.ReadDbBool(reader["category_required"]);
            result.HasChildren = EkFunctions.ReadDbBool(reader["hasChildren"]);
            result.AliasRequired = EkFunctions.ReadDbBool(reader["alias_required"]);
            result.AliasInherited = EkFunctions.ReadDbBool(reader["inherit_alias"]);
            result.AliasInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_alias_from"]);
            result.TemplateFileName = EkFunctions.ReadDbString(reader["template_fileName"]);
            result.IsMetaInherited = EkFunctions.ReadDbBool(reader["inherit_metadata"]);
            result.IsSitemapInherited = EkFunctions.ReadDbBool(reader["inherit_sitemap"]);
            result.IsTemplateInherited = EkFunctions.ReadDbBool(reader["inherit_template"]);
            // This value is not stored in the row. A folder counts as inheriting its style sheet
            // when style_sheet is null or empty, so a value of site.css gives false.
            result.IsStyleSheetInherited = string.IsNullOrEmpty(result.StyleSheet);
            result.TotalContent = EkFunctions.ReadDbWholeNumber(reader["TotalContent"]);
            result.IscontentSearchable = EkFunctions.ReadDbBool(reader["is_content_searchable"]);
            result.IsContentSearchableInherited = EkFunctions.ReadDbBool(reader["inherit_content_searchable"]);
            result.IsContentSearchableInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_content_searchable_from"]);
            result.DisplaySettings = EkFunctions.ReadDbWholeNumber(reader["display_settings"]);
            result.DisplaySettingsInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_display_settings_from"]);
            result.IsDisplaySettingsInherited = EkFunctions.ReadDbBool(reader["inherit_display_settings"]);
            result.TemplateInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_template_from"]);

            return result;
        }

        #endregion
    }
}
