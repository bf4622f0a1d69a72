/*
 * Builds paged SQL Server queries that read content items, revisions, their metadata and assigned
 * taxonomy, and maps the rows to ContentData objects. The public list methods pick a view and a
 * column map, then all pass through GetList<T,P>. That method reads flags from the criteria
 * (recursive folder, metadata, locale fallback), adds default published and archived filters, gets
 * SQL from BuildSelectQuery, runs it and maps each result set in turn. BuildSelectQuery fills a
 * string.Format template from GetReadableContentSql. The criteria object is changed in place along
 * the way, so filters added or removed by one call remain on it afterwards.
 */
namespace Jallavik.Cms.Core.Content.DataIO
{
    using Common;
    using Jallavik.ASM.AssetConfig;
    using Jallavik.Cms.BusinessObjects.Content.DAL;
    using Jallavik.Cms.Common;
    using static Jallavik.Cms.Common.EkEnumeration;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Interfaces.Context;
    using global::System;
    using global::System.Collections.Generic;
    using global::System.Data;
    using global::System.Data.Common;
    using global::System.Data.SqlClient;
    using global::System.Linq;
    using global::System.Linq.Expressions;
    using global::System.Text;
    using global::System.Xml.Serialization;

    /// <summary>
    /// Provides support for retrieving content data
    /// </summary>
    internal class ContentDal : BaseBusinessDal
    {
        /// <summary>
        /// Published content list view; the locale fallback join uses a literal with the same name
        /// for non-collection tables outside preview mode.
        /// </summary>
        private const string View_ContentList = "ContentListView";
        /// <summary>
        /// Preview counterpart of View_ContentList, queried by the preview list methods with
        /// previewMode set, which skips the default published filter.
        /// </summary>
        private const string View_ContentListPreview = "ContentPreviewListView";
        /// <summary>
        /// The collection views expose order_loc, which GetContentCollectionColumnMap maps to
        /// CollectionOrder; their names contain "collection", so the locale fallback join reuses
        /// the same view.
        /// </summary>
        private const string View_ContentCollectionList = "ContentCollectionListView";
        /// <summary>
        /// Preview form of the collection view, used by GetPreviewList(ContentCollectionCriteria).
        /// </summary>
        private const string View_ContentCollectionListPreview = "ContentCollectionPreviewListView";
        private const string View_ContentAssetListView = "ContentAssetListView";
        /// <summary>
        /// History view read by GetContentRevisionList; that call takes the history path, where the
        /// criteria's PopulateCommand prepares the command instead of the readable-content
        /// template.
        /// </summary>
        private const string View_ContentRevisionView = "cms_ContentRevisionListView";
        /// <summary>
        /// Stored procedure run by GetAssignedTaxonomyList with content id, language id and a type
        /// argument.
        /// </summary>
        private const string Proc_GetAllAssignedCategory = "cms_getallassignedcategory";
        /// <summary>
        /// When either the request user or the caller equals this id, BuildSelectQuery skips the
        /// per-user dbo.IsAllowed check and only requires private &gt; = 0.
        /// </summary>
        private const long AnalyticsUserId = EkConstants.InternalAdmin;
        /// <summary>
        /// Column list shared by every readable-content query. It begins with " ," because the
        /// template places it directly after the content_id column. GetCommonSqlQuery also searches
        /// it for ",name," to decide which extra mapped columns still need projecting, so the
        /// comma-separated form matters.
        /// </summary>
        private string BaseContentTableSelectListSubQuery = " ,content_title,content_language,content_status,date_created,user_id,last_edit_lname,last_edit_fname,last_edit_date,last_edit_comment,content_teaser,Folder_Id,template_id,Folder_Name,Inherit_Permissions,Inherit_Permissions_From,Inherit_xml,Inherit_xml_From,Private_Content,Folder_Private_Content,Content_Type,Content_SubType,ExternalContentTypeId,Content_Text,Content_html,Asset_Id,Asset_Version,FileName,Private,Language_Name,go_live,end_date,searchable,FolderPath,staginghost_domain_name,productionhost_domain_name,AliasLink,xml_config_id,image,published,end_date_action,template_name,template_filename,handle,Path";
        /// <summary>
        /// Placeholder that TransformSubClause writes in place of content_id inside sub-clause
        /// filter values. It does not contain the text content_id, so the contentTbl. qualification
        /// in BuildSelectQuery passes over it, and a later replace turns it back into a bare
        /// content_id.
        /// </summary>
        private const string SubClauseContentIdKey = "contentid_sub";

        /// <summary>
        /// Initializes a new instance of the <see cref="ContentDal"/> class.
        /// </summary>
        /// <param name="requestInformation">The Request Information.</param>
        public ContentDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Gets a collection of <see cref="ContentData"/>.
        /// </summary>
        /// <param name="criteria">The <see cref="Criteria{T}"/> which specifies the sort and filtering preferences.</param>
        /// <returns>A collection of <see cref="ContentData"/>.</returns>
        public List<ContentData> GetPreviewList(Criteria<ContentProperty> criteria)
        {
            // if we need to pass a parent id uses the Collection Criteria
            if (criteria is ContentCollectionCriteria)
            {
                // Collection criteria need the collection view and the order_loc column, so they
                // go to the dedicated overload.
                return this.GetPreviewList((ContentCollectionCriteria)criteria);
            }
            var columnMap = this.GetContentColumnMap();
            // previewMode true makes SetDefaultsOnCriteria leave out the published = true filter
            // and selects preview metadata SQL when metadata is requested.
            return this.GetList(criteria, false, View_ContentListPreview, columnMap, true);
        }

        /// <summary>
        /// Gets a collection of <see cref="ContentData"/>.
        /// </summary>
        /// <param name="criteria">The <see cref="Criteria{T}"/> which specifies the sort and filtering preferences.</param>
        /// <returns>A collection of <see cref="ContentData"/>.</returns>
        public List<ContentData> GetList(Criteria<ContentProperty> criteria)
        {
            // if we need to pass a parent id uses the Collection Criteria
            if (criteria is ContentCollectionCriteria)
            {
                // Collection criteria are routed to the overload that maps CollectionOrder and
                // queries the collection view.
                return this.GetList((ContentCollectionCriteria)criteria);
            }

            var columnMap = this.GetContentColumnMap();
            // filterNonReadableContent is false, so rows are limited only by the private-content
            // check and not by dbo.CanReadContent.
            return this.GetList(criteria, false, View_ContentList, columnMap);
        }

        /// <summary>
        /// Gets a collection of <see cref="ContentData"/>.
        /// </summary>
        /// <param name="criteria">The <see cref="ContentCollectionCriteria"/> which specifies the sort and filtering preferences.</param>
        /// <returns>A collection of <see cref="ContentData"/>.</returns>
        public List<ContentData> GetList(ContentCollectionCriteria criteria)
        {
            // OrderByField is set on the caller's own criteria object; the finally block swaps
            // CollectionOrder back to Id whether the query returns or throws, including when the
            // caller had chosen CollectionOrder directly.
            try
            {
                var columnMap = this.GetContentCollectionColumnMap();
                if (criteria.OrderByCollectionOrder)
                {
                    // CollectionOrder maps to order_loc through GetContentCollectionColumnMap, so
                    // ROW_NUMBER numbers the rows in the collection's stored order.
                    criteria.OrderByField = ContentProperty.CollectionOrder;
                }

                return this.GetList(criteria, false, View_ContentCollectionList, columnMap);
            }
            finally
            {
                if (criteria.OrderByField == ContentProperty.CollectionOrder)
                {
                    criteria.OrderByField = ContentProperty.Id;
                }
            }
        }

        /// <summary>
        /// Gets a collection of preview <see cref="ContentData"/>.
        /// </summary>
        /// <param name="criteria">The <see cref="ContentCollectionCriteria"/> which specifies the sort and filtering preferences.</param>
        /// <returns>A collection of <see cref="ContentData"/>.</returns>
        public List<ContentData> GetPreviewList(ContentCollectionCriteria criteria)
        {
            // Same sort-field handling as GetList(ContentCollectionCriteria): CollectionOrder is
            // only set for the duration of the query and replaced by Id afterwards.
            try
            {
                var columnMap = this.GetContentCollectionColumnMap();
                if (criteria.OrderByCollectionOrder)
                {
                    criteria.OrderByField = ContentProperty.CollectionOrder;
                }

                // Queries the collection preview view with previewMode true, so no default
                // published filter is added.
                return this.GetList(criteria, false, View_ContentCollectionListPreview, columnMap, true);
            }
            finally
            {
                if (criteria.OrderByField == ContentProperty.CollectionOrder)
                {
                    criteria.OrderByField = ContentProperty.Id;
                }
            }
        }

        /// <summary>
        /// Returns a collection based on the specified criteria
        /// </summary>
        /// <param name="criteria">The Critera.</param>
        /// <param name="filterNonReadableContent">Indicates if non-readable content should be filtered from the resulting collection.</param>
        /// <param name="tableName">The Table name.</param>
        /// <param name="columnMap">The Column Map.</param>
        /// <returns>A collection of content data.</returns>
        ///
        public List<ContentData> GetList(Criteria<ContentProperty> criteria,
                                            bool filterNonReadableContent,
                                            string tableName,
                                            Dictionary<ContentProperty, string> columnMap,
                                            bool previewMode = false)
        {
            return this.GetList<ContentData>(criteria, filterNonReadableContent, tableName, columnMap, previewMode);
        }

        /// <summary>
        /// Returns a collection based on the specified criteria
        /// </summary>
        /// <param name="criteria">The Critera.</param>
        /// <returns>A collection of <see cref="ContentRevisionData"/>.</returns>
        /// 
        public List<ContentRevisionData> GetContentRevisionList(ContentRevisionCriteria criteria)
        {
            // Revision queries use their own property enum, so this map translates
            // ContentRevisionProperty values to history-view columns.
            var columnMap = GetRevisionColumnMap();

            //handle variances in primary and foreign tables for content_type and archive/published properties
            CriteriaFilterGroup<ContentRevisionProperty> published = new CriteriaFilterGroup<ContentRevisionProperty>() { Condition = LogicalOperation.Or };
            // Each of the two groups ORs the property equal to true with the same property equal
            // to false; IsArchived gets the same pair below.
            published.AddFilter(ContentRevisionProperty.IsPublished, CriteriaFilterOperator.EqualTo, true);
            published.AddFilter(ContentRevisionProperty.IsPublished, CriteriaFilterOperator.EqualTo, false);

            CriteriaFilterGroup<ContentRevisionProperty> archive = new CriteriaFilterGroup<ContentRevisionProperty>() { Condition = LogicalOperation.Or };
            archive.AddFilter(ContentRevisionProperty.IsArchived, CriteriaFilterOperator.EqualTo, true);
            archive.AddFilter(ContentRevisionProperty.IsArchived, CriteriaFilterOperator.EqualTo, false);

            //required filtering criteria for this particular data access layer function
            criteria.RequiredFilterGroup.AddFilter(ContentRevisionProperty.ContentType, CriteriaFilterOperator.EqualTo, CMSContentType.Content);

            //add the groups only
            criteria.FilterGroups.Add(published);
            // These additions change the caller's criteria; calling the method twice with the same
            // object adds both groups and the content-type filter a second time.
            criteria.FilterGroups.Add(archive);

            // The last false is useReadableContent, which sends GetList<T,P> down the history
            // path: BuildSelectQuery calls criteria.PopulateCommand and the SQL string it returns
            // is not assigned to the command.
            return this.GetList<ContentRevisionData, ContentRevisionProperty>(criteria, false,
                View_ContentRevisionView,
                columnMap,
                                 ContentRevisionProperty.FolderId,
                                 ContentRevisionProperty.LanguageId,
                                 ContentRevisionProperty.ContentType,
                                 ContentRevisionProperty.IsPublished,
                                 ContentRevisionProperty.IsArchived,
                                 false);
        }

        /// <summary>
        /// GetContentDataFromReader reads several of these columns by name (history_id,
        /// approved_ids, history_comment, date_inserted, user_firstname, user_lastname), so
        /// renaming a column here means changing the reader as well.
        /// </summary>
        private Dictionary<ContentRevisionProperty, string> GetRevisionColumnMap()
        {
            return new Dictionary<ContentRevisionProperty, string>
                   {
                       {ContentRevisionProperty.Id,"content_id"},
                       { ContentRevisionProperty.HistoryId, "history_id" },
                       { ContentRevisionProperty.Title, "content_title" },
                       { ContentRevisionProperty.Html, "content_html" },
                       { ContentRevisionProperty.Status, "content_status" },
                       { ContentRevisionProperty.HistoryComment, "history_comment" },
                       { ContentRevisionProperty.DateHistoryInserted, "date_inserted" },
                       { ContentRevisionProperty.DateCreated, "date_created" },
                       { ContentRevisionProperty.DateModified, "date_modified" },
                       { ContentRevisionProperty.FirstName, "user_firstname" },
                       { ContentRevisionProperty.LastName, "user_lastname" },
                       { ContentRevisionProperty.LanguageId, "content_language" },
                       { ContentRevisionProperty.FolderId, "folder_id" },
                       { ContentRevisionProperty.GoLiveDate, "go_live" },
                       { ContentRevisionProperty.ContentText, "content_text" },
                       { ContentRevisionProperty.Teaser, "content_teaser" },
                       { ContentRevisionProperty.EndDate, "end_date" },
                       { ContentRevisionProperty.ApprovedIds, "approved_ids" },
                       { ContentRevisionProperty.EndDateAction, "end_date_action" },
                       { ContentRevisionProperty.AssetId, "asset_id" },
                       { ContentRevisionProperty.AssetVersion, "asset_version" },
                       { ContentRevisionProperty.UserId, "user_id" },
                       { ContentRevisionProperty.ManualAlias, "manual_alias" },
                       { ContentRevisionProperty.XmlConfigId, "xml_config_id" }, 
                       { ContentRevisionProperty.TemplateConfigId, "template_id" }, 
                       { ContentRevisionProperty.Image, "image" }, 
                       { ContentRevisionProperty.DisplayDate, "display_name" }, 
                       { ContentRevisionProperty.ContentType, "content_type" }, 
                       { ContentRevisionProperty.IsArchived, "IsArchived" }, 
                       { ContentRevisionProperty.IsPublished, "IsPublished" }, 
                   };
        }

        /// <summary>
        /// Determines whether the preview list for the specified criteria contains private content.
        /// </summary>
        /// <param name="criteria">The Critera.</param>
        /// <returns>True if private content exists; otherwise false.</returns>
        public bool DoesPrivateContentExistPreviewList(Criteria<ContentProperty> criteria)
        {
            // RequiredFilterSql and the page size are saved so the probe query can change them and
            // put them back afterwards.
            string originalSQFilter = criteria.RequiredFilterSql;
            int originalRecordsPerPageValue = criteria.PagingInfo.RecordsPerPage;
            if (!string.IsNullOrEmpty(criteria.RequiredFilterSql))
            {
                // Existing SQL is wrapped in parentheses before AND so its own operators keep
                // their grouping; e.g. "a = 1 OR b = 2" becomes "(a = 1 OR b = 2) AND private =
                // 1".
                criteria.RequiredFilterSql = @"(" + criteria.RequiredFilterSql + @") AND ";
            }
            // With no existing filter the result is just "private = 1".
            criteria.RequiredFilterSql += "private = 1";
            // One row is enough to answer the question, so the page is cut to a single record.
            criteria.PagingInfo.RecordsPerPage = 1;
            var columnMap = this.GetContentColumnMap();
            List<ContentData> contentWithPrivateStatusList =
                this.GetList<ContentData, ContentProperty>(criteria, false, View_ContentListPreview, columnMap,
                             ContentProperty.FolderId,
                             ContentProperty.LanguageId,
                             ContentProperty.ContentType,
                             ContentProperty.IsPublished,
                             ContentProperty.IsArchived,
                        /*useReadableContent*/ true, /*previewMode*/ true, /*dynamicMapFunction*/ null, /*avoidCountSQL*/ true);

            // Only RequiredFilterSql and RecordsPerPage are put back; the published and archived
            // filters GetList adds, and any folder filter it removes for a recursive call, stay as
            // GetList left them.
            criteria.RequiredFilterSql = originalSQFilter;
            criteria.PagingInfo.RecordsPerPage = originalRecordsPerPageValue;
            return DoesPrivateContentExistInList(contentWithPrivateStatusList);
        }



        /// <summary>
        /// Determines whether the content list for the specified criteria contains private content.
        /// </summary>
        /// <param name="criteria">The Critera.</param>
        /// <returns>True if private content exists; otherwise false.</returns>
        public bool DoesPrivateContentExist(Criteria<ContentProperty> criteria)
        {
            string originalSQFilter = criteria.RequiredFilterSql;
            int originalRecordsPerPageValue = criteria.PagingInfo.RecordsPerPage;
            if (!string.IsNullOrEmpty(criteria.RequiredFilterSql))
            {
                criteria.RequiredFilterSql = @"(" + criteria.RequiredFilterSql + @") AND ";
            }
            criteria.RequiredFilterSql += "private = 1";
            criteria.PagingInfo.RecordsPerPage = 1;
            var columnMap = this.GetContentColumnMap();
            List<ContentData> contentWithPrivateStatusList =
                this.GetList<ContentData, ContentProperty>(criteria, false, View_ContentList, columnMap,
                             ContentProperty.FolderId,
                             ContentProperty.LanguageId,
                             ContentProperty.ContentType,
                             ContentProperty.IsPublished,
                             ContentProperty.IsArchived,
                             avoidCountSQL: true);
            // Same probe against View_ContentList, with useReadableContent and previewMode at
            // their defaults, so the default published filter applies unless the request is in
            // preview mode; avoidCountSQL leaves out the count and metadata SQL.
            criteria.RequiredFilterSql = originalSQFilter;
            criteria.PagingInfo.RecordsPerPage = originalRecordsPerPageValue;
            return DoesPrivateContentExistInList(contentWithPrivateStatusList);
        }

        private bool DoesPrivateContentExistInList(List<ContentData> list)
        {
            // A null or empty list both mean no private content was found.
            if (list != null && list.Any())
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns a collection based on the specified criteria
        /// </summary>
        /// <param name="criteria">The Critera.</param>
        /// <param name="filterNonReadableContent">Indicates if non-readable content should be filtered from the resulting collection.</param>
        /// <param name="tableName">The Table name.</param>
        /// <param name="columnMap">The Column Map.</param>
        /// <returns>A collection of content data.</returns>
        ///
        public List<T> GetList<T>(Criteria<ContentProperty> criteria,
                                            bool filterNonReadableContent,
                                            string tableName,
                                            Dictionary<ContentProperty, string> columnMap,
                                            bool previewMode = false) where T : ContentData, new()
        {
            // Passes the ContentProperty members that play the folder, language, type, published
            // and archived roles; useReadableContent stays true, so the readable-content template
            // is used.
            return this.GetList<T, ContentProperty>(criteria,
                filterNonReadableContent,
                tableName,
                columnMap,
                ContentProperty.FolderId,
                ContentProperty.LanguageId,
                ContentProperty.ContentType,
                ContentProperty.IsPublished,
                ContentProperty.IsArchived,
                previewMode:previewMode);
        }

        /// <summary>
        /// Returns a collection based on the specified criteria
        /// </summary>
        /// <param name="criteria">The Critera.</param>
        /// <param name="filterNonReadableContent">Indicates if non-readable content should be filtered from the resulting collection.</param>
        /// <param name="tableName">The Table name.</param>
        /// <param name="columnMap">The Column Map.</param>
        /// <returns>A collection of content data.</returns>
        ///
        public List<T> GetList<T,P>(Criteria<P> criteria,
                                            bool filterNonReadableContent,
                                            string tableName,
                                            Dictionary<P, string> columnMap,
                                            P folderIdProperty,
                                            P languageIdProperty,
                                            P contentTypeProperty,
                                            P isPublishedProperty,
                                            P isArchivedProperty,
                                            bool useReadableContent = true,
                                            bool previewMode = false,
                                            Func<T, DbDataReader, T> dynamicMapFunction = null,
                                            bool avoidCountSQL = false)
            where T : ContentData, new()
        {

            // Any exception is logged and rethrown unchanged, so callers still see the same error.
            try
            {
                List<T> contentList = new List<T>();

                long folderId = 0;
                bool useLocaleFallbackChain = false;
                bool returnMetadata = false;
                bool isRecursiveFolderCall = false;
                bool isDerivedClass = false;
                // useReadableContent false switches to the history path, where the criteria
                // populates the command itself and no readable-content template or private filter
                // is built.
                bool useContentHistoryTable = (!useReadableContent);

                //Get the filter folder IDs and remove the recursative flag from the criteria
                isRecursiveFolderCall = getIsRecursiveFolderCall<P>(criteria, folderIdProperty, out folderId);

                //Get the returnMetadata flag
                returnMetadata = getReturnMetadata<P>(criteria);

                //Get the useLocaleFallbackChain flag
                useLocaleFallbackChain = GetUseLocaleFallbackChain<P>(criteria, languageIdProperty);
                if (useLocaleFallbackChain)
                {
                    // The fallback SQL qualifies content_id with contentTbl; sub-clause values are
                    // shielded first with SubClauseContentIdKey so they keep the bare column name.
                    criteria = TransformSubClause<P>(criteria);
                }

                //Set the default, isPublished and isArchived filters
                criteria = SetDefaultsOnCriteria<P>(criteria, isPublishedProperty, isArchivedProperty, previewMode);

                ///Set a flag for if This is a derived Class
                isDerivedClass = GetIsDerivedClass<P>(criteria);

                // The connection is opened only after the SQL is built;
                // CommandBehavior.CloseConnection on the reader together with the using blocks
                // closes it.
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // BuildSelectQuery also writes to the criteria's paging: a page below 1
                        // becomes 1 and a non-positive page size becomes int.MaxValue - 1.
                        var tempSql = BuildSelectQuery<T,P>(command,
                            criteria,
                            columnMap,
                            tableName,
                            folderId,
                            useLocaleFallbackChain,
                            useContentHistoryTable,
                            filterNonReadableContent,
                            isRecursiveFolderCall,
                            returnMetadata,
                            previewMode,
                            isDerivedClass,
                            contentTypeProperty,
                            avoidCountSQL);

                        command.CommandType = CommandType.Text;
                        // Only the readable-content path assigns CommandText here.
                        if (!useContentHistoryTable)
                        {
                            command.CommandText = tempSql;
                        }

                        connection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // The first result set holds the requested page of rows; it is mapped
                            // and deduplicated before the reader moves on.
                            contentList = this.GetListResultSet<T>(reader, dynamicMapFunction);

                            // The second result set is the template's count query; with
                            // avoidCountSQL the count part was cut off, so TotalRecords is left
                            // untouched.
                            if (reader.NextResult() && !avoidCountSQL)
                            {
                                reader.Read();
                                // The count query applies only the criteria WHERE (slot {3}), not
                                // the private-content or CanReadContent checks that the data query
                                // gets through slot {4}.
                                criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                            }

                            // Metadata is the result set after the count; InjectMetaResultSet
                            // advances to it itself.
                            if (returnMetadata)
                            {
                                this.InjectMetaResultSet<T>(reader, contentList);
                            }
                        }
                    }
                }

                return contentList;
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns the SQL text for GetList&lt;T,P&gt;, while GenerateSql or PopulateCommand puts
        /// the criteria's parameters on dbCommand. The readable template is formatted with {0}
        /// first row, {1} last row, {2} ORDER BY, {3} WHERE and {4} WHERE plus access checks, and a
        /// metadata query may be appended after it.
        /// </summary>
        private string BuildSelectQuery<T,P>(SqlCommand dbCommand,
                                            Criteria<P> criteria,
                                            Dictionary<P, string> columnMap,
                                            string tableName,
                                            long folderId,
                                            bool useLocaleFallbackChain,
                                            bool useContentHistoryTable,
                                            bool filterNonReadableContent,
                                            bool isRecursiveFolderCall,
                                            bool returnMetadata,
                                            bool previewMode,
                                            bool isDerivedClass,
                                            P contentTypeProperty,
                                            bool avoidCountSQL = false)

            where T : ContentData, new()
        {

            StringBuilder sql = new StringBuilder();
            string dataSQL = null;
            string whereClause = "";
            string privateStatus;
            string orderByClause = "";

            if (!useContentHistoryTable)
            {
                // The recursive folder join needs the folder id; otherwise 0 is passed and no join
                // is emitted.
                long folderIDForAppType = isRecursiveFolderCall ? folderId : 0;
                dataSQL = GetReadableContentSql<P>(tableName, isRecursiveFolderCall, folderIDForAppType, useLocaleFallbackChain, columnMap, previewMode);
            }

            // Called before GenerateSql because it removes Asset and ContentUnion type filters
            // from criteria and returns range SQL for them, so the generated WHERE does not
            // contain them as well.
            string contentTypeWhereClause = GetContentTypeWhereClause(criteria, contentTypeProperty);

            if (!useContentHistoryTable)
            {
                // GenerateSql returns the WHERE and ORDER BY bodies without their keywords.
                criteria.GenerateSql(dbCommand, columnMap, out whereClause, out orderByClause);
            }
            else
            {
                criteria.PopulateCommand(dbCommand, columnMap, tableName);
            }

            if (whereClause.Length > 0)
            {
                whereClause = " WHERE " + whereClause;

                // A trailing connector is cut off, e.g. " WHERE a = 1 and " becomes " WHERE a =
                // 1"; the search runs on a lowercased copy, but the index is applied to the
                // unchanged text, which has the same length.
                if (whereClause.ToLowerInvariant().EndsWith(" and "))
                {
                    whereClause = whereClause.Substring(0, whereClause.ToLowerInvariant().LastIndexOf(" and "));
                }
            }

            if (contentTypeWhereClause.Length > 0)
            {
                // The type condition is ANDed in parentheses, e.g. " WHERE x = 1 and (content_type
                // >= 100 AND content_type <= 1099)".
                whereClause = whereClause + @" and (" + contentTypeWhereClause + ")";
            }

            if (orderByClause.Length > 0)
            {
                orderByClause = " ORDER BY " + orderByClause;
            }
            else
            {
                // ROW_NUMBER needs an OVER ordering, so content_id is used when the criteria has
                // no sort.
                orderByClause = " ORDER BY content_id ";
            }

            if (useLocaleFallbackChain)
            {
                // In the fallback query both contentTbl and the ranked list subquery have
                // content_id, so every occurrence is qualified; this step also lowercases the
                // whole clause, literals included.
                whereClause = whereClause.ToLowerInvariant().Replace("content_id", "contentTbl.content_id");
                // Runs after the qualification, so sub-clause values shielded by
                // TransformSubClause come back as a bare content_id.
                whereClause = whereClause.ToLowerInvariant().Replace(SubClauseContentIdKey, "content_id");
                orderByClause = orderByClause.ToLowerInvariant().Replace("content_id", "contentTbl.content_id");

                // A sub-query against cms_contentmetadatalistview must keep its own unqualified
                // content_id, so the qualification is undone for that text.
                if (whereClause.ToLowerInvariant().Contains("contenttbl.content_id from cms_contentmetadatalistview"))
                {
                    whereClause = whereClause.ToLowerInvariant().Replace("contenttbl.content_id from cms_contentmetadatalistview", "content_id from cms_contentmetadatalistview");
                }
            }

            // privateStatus becomes the data query's WHERE (slot {4}): either a new WHERE or the
            // criteria WHERE followed by "and".
            if (whereClause == "")
            {
                privateStatus = " WHERE ";
            }
            else
            {
                privateStatus = whereClause + @" and ";
            }

            if (!useContentHistoryTable)
            {
                // Other users see public rows plus private rows for which dbo.IsAllowed returns 1
                // for their id, content and language; the user id is written into the SQL as a
                // number.
                if (m_objRI.UserId != AnalyticsUserId && m_objRI.CallerId != AnalyticsUserId)
                {
                    privateStatus = privateStatus + " (private = 0 OR (private = 1 AND dbo.IsAllowed(contentTbl.content_id, content_language," + m_objRI.UserId.ToString() + ") = 1)) ";
                }
                else
                {
                    privateStatus += " private > = 0 ";
                }
            }

            // filterNonReadableContent adds a second per-row check, dbo.CanReadContent, for the
            // same user.
            if (filterNonReadableContent && !useContentHistoryTable)
            {
                privateStatus = privateStatus + "and dbo.CanReadContent(contentTbl.content_id, content_language," + m_objRI.UserId.ToString() + ") = 1 ";
            }
            if (criteria.PagingInfo.CurrentPage <= 0)
            {
                criteria.PagingInfo.CurrentPage = 1;
            }
            if (criteria.PagingInfo.RecordsPerPage <= 0)
            {
                // A non-positive page size is treated as unlimited; with CurrentPage 1 this gives
                // rows 1 to int.MaxValue - 1.
                criteria.PagingInfo.RecordsPerPage = int.MaxValue - 1;
            }
            // Example: page 3 with 20 per page gives rows 41 to 60; the template selects TOP 60
            // and keeps Row >= 41 and Row <= 60.
            int pageStartRow = (criteria.PagingInfo.CurrentPage - 1) * criteria.PagingInfo.RecordsPerPage + 1;
            int pageEnd = criteria.PagingInfo.CurrentPage * criteria.PagingInfo.RecordsPerPage;

            if (!useContentHistoryTable)
            {
                // Fills the five template slots in the order described for this method; on the
                // history path sql stays empty here.
                sql.Clear();
                //primary data query
                sql.Append(string.Format(dataSQL, pageStartRow, pageEnd, orderByClause, whereClause, privateStatus));
            }

            //only return this other sql if metadata is requested or avoiding small count SQL check
            if ((returnMetadata || avoidCountSQL))
            {
                //all sql needed to return associated meta data and return it as a joined resultset
                //remove the count SQL part from the string
                string coreSql = sql.ToString();
                // The data query comes first, so its count query starts past index 0; everything
                // from the first "Select count(*)", matched case-insensitively, is cut away.
                int countIndex = coreSql.IndexOf("Select count(*)", 0, StringComparison.OrdinalIgnoreCase);
                if (countIndex > 0)
                {
                    coreSql = coreSql.Remove(countIndex, coreSql.Length - countIndex);
                }

                //check to see if this flag is set, avoids small sql count check. 
                if (avoidCountSQL)
                {
                    // With avoidCountSQL neither the count nor the metadata query is kept, so the
                    // command returns a single result set.
                    return coreSql;
                }

                // Wraps the count-free data query as a derived table joined on content_id and
                // content_language; the preview form prefers edit metadata.
                string metaSql = previewMode ?
                    string.Format(GetPreviewContentMetadataSql(), coreSql) :
                    string.Format(GetContentMetadataSql(), coreSql);
                 
                metaSql += " order by content_id desc";

                // Appended after the full data and count SQL, so metadata becomes the third result
                // set.
                sql.Append("\r\n" + metaSql);
            }

            return sql.ToString();
        }

        private bool getIsRecursiveFolderCall<P>(Criteria<P> criteria,
                                                 P folderIdProperty,
                                                 out long folderId)
        {

            bool isRecursiveFolderCall = false;
            folderId = 0;
            ContentCriteria critAsContent = (object)criteria as ContentCriteria;
            if (critAsContent != null)
            {
                isRecursiveFolderCall = critAsContent.FolderRecursive;
            }

            // If the criteria is an AssetCriteria, its FolderRecursive replaces any value read
            // above.
            AssetCriteria critAsAsset = (object)criteria as AssetCriteria;
            if (critAsAsset != null)
            {
                isRecursiveFolderCall = critAsAsset.FolderRecursive;
            }

            // A recursive request takes effect only with an EqualTo folder filter; that filter is
            // taken off the criteria because the recursive join replaces it.
            if (isRecursiveFolderCall)
            {
                isRecursiveFolderCall = false;
                var foundFilter = criteria.FindFieldFilter(folderIdProperty);
                if ((foundFilter != null) && (foundFilter.Operator == CriteriaFilterOperator.EqualTo))
                {
                    // The filter is removed before parsing, so a value that does not parse as long
                    // leaves no folder filter and the method returns false.
                    criteria.Filters.Remove(foundFilter);
                    // Example: a filter value of "42" sets folderId to 42, and the SQL then joins
                    // dbo.GetRecursiveChildFolders(42,0, 1) on Folder_Id.
                    if (long.TryParse(foundFilter.Value.ToString(), out folderId))
                    {
                        isRecursiveFolderCall = true;
                    }
                }
            }
            return isRecursiveFolderCall;
        }

        private bool getReturnMetadata<P>(Criteria<P> criteria)
        {
            // Only ContentCriteria and AssetCriteria carry ReturnMetadata; any other criteria type
            // yields false.
            bool returnMetadata = false;
            ContentCriteria critAsContent = (object)criteria as ContentCriteria;
            if (critAsContent != null)
            {
                returnMetadata = critAsContent.ReturnMetadata;
            }

            AssetCriteria critAsAsset = (object)criteria as AssetCriteria;
            if (critAsAsset != null)
            {
                returnMetadata = critAsAsset.ReturnMetadata;
            }

            return returnMetadata;
        }

        private bool GetIsDerivedClass<P>(Criteria<P> criteria)
        {
            bool isDerivedClass = false;
            if (GetType() != typeof(ContentDal) || GetType() != typeof(AssetManagerDal))
            {
                isDerivedClass = true;
            }
            return isDerivedClass;
        }

        private bool GetUseLocaleFallbackChain<P>(Criteria<P> criteria,
                                                  P languageIdProperty)
        {
            bool useLocaleFallbackChain = false;
            // Fallback applies only when the criteria has no language filter and the request's
            // content language is not -1.
            if ((null == criteria.FindFieldFilter(languageIdProperty)) && (this.RequestInformation.ContentLanguage != -1))
            {
                useLocaleFallbackChain = true;
            }
            return useLocaleFallbackChain;
        }

        private Criteria<P> SetDefaultsOnCriteria<P>(Criteria<P> criteria,
                                                     P isPublishedProperty,
                                                     P isArchivedProperty,
                                                     bool previewMode = false)
        {
            // published = true goes into the required group unless a published filter already
            // exists or either the request or this call is in preview mode.
            if ((null == criteria.FindFieldFilter(isPublishedProperty)) && (!this.RequestInformation.PreviewMode && !previewMode))
            {
                criteria.RequiredFilterGroup.AddFilter(isPublishedProperty, CriteriaFilterOperator.EqualTo, true);
            }
            // Archived items are excluded by default in every mode, unless the criteria already
            // filters on archived.
            if (null == criteria.FindFieldFilter(isArchivedProperty))
            {
                criteria.RequiredFilterGroup.AddFilter(isArchivedProperty, CriteriaFilterOperator.EqualTo, false);
            }

            return criteria;
        }

        private List<T> GetListResultSet<T>(DbDataReader reader, Func<T, DbDataReader, T> dynamicMapFunction)
            where T:ContentData, new()
        {
            List<T> contentList = new List<T>();
            while (reader.Read())
            {
                T contentData = GetContentDataFromReader<T>(reader);
                if (dynamicMapFunction != null)
                {
                    // The function's return value is ignored, so it must change contentData in
                    // place.
                    dynamicMapFunction(contentData, reader);
                }

                // For ContentRevisionData every row is kept; for other types a row with the same
                // Id and LanguageId as one already added is dropped, so the first occurrence wins.
                // Exists scans the kept list for each row.
                if (typeof(T) != typeof(ContentRevisionData))
                {
                    if (!contentList.Exists(x => x.Id == contentData.Id && x.LanguageId == contentData.LanguageId))
                    {
                        contentList.Add(contentData);
                    }
                }
                else
                {
                    contentList.Add(contentData);
                }
            }

            return contentList;
        }

        private void InjectMetaResultSet<T>(DbDataReader reader, List<T> contentList)
            where T : ContentData, new()
        {
            // Moves from the count result set to the metadata set; if no further set exists,
            // nothing is added.
            if (reader.NextResult())
            {
                while (reader.Read())
                {
                    ContentMetaData metaData = GetContentMetaDataFromReader(reader);
                    long contentId = EkFunctions.ReadDbLong(reader["content_id"]);
                    long langId = EkFunctions.ReadDbLong(reader["content_language"]);

                    // Metadata rows for id and language pairs not on this page find no match and
                    // are skipped.
                    T content = contentList.Find(match => (
                        match.Id == contentId && match.LanguageId == langId
                        ));

                    if (content != null)
                    {
                        List<ContentMetaData> metaList = new List<ContentMetaData>();
                        if (content.MetaData != null)
                        {
                            // MetaData is an array, so it is copied to a list, extended by one
                            // item and written back; an item with N metadata rows ends with N
                            // entries in result-set order.
                            metaList = new List<ContentMetaData>(content.MetaData);
                        }
                        metaList.Add(metaData);
                        content.MetaData = metaList.ToArray();
                    }
                }
            }
        }

        /// <summary>
        /// Runs the assigned-category procedure for one content item and language and maps each row
        /// with GetTaxonomyDataFromReader; an item with no rows yields an empty list.
        /// </summary>
        public List<TaxonomyData> GetAssignedTaxonomyList(long contentId, int languageId)
        {
            var list = new List<TaxonomyData>();
            using (SqlConnection connection = new SqlConnection( this.RequestInformation.ConnectionString ))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = Proc_GetAllAssignedCategory;
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@contentid", contentId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@languageid", languageId, DbType.Int32, 4));
                    // @type is always sent as 0 by this method.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@type", 0, DbType.Int16, 2));

                    connection.Open();
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            list.Add(GetTaxonomyDataFromReader(reader));
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Virtual so subclasses can map metadata rows differently; meta_type_id, meta_name and
        /// meta_value are selected by both metadata queries.
        /// </summary>
        protected virtual ContentMetaData GetContentMetaDataFromReader(DbDataReader reader)
        {
            var dataObject = new ContentMetaData();

            dataObject.Id = EkFunctions.ReadDbLong(reader["meta_type_id"]);
            dataObject.Name = reader["meta_name"].ToString();
            dataObject.Text = reader["meta_value"].ToString();

            return dataObject;
        }

        /// <summary>
        /// Virtual mapper from one row to T. Columns read without a HasColumn check (content_id,
        /// content_title, content_language, content_status, date_created, user_id, Folder_Id,
        /// Content_html, image, asset_version, Content_Text) must exist in every queried view,
        /// history rows included; most others are optional.
        /// </summary>
        protected virtual T GetContentDataFromReader<T>(DbDataReader reader) where T : ContentData, new()
        {
            var dataObject = new T();
            dataObject.Id = EkFunctions.ReadDbLong(reader["content_id"]);
            dataObject.Title = reader["content_title"].ToString();
            dataObject.LanguageId = EkFunctions.ReadDbWholeNumber(reader["content_language"]);
            dataObject.Status = reader["content_status"].ToString();
            dataObject.DateCreated = EkFunctions.ReadDbDate(reader["date_created"]);
            dataObject.DisplayDateCreated = EkFunctions.FormatDisplayDate(dataObject.DateCreated,
                                                           dataObject.LanguageId,
                                                           this.RequestInformation.UserTimeZone);
            dataObject.UserId = EkFunctions.ReadDbLong(reader["user_id"]);

            // Content views supply last_edit_* names; the revision view supplies user_lastname and
            // user_firstname, which are used when the former are absent.
            if (reader.HasColumn("last_edit_lname"))
            {
                dataObject.EditorLastName = reader["last_edit_lname"].ToString();
            }
            else if (reader.HasColumn("user_lastname"))
            {
                dataObject.EditorLastName = reader["user_lastname"].ToString();
            }

            // Presence of last_edit_lname also decides whether last_edit_fname is read.
            if (reader.HasColumn("last_edit_lname"))
            {
                dataObject.EditorFirstName = reader["last_edit_fname"].ToString();
            }
            else if (reader.HasColumn("user_firstname"))
            {
                dataObject.EditorFirstName = reader["user_firstname"].ToString();
            }

            // last_edit_date fills three fields: a string form, DateModified and a display string
            // in the user's time zone.
            if (reader.HasColumn("last_edit_date"))
            {
                DateTime lastEditDate = EkFunctions.ReadDbDate(reader["last_edit_date"]);
                dataObject.LastEditDate = lastEditDate.ToString();
                dataObject.DateModified = lastEditDate;
                dataObject.DisplayLastEditDate = EkFunctions.FormatDisplayDate(dataObject.LastEditDate,
                                                               dataObject.LanguageId,
                                                               this.RequestInformation.UserTimeZone);
            }
            if (reader.HasColumn("content_teaser"))
            {
                dataObject.Teaser = reader["content_teaser"].ToString();
            }
            dataObject.FolderId = EkFunctions.ReadDbLong(reader["Folder_Id"]);
            if (reader.HasColumn("Folder_Name"))
            {
                dataObject.FolderName = reader["Folder_Name"].ToString();
            }
            if (reader.HasColumn("Inherit_Permissions"))
            {
                dataObject.IsInherited = EkFunctions.ReadDbBool(reader["Inherit_Permissions"]);
                dataObject.IsPermissionsInherited = EkFunctions.ReadDbBool(reader["Inherit_Permissions"]);
            }
            if (reader.HasColumn("Inherit_Permissions_From"))
            {
                dataObject.InheritedFrom = EkFunctions.ReadDbLong(reader["Inherit_Permissions_From"]);
            }
            if (reader.HasColumn("xml_config_id"))
            {
                // Only the id of the XML configuration comes from the row; the other XmlConfigData
                // members keep their defaults.
                dataObject.XmlConfiguration = new XmlConfigData
                {
                    Id = EkFunctions.ReadDbLong(reader["xml_config_id"])
                };
            }
            if (reader.HasColumn("Inherit_xml"))
            {
                dataObject.IsXmlInherited = EkFunctions.ReadDbBool(reader["Inherit_xml"]);
            }
            if (reader.HasColumn("Inherit_xml_From"))
            {
                dataObject.XmlInheritedFrom = EkFunctions.ReadDbLong(reader["Inherit_xml_From"]);
            }
            // Read before the quicklink is built, because GetQuicklink receives IsPrivate.
            if (reader.HasColumn("private"))
            {
                dataObject.IsPrivate = EkFunctions.ReadDbBool(reader["private"]);
            }
            if (reader.HasColumn("Content_Type"))
            {
                dataObject.ContType = EkFunctions.ReadDbWholeNumber(reader["Content_Type"]);
            }
            if (reader.HasColumn("Content_SubType"))
            {
                dataObject.SubType = (CMSContentSubtype)EkFunctions.ReadDbWholeNumber(reader["Content_SubType"]);
            }
            if (reader.HasColumn("ExternalContentTypeId"))
            {
               dataObject.ExternalTypeId = EkFunctions.ReadDbLong(reader["ExternalContentTypeId"]);
            }
            if (reader.HasColumn("searchable"))
            {
                dataObject.IsSearchable = EkFunctions.ReadDbBool(reader["searchable"]);
            }
            dataObject.Html = reader["Content_html"].ToString();
            if (reader.HasColumn("Language_Name"))
            {
                dataObject.LanguageDescription = reader["Language_Name"].ToString();
            }
            // A DBNull comment leaves Comment unset; go_live, end_date, template_id and
            // end_date_action use the same guard.
            if (reader.HasColumn("last_edit_comment") &&
                !Convert.IsDBNull(reader["last_edit_comment"]))
            {
                dataObject.Comment = EkFunctions.ReadDbString(reader["last_edit_comment"]);
            }
            if (reader.HasColumn("go_live") &&
                       !Convert.IsDBNull(reader["go_live"]))
            {
                // go_live fills a formatted string (GoLive), the raw DateTime (GoLiveDate) and a
                // display string built from GoLive in the user's time zone.
                dataObject.GoLive = EkFunctions.FormatDBDate(EkFunctions.ReadDbDate(reader["go_live"]));
                dataObject.GoLiveDate = EkFunctions.ReadDbDate(reader["go_live"]);
                dataObject.DisplayGoLive = EkFunctions.FormatDisplayDate(dataObject.GoLive,
                                                           dataObject.LanguageId,
                                                           this.RequestInformation.UserTimeZone);
            }
            if (reader.HasColumn("end_date") &&
                              !Convert.IsDBNull(reader["end_date"]))
            {
                dataObject.EndDate = EkFunctions.FormatDBDate(EkFunctions.ReadDbDate(reader["end_date"]));
                dataObject.ExpireDate = EkFunctions.ReadDbDate(reader["end_date"]);
                dataObject.DisplayEndDate = EkFunctions.FormatDisplayDate(dataObject.EndDate,
                                                           dataObject.LanguageId,
                                                           this.RequestInformation.UserTimeZone);
            }
            // TemplateConfiguration is created only for a non-null template_id; name and file name
            // are added when those columns exist.
            if (reader.HasColumn("template_id") &&
                              !Convert.IsDBNull(reader["template_id"]))
            {
                dataObject.TemplateConfiguration = new TemplateData();
                dataObject.TemplateConfiguration.Id = EkFunctions.ReadDbLong(reader["template_id"]);
                if (reader.HasColumn("template_name"))
                {
                    dataObject.TemplateConfiguration.TemplateName =
                      EkFunctions.ReadDbString(reader["template_name"]);
                }
                if (reader.HasColumn("template_filename"))
                {
                    dataObject.TemplateConfiguration.FileName =
                       EkFunctions.ReadDbString(reader["template_filename"]);
                }
            }
            if (reader.HasColumn("end_date_action") && !Convert.IsDBNull(reader["end_date_action"]))
            {
                dataObject.EndDateAction = EkFunctions.ReadDbWholeNumber(reader["end_date_action"]);
            }
            // FolderPath is stored in Path, while the view's Path column goes to ContentPath
            // below.
            if (reader.HasColumn("FolderPath"))
            {
                dataObject.Path = EkFunctions.ReadDbString(reader["FolderPath"]);
            }
            if (reader.HasColumn("Path"))
            {
                dataObject.ContentPath = EkFunctions.ReadDbString(reader["Path"]);
            }
            dataObject.Image = EkFunctions.ReadDbString(reader["image"]);
            if (reader.HasColumn("published"))
            {
                dataObject.IsPublished = EkFunctions.ReadDbBool(reader["published"]);
            }
            // AliasLink is optional; an empty string is passed to GetQuicklink when the view lacks
            // it.
            string aliasLink = string.Empty;
            if (reader.HasColumn("AliasLink"))
            {
                aliasLink = EkFunctions.ReadDbString(reader["AliasLink"]);
            }
            // When filename is present, the two host domain columns are read without a check, so
            // any view with filename must also expose them.
            if (reader.HasColumn("filename"))
            {
                dataObject.Quicklink = GetQuicklink(
                  filename: EkFunctions.ReadDbString(reader["filename"]),
                  contentId: dataObject.Id,
                  languageId: dataObject.LanguageId,
                  contentType: dataObject.ContType,
                  hostUrl: RequestInformation.HostUrl,
                  isPrivate: dataObject.IsPrivate,
                  productionHostDomainName: EkFunctions.ReadDbString(reader["productionhost_domain_name"]),
                  stagingHostDomainName: EkFunctions.ReadDbString(reader["staginghost_domain_name"]),
                  contentAlias: aliasLink);
            }



            // asset_version is read for every type; it is also the key passed to the asset service
            // below.
            dataObject.AssetData.Version = reader["asset_version"].ToString();
            dataObject.Text = EkFunctions.GetContentTextToIndex(reader["Content_Text"].ToString());

            // For asset types Asset_Id and handle must exist; handle gives the file name and the
            // text after its last dot, e.g. "report.v2.pdf" gives "pdf", and a name without a dot
            // gives the whole name.
            if (EkConstants.IsAssetContentType(dataObject.ContType, true))
            {
                dataObject.AssetData.Id = reader["Asset_Id"].ToString();
                dataObject.AssetData.Type = dataObject.ContType;
                if (!Convert.IsDBNull(reader["handle"]))
                {
                    dataObject.AssetData.FileName = reader["handle"].ToString();

                    dataObject.AssetData.FileExtension = reader["handle"].ToString() != ""
                        ? reader["handle"].ToString().Split('.').ToList().Last()
                        : "";
                }

                // Outside an HTTP request the asset service is not called, so the extension comes
                // from handle alone and icon, image URL and MIME type are not filled from the
                // service.
                if (global::System.Web.HttpContext.Current != null)
                {
                    AssetManagement.AssetManagementService service = new AssetManagement.AssetManagementService();
                    AssetFileInformation fileInformation = service.GetFileInformation(dataObject.AssetData.Version);
                    dataObject.AssetData.FileExtension = fileInformation.FileExtension;
                    dataObject.AssetData.Icon = fileInformation.ImageUrl;
                    dataObject.AssetData.ImageUrl = fileInformation.ImageUrl;
                    dataObject.AssetData.MimeType = fileInformation.MimeType;
                }
            }

            // Type-specific MIME types and icons are set after the asset block, so for these types
            // they replace anything set above.
            if (Convert.ToInt32(CMSContentType.Content) == dataObject.ContType || Convert.ToInt32(CMSContentType.ContentMenuAlias) == dataObject.ContType)
            {
                dataObject.AssetData.MimeType = "text/html";
                if (dataObject.SubType == CMSContentSubtype.Album || dataObject.SubType == CMSContentSubtype.Catalog)
                {
                    dataObject.AssetData.ImageUrl = AppendImagePathToImage("layout_content.png");
                }
                else
                {
                    dataObject.AssetData.ImageUrl = AppendImagePathToImage("../UI/Icons/contentHtml.png");
                }
            }
            else if (Convert.ToInt32(CMSContentType.LibraryItem) == dataObject.ContType || Convert.ToInt32(CMSContentType.TemplateCatalogEntry) == dataObject.ContType)
            {
                dataObject.AssetData.MimeType = "text/html";
                dataObject.AssetData.ImageUrl = AppendImagePathToImage("../UI/Icons/contentForm.png");
            }
            else if (Convert.ToInt32(CMSContentType.MultimediaLibrary) == dataObject.ContType)
            {
                // Multimedia items get an audio or video icon only when the MIME type contains
                // audio/ or video/; otherwise the image URL stays as it was.
                if (dataObject.AssetData.MimeType.ToLowerInvariant().IndexOf("audio/") > -1)
                {
                    dataObject.AssetData.ImageUrl = AppendImagePathToImage("../UI/Icons/FileTypes/audio.png");
                }
                else if (dataObject.AssetData.MimeType.ToLowerInvariant().IndexOf("video/") > -1)
                {
                    dataObject.AssetData.ImageUrl = AppendImagePathToImage("../UI/Icons/FileTypes/video.png");
                }
            }
            // A non-empty ImageUrl becomes a 16x16 img tag stored in Icon, replacing any Icon set
            // by the asset service; src and alt both carry the URL, encoded by
            // HtmlEncodedAttribute.
            if (dataObject.AssetData.ImageUrl.Length > 0)
            {
                var tmp = new StringBuilder();
                tmp.Append("<img");
                tmp.Append(HtmlEncodedAttribute("src", dataObject.AssetData.ImageUrl));
                tmp.Append(HtmlEncodedAttribute("width", "16"));
                tmp.Append(HtmlEncodedAttribute("height", "16"));
                tmp.Append(HtmlEncodedAttribute("border", "0"));
                tmp.Append(HtmlEncodedAttribute("alt", dataObject.AssetData.ImageUrl));
                tmp.Append("/>" );
                dataObject.AssetData.Icon = tmp.ToString();
            }

            // Revision columns are read only when T is exactly ContentRevisionData; a subclass of
            // it would not pass this type check.
            if (typeof(T) == typeof(ContentRevisionData))
            {
                (dataObject as ContentRevisionData).ApprovedIds = EkFunctions.ReadDbString(reader["approved_ids"]);
                (dataObject as ContentRevisionData).HistoryId = EkFunctions.ReadDbLong(reader["history_id"], 0);
                (dataObject as ContentRevisionData).HistoryComment = EkFunctions.ReadDbString(reader["history_comment"]);
                (dataObject as ContentRevisionData).DateInserted = EkFunctions.ReadDbDate(reader["date_inserted"]);
            }

            return dataObject;
        }

        private Criteria<P> TransformSubClause<P>(Criteria<P> criteria)
        {
            // A null or empty filter list is returned unchanged.
            if (criteria.Filters != null && criteria.Filters.Any())
            {
                criteria.Filters.ForEach(q =>
                {
                    if (q != null && q.Operator == CriteriaFilterOperator.SubClause)
                    {
                        // The whole value is lowercased too, e.g. "SELECT Content_Id FROM x"
                        // becomes "select contentid_sub from x"; BuildSelectQuery restores
                        // content_id after qualifying the rest of the WHERE.
                        q.Value = q.Value.ToString().ToLowerInvariant().Replace("content_id", SubClauseContentIdKey);
                    }
                });
            }
            return criteria;
        }

        private TaxonomyData GetTaxonomyDataFromReader(DbDataReader reader)
        {
            // Maps one row of the assigned-category procedure; every column named here must be
            // present in its result.
            var tax = new TaxonomyData();
            tax.Id = EkFunctions.ReadDbLong(reader["taxonomy_id"]);
            tax.LanguageId = EkFunctions.ReadDbWholeNumber(reader["taxonomy_language_id"]);
            tax.Name = EkFunctions.ReadDbString(reader["taxonomy_name"]);
            tax.Path = EkFunctions.ReadDbString(reader["taxonomy_path"]);
            tax.Description = EkFunctions.ReadDbString(reader["taxonomy_description"]);
            tax.ParentId = EkFunctions.ReadDbLong(reader["taxonomy_parent_id"]);
            tax.Level = EkFunctions.ReadDbWholeNumber(reader["taxonomy_level"]);
            tax.Image = EkFunctions.ReadDbString(reader["image_url"]);
            tax.CategoryUrl = EkFunctions.ReadDbString(reader["category_url"]);
            tax.Visible = EkFunctions.ReadDbBool(reader["visible"]);
            tax.CreateDate = EkFunctions.ReadDbDate(reader["taxonomy_date_created"]);
            tax.TemplateId = EkFunctions.ReadDbLong(reader["template_id"]);
            tax.TemplateInherited = EkFunctions.ReadDbBool(reader["inherit_template"]);
            tax.TemplateInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_template_from"]);
            tax.ItemCount = EkFunctions.ReadDbWholeNumber(reader["itemcount"]);
            tax.HasChildren = EkFunctions.ReadDbBool(reader["haschildren"]);
            tax.LanguageName = EkFunctions.ReadDbString(reader["language_name"]);
            return tax;
        }

        /// <summary>
        /// Returns a Sql string with a required where clause that can be used to look up only content that
        /// is readable by the user.
        /// </summary>
        /// <param name="tableName">The table name.</param>
        /// <returns>Sql that can be used to return only readable content.</returns>
        public string GetReadableContentSql<P>(string tableName)
        {
            // Defaults: no recursive folder, no locale fallback, no column map and no preview,
            // giving the plain template with slots {0} to {4} still unformatted.
            return GetReadableContentSql<P>(tableName, false, 0, false, null, false);

        }

        /// <summary>
        /// Builds the readable-content template: an inner query numbers rows with ROW_NUMBER OVER
        /// ({2}), takes TOP {1} and applies {4}; the outer query keeps rows {0} to {1}; a separate
        /// count query applies {3}. Braces are string.Format slots filled by BuildSelectQuery, so
        /// other braces in the text would break formatting.
        /// </summary>
        public string GetReadableContentSql<P>(string tableName, bool folderRecursive, long folderId, bool fallbacklocale = false,
            Dictionary<P, string> columnMap = null,
            bool isPreviewMode = false
            )
        {
            StringBuilder Sql = new StringBuilder();
            if (!fallbacklocale)
            {
                Sql.AppendLine(@"SELECT *");
                Sql.AppendLine(@"FROM ( ");
                Sql.AppendLine(@" SELECT TOP {1} ROW_NUMBER() OVER ({2})");
                Sql.AppendLine(@" AS Row");
                Sql.AppendLine(@" ,content_id");
                Sql.AppendLine(GetCommonSqlQuery<P>(tableName, folderRecursive, folderId, columnMap).ToString());
                // {4} is the WHERE with access checks and closes the inner query.
                Sql.AppendLine("{4})");
                Sql.AppendLine(@"AS ContentWithRowNumbers");
                Sql.AppendLine("WHERE(Row >= {0} And Row <= {1}) ");
                // The count query follows in the same batch, which is why the reader sees it as
                // the second result set.
                Sql.AppendLine("Select count(*) from " + tableName + " contentTbl");
                if (folderRecursive)
                {
                    // folderId is written into the SQL as a number; the recursive join is repeated
                    // so the count covers the same folders as the data.
                    Sql.AppendLine(" join dbo.GetRecursiveChildFolders(" + folderId + ",0, 1) folders");
                    Sql.AppendLine(@" on folders.folderId = contentTbl.Folder_Id");
                }
                Sql.AppendLine("{3}");
            }
            else
            {
                // Locale fallback uses a separate template with the ranked-language join.
                return GetReadableFallBackLocaleContentSql<P>(tableName, folderRecursive, folderId, columnMap, isPreviewMode).ToString();
            }
            return Sql.ToString();
        }

        /// <summary>
        /// Same shape as the plain template, but contentTbl is joined to a per-content language
        /// ranking so only the preferred available language row remains; the count query is built
        /// on the same join, with {3} inside the ranking subquery.
        /// </summary>
        private string GetReadableFallBackLocaleContentSql<P>(string tableName, bool folderRecursive, long folderId, Dictionary<P, string> columnMap = null, bool isPreviewMode = false)
        {
            StringBuilder Sql = new StringBuilder();

            Sql.AppendLine(@"SELECT *");
            Sql.AppendLine(@"FROM ( ");
            Sql.AppendLine(@" SELECT TOP {1} ROW_NUMBER() OVER ({2})");
            Sql.AppendLine(@" AS Row");
            // Qualified because the joined list subquery also has a content_id column.
            Sql.AppendLine(@" ,contentTbl.content_id");
            Sql.AppendLine(GetCommonSqlQuery<P>(tableName, folderRecursive, folderId, columnMap));
            Sql.AppendLine(GetSqlQueryLogicForFallBack(isPreviewMode, tableName).ToString());
            Sql.AppendLine("{4}");
            Sql.AppendLine(@") AS ContentWithRowNumbers");
            Sql.AppendLine("WHERE(Row >= {0} And Row <= {1}) ");
            Sql.AppendLine("Select count(*) from " + tableName + " contentTbl");
            if (folderRecursive)
            {
                Sql.AppendLine(" join dbo.GetRecursiveChildFolders(" + folderId + ",0, 1) folders");
                Sql.AppendLine(@" on folders.folderId = contentTbl.Folder_Id");
            }
            // The count gets its WHERE through the {3} inside the fallback join, not after it.
            Sql.AppendLine(GetSqlQueryLogicForFallBack(isPreviewMode, tableName).ToString());

            return Sql.ToString();
        }

        private string GetCommonSqlQuery<P>(string tableName, bool folderRecursive, long folderId, Dictionary<P, string> columnMap)
        {
            // The content column map serves as the list of columns the template already covers.
            var allColumns = GetContentColumnMap();
            StringBuilder dynamicColumns = new StringBuilder();

            if (columnMap != null && columnMap.Count > 0)
            {
                
                // A mapped column is projected as an extra only when its name, case-insensitive,
                // is neither a content-map value nor in the base list as ",name,". Example: the
                // collection map's order_loc is in neither, so " ,order_loc" is appended;
                // IsArchived is in the content map, so it is not projected although the base list
                // lacks it.
                var columnMatches = 
                    from column in columnMap
                    select new
                    {
                        column = column,
                        foundKey = allColumns.Values.FirstOrDefault(x => x.ToLowerInvariant() == column.Value.ToLowerInvariant() || BaseContentTableSelectListSubQuery.ToLowerInvariant().Contains("," + column.Value.ToLowerInvariant() + ","))
                    };
           
                // foundKey is null exactly when no match was found.
                var unique = from a in columnMatches
                             where a.foundKey == null
                             select a.column;

                foreach (var column in unique)
                {
                    dynamicColumns.AppendFormat(" ,{0}", column.Value);
                }
            }

            StringBuilder Sql = new StringBuilder();
            // Base list and extras follow the content_id column placed by the caller, and FROM
            // aliases the view as contentTbl, which the private checks and fallback join refer to.
            Sql.AppendLine(BaseContentTableSelectListSubQuery + dynamicColumns.ToString());
            Sql.AppendLine(" FROM " + tableName + " contentTbl");
            if (folderRecursive)
            {
                Sql.AppendLine(" join dbo.GetRecursiveChildFolders(" + folderId + ",0, 1) folders");
                Sql.AppendLine(@" on folders.folderId = contentTbl.Folder_Id");
            }

            return Sql.ToString();
        }
        private string GetSqlQueryLogicForFallBack(bool isPreviewMode, string tableName = "ContentListView")
        {

            StringBuilder Sql = new StringBuilder();
            Sql.AppendLine(@" join (");
            // Rank numbers each content item's language rows by fallback preference, lowest first;
            // ties share rank 1, so two rows with equal preference both pass the Preference = 1
            // filter.
            Sql.AppendLine(@"SELECT fallbackTable.language_id, contentTbl.content_id,  Rank() over (Partition By content_id order by preference asc) as Preference");

            // A request language of 0 uses the default language as both arguments of
            // dbo.l10n_GetFallbackList; otherwise the request language is the first argument.
            if (RequestInformation.ContentLanguage == 0)
            {
                Sql.AppendLine(@" FROM dbo.l10n_GetFallbackList("
                + RequestInformation.DefaultContentLanguage + ","
                + RequestInformation.DefaultContentLanguage + ") AS fallbackTable");
            }
            else
            {
                Sql.AppendLine(@" FROM dbo.l10n_GetFallbackList("
                + RequestInformation.ContentLanguage + ","
                + RequestInformation.DefaultContentLanguage + ") AS fallbackTable");
            }
            // Table names containing "collection" join themselves; any other table joins
            // ContentListView or, in preview, ContentPreviewListView, so ContentAssetListView is
            // ranked using ContentListView rows.
            if (!tableName.ToLowerInvariant().Contains("collection"))
            {
                Sql.AppendLine(isPreviewMode ? " join ContentPreviewListView contentTbl " : " join ContentListView contentTbl ");
            }
            else
            {
                Sql.AppendLine(" join " + tableName + " contentTbl ");
            }
            Sql.AppendLine("     on contentTbl.content_language = fallbackTable.language_id");
            // {3} is the criteria WHERE, applied inside the ranking so only matching rows compete
            // for first preference.
            Sql.AppendLine(@"{3}");
            Sql.AppendLine(@" ) as list ");
            Sql.AppendLine(@"    on    ");
            Sql.AppendLine(@" list.content_id = contentTbl.content_id and       ");
            // content_language is unqualified and resolves against the outer contentTbl, so an
            // outer row is kept only if its language is the top-ranked one for its id.
            Sql.AppendLine(@" list.language_id = content_language   and Preference = 1 ");

            return Sql.ToString();
        }


        /// <summary>
        /// Gets the content metadata sql.
        /// </summary>
        /// <returns>A query that returns content meta data.</returns>
        private string GetContentMetadataSql()
        {
            // {0} is the data query with its count removed, so the join keeps metadata only for id
            // and language pairs on the current page; InjectMetaResultSet reads content_id and
            // content_language from these rows.
            return @"select
                        m.meta_type_id
                        ,m.meta_name 
                        ,cm.content_id
                        ,cm.content_language
                        ,cm.meta_value
                    from content_meta_tbl cm
                    join metadata_type m
                        on m.meta_type_id = cm.meta_type_id
                    INNER JOIN(
                        {0}
                    )c on c.content_id = cm.content_id
                        and c.content_language = cm.content_language";
        }

        /// <summary>
        /// Gets the content preview metadata sql.
        /// </summary>
        /// <returns>A query that returns content meta data.</returns>
        private string GetPreviewContentMetadataSql()
        {
            // Rows from edit_meta_tbl come first; a content_meta_tbl row is added only when no
            // edit row exists for the same content, language and meta type.
            return @"   Select 
                                            m.meta_type_id
                                            ,m.meta_name 
                                            ,cm.content_id
                                            ,cm.content_language
                                            ,cm.meta_value
						
						                   FROM (
                                                            SELECT      
                                                                            emt.meta_type_id 
                                                                           ,emt.content_id
                                                                           ,emt.content_language
                                                                            ,emt.meta_value
                                                            FROM edit_meta_tbl emt
	
                                            UNION 

                                                            SELECT 
                                                                          meta.meta_type_id 
                                                                           ,meta.content_id
                                                                           ,meta.content_language
                                                                            ,meta.meta_value  
                                                            FROM content_meta_tbl  meta

                                                                WHERE NOT EXISTS 
                                                                    (SELECT null
                                                                     FROM edit_meta_tbl edit
                                                                     WHERE meta.content_id = edit.content_id and meta.content_language = edit.content_language and 
	                                                                  meta.meta_type_id = edit.meta_type_id)
                                                ) as cm

	                                            join metadata_type m
                                                                on m.meta_type_id = cm.meta_type_id
                                                INNER JOIN(
                                                    {0}
                                                )c on c.content_id = cm.content_id
                                                    and c.content_language = cm.content_language";
        }

        /// <summary>
        /// Gets the Content Type where clause.
        /// </summary>
        /// <param name="criteria">The Critera.</param>
        /// <returns>A fragment of Sql that can flexibly represent a where clause that defines Types.</returns>
        private string GetContentTypeWhereClause<P>(Criteria<P> criteria, P contentTypeProperty)
        {
            // Starts at the enum's default; TryParse overwrites it for each filter.
            CMSContentType contentType = default(CMSContentType);
            var contentTypeSQL = new StringBuilder();
            foreach (CriteriaFilter<P> filter in criteria.FindAllFieldFilters(contentTypeProperty))
            {
                // Enum.TryParse accepts a member name or a number; IsDefined then rejects numbers
                // that are not members.
                if ((filter.Value != null)
                    && Enum.TryParse(filter.Value.ToString(), out contentType)
                    && Enum.IsDefined(typeof(CMSContentType), contentType))
                {
                    switch (contentType)
                    {
                        // Asset filters become a type range and leave the criteria, so GenerateSql
                        // does not also emit them.
                        case CMSContentType.Asset:
                            criteria.Filters.Remove(filter);
                            contentTypeSQL.AppendLine(@"content_type >= 100 AND content_type <= 1099");
                            break;
                        case CMSContentType.ContentUnion:
                            criteria.Filters.Remove(filter);
                            // ContentUnion becomes a set of single types plus a range in one
                            // parenthesized condition.
                            contentTypeSQL.AppendLine(@"(content_type = 1 OR content_type = 2 OR content_type = 3333 OR (100 <= content_type AND content_type <= 1099) OR content_type = 2)");
                            break;
                    }
                }
            }
            // Other content types stay in criteria and are handled by GenerateSql like any filter;
            // with no match the result is an empty string.
            return contentTypeSQL.ToString();
        }

        /// <summary>
        /// A new dictionary is built on each call, so callers such as GetContentCollectionColumnMap
        /// can add to it without affecting others. EndDateAction and ExpireAction both map to
        /// end_date_action.
        /// </summary>
        internal Dictionary<ContentProperty, string> GetContentColumnMap()
        {
            return new Dictionary<ContentProperty, string>
                   {
                       {ContentProperty.Id,"content_id"}, 
                       {ContentProperty.FolderId,"folder_id"}, 
                       {ContentProperty.Title,"content_title"}, 
                       {ContentProperty.LanguageId,"content_language"}, 
                       {ContentProperty.DateCreated,"date_created"}, 
                       {ContentProperty.DateModified,"last_edit_date"}, 
                       {ContentProperty.UserId,"user_id"}, 
                       {ContentProperty.EditorFirstName,"last_edit_fname"}, 
                       {ContentProperty.EditorLastName,"last_edit_lname"}, 
                       {ContentProperty.Status,"content_status"}, 
                       {ContentProperty.ContentType,"content_type"}, 
                       {ContentProperty.SubType,"content_subtype"},   
                       {ContentProperty.ExternalTypeId, "ExternalContentTypeId"},
                       {ContentProperty.XmlConfigurationId,"xml_config_id"}, 
                       {ContentProperty.IsPublished,"published"}, 
                       {ContentProperty.FolderName,"folder_name"}, 
                       {ContentProperty.IsArchived,"IsArchived"},
                       {ContentProperty.XmlInheritedFrom , "inherit_permissions_from"},
                       {ContentProperty.GoLiveDate, "go_live"},
                       {ContentProperty.ExpireDate, "end_date"},
                       {ContentProperty.EndDateAction, "end_date_action"},
                       {ContentProperty.FolderPath, "FolderPath"},
                       {ContentProperty.Path, "Path"},
                       {ContentProperty.IsSearchable, "Searchable"},
                       {ContentProperty.StagingHostDomainName, "staginghost_domain_name"},
                       {ContentProperty.ProductionHostDomainName, "productionhost_domain_name"},
                       {ContentProperty.ExpireAction, "end_date_action"},
                       {ContentProperty.IsPermissionsInherited, "inherit_permissions"},
                       {ContentProperty.TemplateName, "template_name"},
                       {ContentProperty.TemplateFileName, "template_filename"},
                   };
        }

        private Dictionary<ContentProperty, string> GetContentCollectionColumnMap()
        {
            var columnMap = GetContentColumnMap();
            // CollectionOrder is absent from the content map, so Add does not throw.
            columnMap.Add(ContentProperty.CollectionOrder, "order_loc");

            return columnMap;
        }

        private string AppendImagePathToImage(string FileName)
        {
            // Plain concatenation; no separator is inserted between AppImgPath and the file name.
            return this.RequestInformation.AppImgPath + FileName;
        }

        private string HtmlEncodedAttribute(string Attrib, string Value)
        {
            string tempStr = string.Empty;
            // & is replaced first so the entities added next are not encoded again; e.g. a"b<c
            // gives a&quot;b&lt;c. Value must not be null.
            tempStr = Value.Replace("&", "&amp;");
            tempStr = tempStr.Replace("<", "&lt;");
            tempStr = tempStr.Replace(">", "&gt;");
            tempStr = tempStr.Replace("\"", "&quot;");
            // The leading space lets calls be appended straight after the tag name; the attribute
            // name is lowercased.
            return " " + Attrib.ToLowerInvariant() + "=\"" + tempStr + "\"";
        }
    }
}
