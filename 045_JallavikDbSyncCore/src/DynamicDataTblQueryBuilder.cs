/*
 * Builds SQL text that narrows a caller-supplied select over dynamic data rows to the rows tied to
 * chosen folders, content items or users. Each Generate method appends join and where text to
 * selectStatement and returns the result; it runs nothing and keeps no state beyond the site
 * version held by the base class. Every method picks one of two SQL texts with the same
 * compatibility check on that version. The first reads the _tracking tables and correlates to
 * alias t. The second reads base tables in its exists subqueries and, in the folder and content
 * queries, correlates them to alias c, so the caller's select must define both aliases.
 */
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// Query builder for dynamic data rows that serves folder, content and user sync through the
    /// three interfaces it implements. It declares no fields of its own, so each call depends only
    /// on its arguments and the inherited site version.
    /// </summary>
    [System.SerializableAttribute()]
    [Jallavik.DbSync.Core.QueryBuilderClassAttribute()]
    [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class DynamicDataTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        /// <summary>
        /// Passes the site version to the base class; every method later reads it through
        /// this.Version.SiteVersion to choose between its two SQL texts.
        /// </summary>
        public DynamicDataTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// Keeps a dynamic data row when two things hold. First, its five-column key (object_id,
        /// definition_object_id, definition_id, content_language, value_order) matches a tracking
        /// row that passes the TimestampFilterClause condition. Second, the same key can be reached
        /// from a folder in folderIdFilter, either through the content item the row belongs to or
        /// because the row's object_id is itself a folder id. folderIdFilter is placed verbatim
        /// inside both IN (...) lists, so it must be a non-empty, comma-separated list of SQL
        /// literals such as "3,17,42".
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // The check decides which table family feeds the exists subqueries and which outer
            // alias they compare against. Both texts share the t2 join built from
            // dynamic_data_tbl_tracking and alias t.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                // The t2 inner join acts as a filter: it drops every row of t that has no tracking
                // counterpart whose ti columns pass the TimestampFilterClause condition. The first
                // exists goes from dynamic data to content_tracking (same id and language) to the
                // folder. The second treats the row's object_id as a folder id directly. The two
                // are OR-ed, and only definitions whose object_type is 0, 1, 2 or 8 take part in
                // either path. For example, with folderIdFilter "7", a row whose object_id is 7
                // passes the second exists even when no content item points at it.
                return selectStatement + @" 
                                            inner join (select * from dynamic_data_tbl_tracking ti where " + TimestampFilterClause.Generate("ti") + @" ) t2 on (t2.[object_id]=t.[object_id] and t2.[definition_object_id]=t.[definition_object_id] and t2.[definition_id]=t.[definition_id] and t2.[content_language]=t.[content_language] and t2.[value_order]=t.[value_order])
                                            where exists 
                                                (select 'x' from 
                                                    (select dynde.id as definition_id, dynde.object_type, dynda.object_id, dynda.content_language, dynda.definition_object_id, dynda.value_order 
                                                        from dynamic_data_tbl_tracking dynda
                                                            inner join dynamic_definition_tbl_tracking dynde
                                                               on dynde.id = dynda.definition_id and dynde.object_type in (0,1,2,8)) dyno
                                                            inner join content_tracking con
                                                                on con.content_id = dyno.object_id and con.content_language = dyno.content_language
                                                            inner join content_folder_tbl_tracking cf
                                                                on cf.folder_id = con.folder_id
                                                        and cf.folder_id in (" + folderIdFilter + @")
                                                        where dyno.object_id = t.object_id and
                                                              dyno.definition_object_id = t.definition_object_id and 
                                                              dyno.definition_id = t.definition_id and 
                                                              dyno.content_language = t.content_language and 
                                                              dyno.value_order = t.value_order
                                                    )
                                                or
                                                exists (select 'x' from 
                                                            (select dynde.id as definition_id, dynde.object_type, dynda.object_id, dynda.content_language, dynda.definition_object_id, dynda.value_order 
                                                                from dynamic_data_tbl_tracking dynda
                                                                inner join dynamic_definition_tbl_tracking dynde
                                                                    on dynde.id = dynda.definition_id and dynde.object_type in (0,1,2,8)
                                                            ) dyno
                                                        --inner join content con
                                                        -- on con.folder_id = dyno.object_id
                                                        inner join content_folder_tbl_tracking cf
                                                            on cf.folder_id = dyno.object_id
                                                        and 
                                                            cf.folder_id in (" + folderIdFilter + @")
                                                          where dyno.object_id = t.object_id and
                                                                dyno.definition_object_id = t.definition_object_id and 
                                                                dyno.definition_id = t.definition_id and 
                                                                dyno.content_language = t.content_language and 
                                                                dyno.value_order = t.value_order
                                                       )";
            }

            // This text has the same shape, but the exists subqueries read dynamic_data_tbl,
            // dynamic_definition_tbl, content and content_folder_tbl and compare their keys with
            // alias c. The t2 join still reads dynamic_data_tbl_tracking and matches alias t, so
            // the select must expose the key columns under both aliases. The returned string ends
            // with a space, which the other branch does not add.
            return selectStatement + @" inner join (select * from dynamic_data_tbl_tracking ti where " + TimestampFilterClause.Generate("ti") + @" ) t2 on (t2.[object_id]=t.[object_id] and t2.[definition_object_id]=t.[definition_object_id] and t2.[definition_id]=t.[definition_id] and t2.[content_language]=t.[content_language] and t2.[value_order]=t.[value_order])
                                            where exists 
                                                (select 'x' from 
                                                    (select dynde.id as definition_id, dynde.object_type, dynda.object_id, dynda.content_language, dynda.definition_object_id, dynda.value_order 
                                                        from dynamic_data_tbl dynda
                                                            inner join dynamic_definition_tbl dynde
                                                               on dynde.id = dynda.definition_id and dynde.object_type in (0,1,2,8)) dyno
                                                            inner join content con
                                                                on con.content_id = dyno.object_id and con.content_language = dyno.content_language
                                                            inner join content_folder_tbl cf
                                                                on cf.folder_id = con.folder_id
                                                        and cf.folder_id in (" + folderIdFilter + @")
                                                        where dyno.object_id = c.object_id and
                                                              dyno.definition_object_id = c.definition_object_id and 
                                                              dyno.definition_id = c.definition_id and 
                                                              dyno.content_language = c.content_language and 
                                                              dyno.value_order = c.value_order
                                                    )
                                                or
                                                exists (select 'x' from 
                                                            (select dynde.id as definition_id, dynde.object_type, dynda.object_id, dynda.content_language, dynda.definition_object_id, dynda.value_order 
                                                                from dynamic_data_tbl dynda
                                                                inner join dynamic_definition_tbl dynde
                                                                    on dynde.id = dynda.definition_id and dynde.object_type in (0,1,2,8)
                                                            ) dyno
                                                        --inner join content con
                                                        -- on con.folder_id = dyno.object_id
                                                        inner join content_folder_tbl cf
                                                            on cf.folder_id = dyno.object_id
                                                        and 
                                                            cf.folder_id in (" + folderIdFilter + @")
                                                          where dyno.object_id = c.object_id and
                                                                dyno.definition_object_id = c.definition_object_id and 
                                                                dyno.definition_id = c.definition_id and 
                                                                dyno.content_language = c.content_language and 
                                                                dyno.value_order = c.value_order
                                                       ) ";
        }

        /// <summary>
        /// Has the same layout as the folder query, but the folder IN list is replaced by the
        /// condition BaseSyncFilter&lt;ContentSyncFilter&gt; builds for alias con from
        /// template.GetIdAndLangClause(), with its last three arguments null. That condition is
        /// generated twice per text, once for each exists subquery.
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // In the newer branch, both exists subqueries use tracking tables throughout.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                // First exists: the content item whose content_id and content_language equal the
                // row's object_id and content_language must satisfy the generated condition.
                // Second exists: some content item whose folder_id equals the row's object_id must
                // satisfy it, so rows attached to a folder are kept when any item in that folder
                // is selected. The generated text follows "and" inside a join's on clause, so it
                // must be a bare boolean expression on con with no leading keyword.
                return selectStatement + @" inner join (select * from dynamic_data_tbl_tracking ti where " + TimestampFilterClause.Generate("ti") + @" ) t2 on (t2.[object_id]=t.[object_id] and t2.[definition_object_id]=t.[definition_object_id] and t2.[definition_id]=t.[definition_id] and t2.[content_language]=t.[content_language] and t2.[value_order]=t.[value_order])
                                            where exists 
                                                (select 'x' from 
                                                        (select dynde.id as definition_id, dynde.object_type, dynda.object_id, dynda.content_language, dynda.definition_object_id, dynda.value_order 
                                                            from dynamic_data_tbl_tracking dynda
                                                            inner join dynamic_definition_tbl_tracking dynde
                                                                on dynde.id = dynda.definition_id and dynde.object_type in (0,1,2,8)) dyno
                                                            inner join content_tracking con 
                                                                on con.content_id = dyno.object_id and con.content_language = dyno.content_language
                                                        and 
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                              where dyno.object_id = t.object_id and
                                                                    dyno.definition_object_id = t.definition_object_id and 
                                                                    dyno.definition_id = t.definition_id and 
                                                                    dyno.content_language = t.content_language and 
                                                                    dyno.value_order = t.value_order
                                                        )
                                                or
                                                exists (select 'x' from 
                                                            (select dynde.id as definition_id, dynde.object_type, dynda.object_id, dynda.content_language, dynda.definition_object_id, dynda.value_order 
                                                                from dynamic_data_tbl_tracking dynda
                                                                inner join dynamic_definition_tbl_tracking dynde
                                                                    on dynde.id = dynda.definition_id and dynde.object_type in (0,1,2,8)
                                                            ) dyno
                                                        inner join content_tracking con on con.folder_id = dyno.object_id
                                                        and 
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                              where dyno.object_id = t.object_id and
                                                                    dyno.definition_object_id = t.definition_object_id and 
                                                                    dyno.definition_id = t.definition_id and 
                                                                    dyno.content_language = t.content_language and 
                                                                    dyno.value_order = t.value_order
                                                        )";
            }

            // This text applies the same logic to content and the untracked dynamic tables,
            // correlated to alias c. The t2 filter join still uses dynamic_data_tbl_tracking and
            // alias t.
            return selectStatement + @" inner join (select * from dynamic_data_tbl_tracking ti where " + TimestampFilterClause.Generate("ti") + @" ) t2 on (t2.[object_id]=t.[object_id] and t2.[definition_object_id]=t.[definition_object_id] and t2.[definition_id]=t.[definition_id] and t2.[content_language]=t.[content_language] and t2.[value_order]=t.[value_order])
                                            where exists 
                                                (select 'x' from 
                                                        (select dynde.id as definition_id, dynde.object_type, dynda.object_id, dynda.content_language, dynda.definition_object_id, dynda.value_order 
                                                            from dynamic_data_tbl dynda
                                                            inner join dynamic_definition_tbl dynde
                                                                on dynde.id = dynda.definition_id and dynde.object_type in (0,1,2,8)) dyno
                                                            inner join content con 
                                                                on con.content_id = dyno.object_id and con.content_language = dyno.content_language
                                                        and 
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                              where dyno.object_id = c.object_id and
                                                                    dyno.definition_object_id = c.definition_object_id and 
                                                                    dyno.definition_id = c.definition_id and 
                                                                    dyno.content_language = c.content_language and 
                                                                    dyno.value_order = c.value_order
                                                        )
                                                or
                                                exists (select 'x' from 
                                                            (select dynde.id as definition_id, dynde.object_type, dynda.object_id, dynda.content_language, dynda.definition_object_id, dynda.value_order 
                                                                from dynamic_data_tbl dynda
                                                                inner join dynamic_definition_tbl dynde
                                                                    on dynde.id = dynda.definition_id and dynde.object_type in (0,1,2,8)
                                                            ) dyno
                                                        inner join content con on con.folder_id = dyno.object_id
                                                        and 
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                              where dyno.object_id = c.object_id and
                                                                    dyno.definition_object_id = c.definition_object_id and 
                                                                    dyno.definition_id = c.definition_id and 
                                                                    dyno.content_language = c.content_language and 
                                                                    dyno.value_order = c.value_order
                                                        )";
        }

        /// <summary>
        /// Appends a where clause, so selectStatement must not already end in one. It keeps rows
        /// whose definition_object_id is 2 and whose object_Id is a user id listed in userIdFilter,
        /// then ANDs the TimestampFilterClause condition on t. Unlike the folder and content
        /// queries, this one has no t2 join. userIdFilter goes verbatim into IN (...); for example,
        /// "12,15" admits only users 12 and 15, and only if they exist in the user table.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            // Only the user table differs between the two texts: users_tracking here and users
            // below. Both compare with alias t, so this method needs no alias c.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr  
                                                        WHERE t.object_Id = usr.user_id and t.definition_object_id = 2 and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from users usr  
                                                        WHERE t.object_Id = usr.user_id and t.definition_object_id = 2 and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

    }
}
