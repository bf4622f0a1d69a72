/*
 * Builds the filtering end of SQL statements for the task-type table, aliased t, for folder-based
 * and content-based sync. Each method takes a select statement from the caller and appends a where
 * clause. The clause keeps a task-type row only when at least one task row with its task_type_id
 * passes the folder or content condition, then ANDs in the shared timestamp predicate on t. Both
 * methods ask EWSCompatibilityHelper whether the site version supports tracking. If it does, they
 * read the *_tracking tables; otherwise they read the base tables, and the two branches emit the
 * same SQL.
 */
#region Using Directives

using System;
using System.Data.SqlClient;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;

using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;

#endregion Using Directives

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// The select statement passed to either method must alias the task-type table as t and must
    /// not carry a where clause of its own, because each method appends " where ...".
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class TaskTypeTblQueryBuilder : BaseTableQueryBuilder,
                                           IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public TaskTypeTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        { }

        /// <summary>
        /// Folder sync keeps a task type when a task using it points, by both content_id and
        /// content_language, at content in a folder listed in folderIdFilter. folderIdFilter is
        /// pasted verbatim inside in (...), so it must already be a SQL list such as 12, 40. An
        /// empty string leaves in (), which T-SQL rejects.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement +
                      @" where exists (select 'x' from tasks_tracking tsk
                                                        inner join content_tracking con on con.content_id = tsk.content_id and 
                                                                                  con.content_language = tsk.content_language
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                        cf.folder_id in (" + folderIdFilter +
                @") 
                                                        WHERE tsk.task_type_id = t.task_type_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Same shape as the tracking branch, but over tasks, content and
                // content_folder_tbl.
                return selectStatement + 
                      @" where exists (select 'x' from tasks tsk
                                                        inner join content con on con.content_id = tsk.content_id and 
                                                                                  con.content_language = tsk.content_language
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                        cf.folder_id in (" + folderIdFilter +
                @") 
                                                        WHERE tsk.task_type_id = t.task_type_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Content sync keeps a task type when some task using it passes the predicate
        /// ContentSyncFilter builds for alias tsk from the template's id-and-language clause; the
        /// three trailing nulls are passed as written. Because this is an exists semi-join, a type
        /// used by many matching tasks still comes out as one row.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement +
                    @" where exists (select 'x' from tasks_tracking tsk
                                                      WHERE tsk.task_type_id = t.task_type_id and
                                                        " + ContentSyncFilter.GetInstance().Generate("tsk", template.GetIdAndLangClause(), null, null, null) +
                    @"
                                                      )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table counterpart that reads the tasks table.
                return selectStatement +
                      @" where exists (select 'x' from tasks tsk
                                                      WHERE tsk.task_type_id = t.task_type_id and
                                                        " + ContentSyncFilter.GetInstance().Generate("tsk", template.GetIdAndLangClause(), null, null, null) +
                    @"
                                                      )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
