/*
 * Builds the filtering tail of SQL queries that select flag object rows for folder, content and
 * user-generated-content synchronization, by appending text to a select statement the caller
 * supplies. Each method asks EWSCompatibilityHelper whether the site version supports
 * EWSFunctionality.SyncServicesEng41985. If it does, the method checks against the *_tracking
 * tables; otherwise it checks against the plain tables. A row is kept when a linked flag
 * definition reaches the requested folders or content, and every query ends with the timestamp
 * condition from TimestampFilterClause.Generate("t"). Every filter value is joined into the
 * returned SQL string as written.
 */
using System;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// Implements three sync builder interfaces, so one instance answers folder, content and
    /// user-generated-content requests; it declares no fields of its own.
    /// </summary>
    [Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia), QueryBuilderClass]
    public class FlagObjectTblQueryBuilder: BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder
    {
        /// <summary>
        /// Passes the site version to the base class; each method reads it back through
        /// Version.SiteVersion to choose between tracking and plain tables.
        /// </summary>
        public FlagObjectTblQueryBuilder(VersionDetail siteVersion): base(siteVersion)
        { }

        /// <summary>
        /// Keeps flag rows whose flag definition, matched on id and language, is attached to one of
        /// the listed folders through the folder flag and content folder tables. folderIdFilter is
        /// pasted inside "in (...)" in both exists branches, so it must already be a non-empty
        /// comma-separated SQL list; for "12,15" each branch reads "cf.folder_id in (12,15)".
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // All three methods in this class use the same test on the same site version, so for a
            // given site they all take the same branch.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                // The two exists tests joined by OR require flag_object_type 1 and 0 respectively,
                // so a row with any other type value is never selected. The parentheses around the
                // OR pair make the trailing timestamp condition apply to both tests, not just the
                // second.
                return selectStatement + @" where (exists (select 'x' from flag_def_tbl_tracking fd
                                                        inner join folder_flag_tbl_tracking ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl_tracking cf
                                                            on ff.folder_id = cf.folder_id 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                            and fd.flag_def_id = t.flag_def_id and fd.flag_def_lang = t.flag_def_lang and t.flag_object_type = 1
                                                    ) 
                                             or exists (select 'x' from flag_def_tbl fd
                                                        inner join folder_flag_tbl_tracking ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl_tracking cf
                                                            on ff.folder_id = cf.folder_id 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                            and fd.flag_def_id = t.flag_def_id and fd.flag_def_lang = t.flag_def_lang and t.flag_object_type = 0
                                                    ))
                                            and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Plain-table form of the same two-branch test; because it uses exists, a
                // definition attached to several listed folders still yields its row once rather
                // than once per folder.
                return selectStatement + @" where (exists (select 'x' from flag_def_tbl fd
                                                        inner join folder_flag_tbl ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl cf
                                                            on ff.folder_id = cf.folder_id 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                            and fd.flag_def_id = c.flag_def_id and fd.flag_def_lang = c.flag_def_lang and c.flag_object_type = 1
                                                    ) 
                                             or exists (select 'x' from flag_def_tbl fd
                                                        inner join folder_flag_tbl ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl cf
                                                            on ff.folder_id = cf.folder_id 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                            and fd.flag_def_id = c.flag_def_id and fd.flag_def_lang = c.flag_def_lang and c.flag_object_type = 0
                                                    ))
                                            and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Keeps flag rows whose definition is attached to a folder holding at least one content
        /// item accepted by the content sync filter. The filter text comes from
        /// ContentSyncFilter.GetInstance().Generate, given alias con and the template's
        /// id-and-language clause, and is generated twice, once per exists branch.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                // These subqueries have no where keyword: the filter and the flag definition match
                // are appended with "and" to the on condition of the final join with
                // content_tracking, which for inner joins selects the same rows a where clause
                // would. The branches again require flag_object_type 0 and 1.
                return selectStatement + @" where (exists (select 'x' from flag_def_tbl_tracking fd
                                                        inner join folder_flag_tbl_tracking ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl_tracking cf
                                                            on ff.folder_id = cf.folder_id 
                                                        inner join content_tracking con
                                                            on con.folder_id = cf.folder_id
                                                        and " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        and fd.flag_def_id = t.flag_def_id and fd.flag_def_lang = t.flag_def_lang and t.flag_object_type = 0
                                                    ) 
                                            or exists (select 'x' from flag_def_tbl_tracking fd
                                                        inner join folder_flag_tbl_tracking ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl_tracking cf
                                                            on ff.folder_id = cf.folder_id 
                                                        inner join content_tracking con
                                                            on con.folder_id = cf.folder_id
                                                        and " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        and fd.flag_def_id = t.flag_def_id and fd.flag_def_lang = t.flag_def_lang and t.flag_object_type = 1
                                                    ))
                                            and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Plain-table form joining content instead of content_tracking; the generated
                // filter must name columns that exist on content under alias con.
                return selectStatement + @" where (exists (select 'x' from flag_def_tbl fd
                                                        inner join folder_flag_tbl ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl cf
                                                            on ff.folder_id = cf.folder_id 
                                                        inner join content con
                                                            on con.folder_id = cf.folder_id
                                                        and " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        and fd.flag_def_id = c.flag_def_id and fd.flag_def_lang = c.flag_def_lang and c.flag_object_type = 0
                                                    ) 
                                            or exists (select 'x' from flag_def_tbl fd
                                                        inner join folder_flag_tbl ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl cf
                                                            on ff.folder_id = cf.folder_id 
                                                        inner join content con
                                                            on con.folder_id = cf.folder_id
                                                        and " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        and fd.flag_def_id = c.flag_def_id and fd.flag_def_lang = c.flag_def_lang and c.flag_object_type = 1
                                                    ))
                                            and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Needs no folder or user list: a flag row is kept when its flag definition still exists,
        /// matched on id and language, or when its flag item id is present in the flag item table,
        /// and the timestamp condition holds.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                // The OR is wrapped in parentheses so the timestamp condition applies to both
                // exists tests; a row whose definition and item are both absent is dropped.
                return selectStatement + @" where (exists (select 'x' from flag_def_tbl_tracking fd 
                                                      where fd.flag_def_id = t.flag_def_id and fd.flag_def_lang = t.flag_def_lang)
                                        or exists (select 'x' from flag_item_tbl_tracking fi 
                                                   where fi.flag_item_id = t.flag_item_id))	
                                        and " + TimestampFilterClause.Generate("t");
            }
            else 
            {
                // Plain-table version of the same check against flag_def_tbl and flag_item_tbl.
                return selectStatement + @" where (exists (select 'x' from flag_def_tbl fd 
                                                      where fd.flag_def_id = c.flag_def_id and fd.flag_def_lang = c.flag_def_lang)
                                        or exists (select 'x' from flag_item_tbl fi 
                                                   where fi.flag_item_id = c.flag_item_id))	
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
