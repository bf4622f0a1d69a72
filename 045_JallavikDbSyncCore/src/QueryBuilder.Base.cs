/*
 * Builds the SQL that selects, for one table at a time, the rows that a folder, content, taxonomy,
 * user-generated content, user or group sync depends on. Each class takes the caller's select
 * statement over its table and appends a where clause, or in one case a join plus a where clause,
 * that refers back to the outer row through its aliases and ends with "and" plus the timestamp
 * filter that TimestampFilterClause generates for alias t. A class implements one builder
 * interface per kind of sync it takes part in, with one method each. Most methods ask
 * EWSCompatibilityHelper on every call whether the site version has the TrackingTables
 * functionality, and then use the *_tracking tables instead of the base tables. Id filters arrive
 * as prebuilt strings and are pasted verbatim into in (...) lists.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    #region Class TaxonomyTblQueryBuilder

    /// <summary>
    /// Finds the taxonomy rows (alias t) that depend on synced folders, content or taxonomies.
    /// Every generated clause ties back to t through taxonomy_id and, except in taxonomy sync,
    /// taxonomy_language_id.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class TaxonomyTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, ITaxonomySyncQueryBuilder
    {
        /// <summary>
        /// Hands siteVersion to the base class. No table choice is cached here; each method reads
        /// Version.SiteVersion again when it builds its query.
        /// </summary>
        public TaxonomyTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies of folder sync
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // The version check decides only which table names go into the text. Both branches
            // produce otherwise identical SQL, so any change to one branch has to be copied into
            // the other.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            { 
                // The subquery walks taxonomy item, then content matched on both id and language,
                // then folder. Taxonomy t is kept when any of its items in the same taxonomy
                // language sits in a listed folder. Because exists only tests whether a row is
                // there, t comes back once however many items match. With folderIdFilter "5,9" the
                // test reads cf.folder_id in (5,9). An empty filter leaves in (), which SQL
                // rejects, so callers must pass at least one id.
                return selectStatement + @" where exists (select 'x' from taxonomy_item_Tbl_tracking ti  
                                                        inner join content_tracking con on con.content_id = ti.taxonomy_item_id and 
                                                                                  con.content_language = ti.taxonomy_item_language
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        WHERE ti.taxonomy_id = t.taxonomy_id and ti.taxonomy_language_id = t.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Same path as the tracking branch, over content, taxonomy_item_Tbl and
                // content_folder_tbl.
                return selectStatement + @" where exists (select 'x' from taxonomy_item_Tbl ti  
                                                        inner join content con on con.content_id = ti.taxonomy_item_id and 
                                                                                  con.content_language = ti.taxonomy_item_language
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        WHERE ti.taxonomy_id = t.taxonomy_id and ti.taxonomy_language_id = t.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query to get the dependencies of content sync
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The version check chooses between the tracking and base forms of the children and
            // item tables, and the branch bodies are otherwise the same text.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            { 
                // The children table pairs t with each of its child taxonomies
                // (tc.taxonomy_child_id) in the same language. The parent t qualifies when an item
                // of type 0 under such a child passes the content filter built from template. That
                // filter is generated for alias ti, with the item id and language column names
                // given explicitly and null as the last argument.
                return selectStatement + @" where exists (/* Taxonomy_Children_tbl is included to get rows of parents */
                                                      select 'x' from taxonomy_children_tbl_tracking tc
                                                        inner join taxonomy_item_Tbl_tracking ti on ti.taxonomy_id = tc.taxonomy_child_id and ti.taxonomy_language_id = tc.taxonomy_language_id and ti.taxonomy_item_type = 0
                                                        WHERE " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("ti", template.GetIdAndLangClause(), "taxonomy_item_id", "taxonomy_item_language",null) + @" 
                                                        and tc.taxonomy_id = t.taxonomy_id and tc.taxonomy_language_id = t.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 

                // Base-table form of the same parent lookup, with the filter generated in the same
                // way.
                return selectStatement + @" where exists (/* Taxonomy_Children_tbl is included to get rows of parents */
                                                      select 'x' from taxonomy_children_tbl tc
                                                        inner join taxonomy_item_Tbl ti on ti.taxonomy_id = tc.taxonomy_child_id and ti.taxonomy_language_id = tc.taxonomy_language_id and ti.taxonomy_item_type = 0
                                                        WHERE " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("ti", template.GetIdAndLangClause(), "taxonomy_item_id", "taxonomy_item_language", null) + @" 
                                                        and tc.taxonomy_id = t.taxonomy_id and tc.taxonomy_language_id = t.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query to get the dependencies of Taxonomy sync
        /// </summary>
        public string GenerateTaxonomySyncQuery(string selectStatement, string taxonomyIdFilter)
        {
            // Only the children table changes with the version check. The resulting clause keeps t
            // when it is a child of a selected taxonomy.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            { 
                // The match uses taxonomy_id alone, with no language column, so every language row
                // of a qualifying child is returned. For taxonomyIdFilter "3" the test is
                // tct.taxonomy_id IN (3), and it keeps each t recorded as a child of taxonomy 3.
                return selectStatement + @" where -- Get children of selected taxonomies
                                              exists (select 'x' from taxonomy_children_tbl_tracking tct
                                                        where tct.taxonomy_child_id = t.taxonomy_id
                                                        and tct.taxonomy_id IN (" + taxonomyIdFilter + @") 
                                                     )	 
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form: same child lookup against taxonomy_children_tbl.
                return selectStatement + @" where -- Get children of selected taxonomies
                                              exists (select 'x' from taxonomy_children_tbl tct
                                                        where tct.taxonomy_child_id = t.taxonomy_id
                                                        and tct.taxonomy_id IN (" + taxonomyIdFilter + @") 
                                                     )	 
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }

    #endregion

    #region Class TemplatesTblQueryBuilder

    /// <summary>
    /// Finds template rows (alias t) that are linked through the folder-to-template table to synced
    /// folders, or to folders holding synced content.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class TemplatesTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class. The methods below read Version.SiteVersion when
        /// each query is built.
        /// </summary>
        public TemplatesTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies of folder sync
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // Only the mapping table name differs between the two branches.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // Unlike the other methods in this file, this one appends an inner join before its
                // own where. selectStatement must therefore end where a join may legally follow
                // and must not already contain a where. A template mapped to several listed
                // folders, for example folders 4 and 7 with filter "4,7", produces one joined row
                // per mapping unless the select itself removes duplicates.
                return selectStatement + @" inner join folder_to_template_tbl_tracking ftt on ftt.template_id = t.template_id and
                                                                                 ftt.folder_id in (" + folderIdFilter + @")
                                        where " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table form of the same join on folder_to_template_tbl.
                return selectStatement + @" inner join folder_to_template_tbl ftt on ftt.template_id = t.template_id and
                                                                                 ftt.folder_id in (" + folderIdFilter + @")
                                        where " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query to get the dependencies of content sync
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // Tracking and base branches differ only in the three table names used inside exists.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // Template t qualifies when some folder mapped to it exists in the folder table
                // and holds content that passes template's filter. That filter is generated for
                // alias con and placed inside the join condition. Since exists only checks for a
                // row, a template used by many matching folders still comes back once.
                return selectStatement + @" where exists (select 'x' from folder_to_template_tbl_tracking ftt 
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = ftt.folder_id 
                                                        inner join content_tracking con on con.folder_id = cf.folder_id and
                                                                                  " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        where ftt.template_id = t.template_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form: mapping, folder and content joined the same way.
                return selectStatement + @" where exists (select 'x' from folder_to_template_tbl ftt 
                                                        inner join content_folder_tbl cf on cf.folder_id = ftt.folder_id 
                                                        inner join content con on con.folder_id = cf.folder_id and
                                                                                  " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        where ftt.template_id = t.template_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }

    #endregion

    #region Class TodoitemassignmentQueryBuilder

    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class TodoitemassignmentQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class for the tracking check done in each method.
        /// </summary>
        public TodoitemassignmentQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies of folder sync
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from todoitem_tracking toi where t.TaskId = toi.TaskId and exists
                                                        (select 'x' from tasks_tracking tsk 
                                                            inner join content_tracking con on con.content_id = tsk.content_id and 
                                                                                      con.content_language = tsk.content_language
                                                            inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                                cf.folder_id in (" + folderIdFilter + @")
                                                            where tsk.task_id = toi.taskid					
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");

            }
            else
            { 
                // Base-table form of the same two-level check.
                return selectStatement + @" where exists (select 'x' from todoitem toi where t.TaskId = toi.TaskId and exists
                                                        (select 'x' from tasks tsk 
                                                            inner join content con on con.content_id = tsk.content_id and 
                                                                                      con.content_language = tsk.content_language
                                                            inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                                cf.folder_id in (" + folderIdFilter + @")
                                                            where tsk.task_id = toi.taskid					
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query to get the dependencies of content sync
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // Both branches generate the content filter for alias tsk in the same way and differ
            // only in table names.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from todoitem_tracking toi 
                                                          where t.TaskId = toi.TaskId and exists
                                                              (select 'x' from tasks_tracking tsk where tsk.task_id = toi.taskid and
                                                               " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("tsk", template.GetIdAndLangClause()) + @" 
                                                              )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                return selectStatement + @" where exists (select 'x' from todoitem toi 
                                                          where t.TaskId = toi.TaskId and exists
                                                              (select 'x' from tasks tsk where tsk.task_id = toi.taskid and
                                                               " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("tsk", template.GetIdAndLangClause()) + @" 
                                                              )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }

    #endregion

    #region Class TodoItemQueryBuilder

    /// <summary>
    /// Finds rows (alias t) whose taskid points at a task tied to synced folders or content. It is
    /// one level shallower than the assignment builder because t joins tasks directly.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class TodoItemQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class for the per-call tracking check.
        /// </summary>
        public TodoItemQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies of folder sync
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // Tracking form uses tasks_tracking, content_tracking and content_folder_tbl_tracking.
            // The base form uses the same joins on the plain tables.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // t qualifies when its task's content, matched on id and language, sits in a
                // listed folder. As elsewhere, folderIdFilter must hold at least one id to form a
                // valid in list.
                return selectStatement + @" where exists (select 'x' from tasks_tracking tsk
                                                        inner join content_tracking con on con.content_id = tsk.content_id and 
                                                                                  con.content_language = tsk.content_language
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where tsk.task_id = t.taskid
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form of the task-to-folder check.
                return selectStatement + @" where exists (select 'x' from tasks tsk
                                                        inner join content con on con.content_id = tsk.content_id and 
                                                                                  con.content_language = tsk.content_language
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where tsk.task_id = t.taskid
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query to get the dependencies of content sync
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // Both branches call Generate with explicit content_id and content_language column
            // names for alias tsk.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from tasks_tracking tsk 
                                                        where tsk.task_id = t.taskid and
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("tsk", template.GetIdAndLangClause(), "content_id", "content_language") + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form of the same filtered task lookup.
                return selectStatement + @" where exists (select 'x' from tasks tsk 
                                                        where tsk.task_id = t.taskid and
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("tsk", template.GetIdAndLangClause(), "content_id", "content_language") + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }

    #endregion

    #region Class ToDoListQueryBuilder

    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class ToDoListQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class for the per-call tracking check.
        /// </summary>
        public ToDoListQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies of folder sync
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // The folder list is applied to con.folder_id rather than cf.folder_id. The join
                // already equates the two, so the result matches filtering on the folder table,
                // and the join still requires the folder row to exist. A list with many matching
                // items is returned once because of exists.
                return selectStatement + @" where exists (select 'x' from todoitem_tracking tdi WHERE tdi.TodoListId = t.TodoListId and exists 
                                                        (select 'x' from tasks_tracking tsk 
                                                            inner join content_tracking con on con.content_id = tsk.content_id and con.content_language = tsk.content_language
                                                            inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                con.folder_id in (" + folderIdFilter + @")
                                                            where tsk.task_id = tdi.taskid
                    
                                                        )
                                                    )
                                            and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form of the list-to-item-to-folder check.
                return selectStatement + @" where exists (select 'x' from todoitem tdi WHERE tdi.TodoListId = t.TodoListId and exists 
                                                        (select 'x' from tasks tsk 
                                                            inner join content con on con.content_id = tsk.content_id and con.content_language = tsk.content_language
                                                            inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                con.folder_id in (" + folderIdFilter + @")
                                                            where tsk.task_id = tdi.taskid
                    
                                                        )
                                                    )
                                            and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query to get the dependencies of content sync
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // t qualifies when any item on the list has a task that passes the content filter
                // built from template for alias tsk.
                return selectStatement + @" where exists (select 'x' from todoitem_tracking tdi where tdi.TodoListId = t.TodoListId and exists 
                                                        (select 'x' from tasks_tracking tsk where tsk.task_id = tdi.taskid and
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("tsk", template.GetIdAndLangClause()) + @"			
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form of the same filtered item lookup.
                return selectStatement + @" where exists (select 'x' from todoitem tdi where tdi.TodoListId = t.TodoListId and exists 
                                                        (select 'x' from tasks tsk where tsk.task_id = tdi.taskid and
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("tsk", template.GetIdAndLangClause()) + @"			
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }

    #endregion

    #region Class BlogRollTblQueryBuilder

    /// <summary>
    /// Selects rows for user-generated content sync that have a matching blog. There is no
    /// tracking-table branch, so blogs_tbl is always read.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    public class BlogRollTblQueryBuilder : BaseTableQueryBuilder, IUserGeneratedContentSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class. The method does not consult it.
        /// </summary>
        public BlogRollTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // The generated text refers to alias c for the blog id and alias t for the timestamp
            // filter, so selectStatement must bring both aliases into scope. A row is kept when
            // its blog_id has a row in blogs_tbl.
            return selectStatement + " where exists (select 'x' from blogs_tbl bl where bl.blog_id = c.blog_id) and " + TimestampFilterClause.Generate("t");
        }
    }

    #endregion

    #region Class BlogsTblQueryBuilder

    /// <summary>
    /// Selects rows for user-generated content sync whose folder exists in content_folder_tbl. Like
    /// the other user-generated builders without a version check, it always uses the base table.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    public class BlogsTblQueryBuilder : BaseTableQueryBuilder, IUserGeneratedContentSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class. The method does not consult it.
        /// </summary>
        public BlogsTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // Correlates on c.folder_id and applies the timestamp filter to t, so both aliases
            // must be defined by selectStatement.
            return selectStatement + " where exists (select 'x' from content_folder_tbl cf where cf.folder_id = c.folder_id) and " + TimestampFilterClause.Generate("t");
        }
    }

    #endregion

    #region Class CategoryTblQueryBuilder

    /// <summary>
    /// Selects category rows for user-generated content sync when the category has forums and the
    /// board it refers to exists.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    public class CategoryTblQueryBuilder : BaseTableQueryBuilder, IUserGeneratedContentSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class. The method does not consult it.
        /// </summary>
        public CategoryTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // The two exists tests are independent and joined by and. A category with forums but
            // no matching board row, or the reverse, is left out. The first test uses
            // t.category_tbl_id and the second c.board_id, so selectStatement must expose both
            // aliases.
            return selectStatement + @" where exists (select 'x' from forum_tbl frm 
                                                      where frm.category_id = t.category_tbl_id)
                                        and exists (select 'x' from board_tbl b 
                                                    where b.board_tbl_id = c.board_id)
	                                    and " + TimestampFilterClause.Generate("t");
        }
    }

    #endregion

    #region Class AttachmentTblQueryBuilder

    /// <summary>
    /// Selects rows for user-generated content sync whose reply id names an existing task.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    public class AttachmentTblQueryBuilder : BaseTableQueryBuilder, IUserGeneratedContentSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class. The method does not consult it.
        /// </summary>
        public AttachmentTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies of content sync
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // Always reads the base tasks table, regardless of site version. The row is kept when
            // c.reply_id matches a task_id, and the timestamp filter is applied to t.
            return selectStatement + @" where exists (select 'x' from tasks tsk
                                            where tsk.task_id = c.reply_id)
                                        and " + TimestampFilterClause.Generate("t");
        }
    }

    #endregion

    #region Class CommunityGroupTblQueryBuilder

    /// <summary>
    /// Finds community group rows (alias t) for user-generated content, user and group sync. Each
    /// query goes through usergroups, whose community_group_id ties a user group to t.group_id.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    public class CommunityGroupTblQueryBuilder : BaseTableQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class for the per-call tracking check in each method.
        /// </summary>
        public CommunityGroupTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies of content sync
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // Only the usergroups table name differs between the branches.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // Keeps a community group when at least one user group refers to it, with no id
                // filter applied.
                return selectStatement + @" where exists (select 'x' from usergroups_tracking ug
                                                      where ug.community_group_id = t.group_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form: existence of a referring row in usergroups.
                return selectStatement + @" where exists (select 'x' from usergroups ug
                                                      where ug.community_group_id = t.group_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query to get the user dependencies of User sync
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            // The version check swaps usergroups, user_to_group_tbl and users for their tracking
            // forms.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // Path from t to the selected users: user group by community_group_id, then
                // membership by usergroup_id, then user by user_id. A group is kept once if any
                // listed user belongs to any of its user groups. With userIdFilter "10,11",
                // membership of user 10 alone is enough.
                return selectStatement + @" where exists (select 'x' from usergroups_tracking ug 
                                                        inner join user_to_group_tbl_tracking utg on utg.usergroup_id = ug.usergroup_id
                                                        inner join users_tracking usr on usr.user_id = utg.user_id
                                                        where t.group_id = ug.community_group_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form of the group-to-membership-to-user path.
                return selectStatement + @" where exists (select 'x' from usergroups ug 
                                                        inner join user_to_group_tbl utg on utg.usergroup_id = ug.usergroup_id
                                                        inner join users usr on usr.user_id = utg.user_id
                                                        where t.group_id = ug.community_group_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query to get the group dependencies of Group sync
        /// </summary>
        public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
        {
            // Only the usergroups table name differs between the branches.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // groupIdFilter holds usergroup_id values, not community group ids. A community
                // group is kept when one of its user groups has a listed id.
                return selectStatement + @" where exists (select 'x' from usergroups_tracking ug 
                                                        where t.group_id = ug.community_group_id and
                                                        ug.usergroup_id in (" + groupIdFilter + @") 
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form of the same usergroup_id check.
                return selectStatement + @" where exists (select 'x' from usergroups ug 
                                                        where t.group_id = ug.community_group_id and
                                                        ug.usergroup_id in (" + groupIdFilter + @") 
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }

    #endregion

    #region Class FormValidationHistoryQueryBuilder

    /// <summary>
    /// Finds form validation history rows that belong to existing users, either all of them or only
    /// the users being synced.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    public class FormValidationHistoryQueryBuilder : BaseTableQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class for the per-call tracking check.
        /// </summary>
        public FormValidationHistoryQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies of content sync
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // The branches differ in table name and also in the alias used for the row's user_id,
            // so each branch needs a selectStatement that defines the alias it names.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // Tracking form correlates on t.user_id against users_tracking.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                      where t.user_id = usr.user_id)	
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base form correlates on c.user_id against users, with the timestamp filter still
                // on t.
                return selectStatement + @" where exists (select 'x' from users usr 
                                                      where c.user_id = usr.user_id)	
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query to get the dependencies of User sync
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            // As in the method above, the branches differ in table name and in the alias that
            // carries user_id.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // Keeps a row when its user exists in users_tracking and is listed in
                // userIdFilter, which must contain at least one id.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                        where t.user_id = usr.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                    )	
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base form: c.user_id must match an existing user whose id is in the list.
                return selectStatement + @" where exists (select 'x' from users usr 
                                                        where c.user_id = usr.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                    )	
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }

    #endregion

    #region Class ForumTblQueryBuilder

    /// <summary>
    /// Selects forum rows for user-generated content sync whose category exists. There is no
    /// tracking-table branch.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    public class ForumTblQueryBuilder : BaseTableQueryBuilder, IUserGeneratedContentSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class. The method does not consult it.
        /// </summary>
        public ForumTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // Correlates on c.category_id and applies the timestamp filter to t, so both aliases
            // must be in scope.
            return selectStatement + @" where exists (select 'x' from category_tbl cat 
                                                      where c.category_id = cat.category_tbl_id)
	                                    and " + TimestampFilterClause.Generate("t");
        }
    }

    #endregion

    #region Class MessageboardmoderationTblQueryBuilder

    /// <summary>
    /// Selects message board moderation rows whose objectid refers to an existing row in the table
    /// chosen by objecttype.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    public class MessageboardmoderationTblQueryBuilder : BaseTableQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        /// <summary>
        /// Passes siteVersion to the base class for the per-call tracking check.
        /// </summary>
        public MessageboardmoderationTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        
        /// <summary>
        /// Generates a query to get the dependencies of content sync
        /// </summary>
        /// <param name="selectStatement">Base select statement on which the where clause should be generated</param>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // Both branches qualify their tables with dbo. and differ only in whether the tracking
            // names are used.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // objecttype selects the table that objectid refers to: 0 content, 1 users, 2
                // community groups. A row with any other objecttype matches none of the three
                // tests and is dropped. The parentheses around the or chain matter: without them,
                // and binds tighter than or, and the timestamp filter would apply only to the last
                // test.
                return selectStatement + @" where (exists (select 'x' from dbo.content_tracking con 
                                                      where con.content_id = t.objectid and t.objecttype = 0)
                                        or exists (select 'x' from dbo.users_tracking usr 
                                                   where usr.user_id = t.objectid and t.objecttype = 1)
                                        or exists (select 'x' from dbo.community_group_tbl_tracking cg 
                                                   where cg.group_id = t.objectid and t.objecttype = 2))
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form of the same three-way objecttype dispatch.
                return selectStatement + @" where (exists (select 'x' from dbo.content con 
                                                      where con.content_id = t.objectid and t.objecttype = 0)
                                        or exists (select 'x' from dbo.users usr 
                                                   where usr.user_id = t.objectid and t.objecttype = 1)
                                        or exists (select 'x' from dbo.community_group_tbl cg 
                                                   where cg.group_id = t.objectid and t.objecttype = 2))
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query to get the dependencies of User sync
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            // Only the dbo users table name differs between the branches.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.TrackingTables, Version.SiteVersion))
            {
                // Only rows with objecttype 1 can match, since only they point at users. Their
                // objectid must be an existing user listed in userIdFilter.
                return selectStatement + @" where exists (select 'x' from dbo.users_tracking usr 
                                                   where usr.user_id = t.objectid and t.objecttype = 1 and
                                                         usr.user_id in (" + userIdFilter + @"))
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form of the user-only moderation check.
                return selectStatement + @" where exists (select 'x' from dbo.users usr 
                                                   where usr.user_id = t.objectid and t.objecttype = 1 and
                                                         usr.user_id in (" + userIdFilter + @"))
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }

    #endregion
}
