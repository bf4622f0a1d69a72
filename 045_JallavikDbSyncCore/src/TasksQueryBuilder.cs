/*
 * Appends filter SQL to a select over the tasks table for four sync modes: by folder, by content,
 * for user-generated content and by user. Folder sync extends the statement with inner joins ahead
 * of its where clause. The other three modes only add a where clause. Each method picks tracking
 * or base tables from the site version via EWSCompatibilityHelper. Each one ends with the
 * timestamp predicate on alias t.
 */
#region Using Directives

using System;
using System.Data.SqlClient;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;

using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;
using Jallavik.Cms.Contracts;

#endregion Using Directives

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// Callers pick the method that matches the sync mode. The only value the methods read besides
    /// their arguments is Version.SiteVersion, which the branch checks use.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class TasksQueryBuilder : BaseTableQueryBuilder, 
                                     IFolderSyncQueryBuilder, IContentSyncQueryBuilder,
                                     IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        public TasksQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        { }

        /// <summary>
        /// Inner-joins each task to its content row on id and language, and that content to a
        /// folder in folderIdFilter. A task whose content is in no listed folder is dropped. The
        /// select statement must stop before any where so the joins can follow it. folderIdFilter
        /// goes verbatim into in (...).
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + 
                      @" inner join content_tracking con on con.content_id = t.content_id and 
                                                                  con.content_language = t.content_language
                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                            cf.folder_id in (" + folderIdFilter + @")
                                        where " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // The base-table branch joins through alias c, while the timestamp predicate still
                // names t, so the select statement passed in must define both aliases.
                return selectStatement + 
                      @" inner join content con on con.content_id = c.content_id and 
                                                                  con.content_language = c.content_language
                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                            cf.folder_id in (" + folderIdFilter + @")
                                        where " + TimestampFilterClause.Generate("t"); 
            }
        }

        /// <summary>
        /// Content sync filters the task rows themselves. ContentSyncFilter gets the alias plus the
        /// column names content_id and content_language, which it matches against the template's
        /// id-and-language clause.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + @" where " + ContentSyncFilter.GetInstance().Generate("t", template.GetIdAndLangClause(), "content_id", "content_language", null) + @" 
                                                and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // The content predicate is built on alias c and the timestamp predicate on t, so
                // both aliases must be in scope.
                return selectStatement + @" where " + ContentSyncFilter.GetInstance().Generate("c", template.GetIdAndLangClause(), "content_id", "content_language", null) + @" 
                                                and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Keeps tasks whose assigning or assigned user exists in users. Because the or sits inside
        /// the exists, one matching user in either role is enough.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + @" where  exists (select 'x' from users_tracking usr 
                                                       where usr.user_id = t.assigned_by_user_id or
                                                             usr.user_id = t.assigned_to_user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Same test, with the user columns read through alias c.
                return selectStatement + @" where  exists (select 'x' from users usr 
                                                       where usr.user_id = c.assigned_by_user_id or
                                                             usr.user_id = c.assigned_to_user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// User sync repeats the user-generated test but also requires the matched user to be in
        /// userIdFilter. The parentheses around the or make the in (...) apply to both roles.
        /// userIdFilter is spliced verbatim and must be a valid SQL list.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + " where exists (select 'x' from users_tracking usr " +  
                                                       @" where (usr.user_id = t.assigned_by_user_id or
                                                               usr.user_id = t.assigned_to_user_id) and
                                                        usr.user_id in (" + userIdFilter +
                                                     @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Alias c again supplies the assigned-by and assigned-to columns.
                return selectStatement + " where exists (select 'x' from users usr " + 
                                                       @" where (usr.user_id = c.assigned_by_user_id or
                                                               usr.user_id = c.assigned_to_user_id) and
                                                        usr.user_id in (" + userIdFilter +
                                                     @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
