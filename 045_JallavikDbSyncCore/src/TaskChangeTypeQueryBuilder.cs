/*
 * Builds SQL that limits a table keyed by entry_id, aliased t, to rows whose task history entry
 * belongs to a task on synced content. Both methods go from t to task_history by entry_id, and
 * from there to tasks by task_id. The folder query then joins the task's content in its language
 * and checks the folder list. The content query applies ContentSyncFilter to the task row itself.
 * The VER820 check on the site version picks *_tracking or plain tables, and the timestamp clause
 * for t is appended last.
 */
namespace Jallavik.DbSync.Core
{
	using System;	
	using Jallavik.FileSync.Common;

	// FOLDER + CONTENT
	[QueryBuilderClass]
	[Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class TaskChangeTypeQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// The version goes to the base class, and both methods read this.Version.SiteVersion from
        /// it on each call.
        /// </summary>
        public TaskChangeTypeQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }

        /// <summary>
        /// folderIdFilter is inserted as-is into IN (...) and must be a non-empty SQL list of
        /// folder ids. selectStatement must alias the target as t and have no where clause.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // Example: entry 55 appears in task history for task 8, task 8 is on content 40 in
                // language 1, content 40 in language 1 is in folder 12, and the filter is 12. Both
                // exists levels succeed, so the row with entry_id 55 is kept.
                return selectStatement + @" where exists (select 'x' from task_history_tracking th where th.entry_id = t.entry_id and exists 
                                                        (select 'x' from tasks_tracking tsk
                                                            inner join content_tracking con on con.content_id = tsk.content_id and 
                                                                                      con.content_language = tsk.content_language
                                                            inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                            cf.folder_id in (" + folderIdFilter + @")
                                                            WHERE tsk.task_id = th.task_id 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from task_history th where th.entry_id = t.entry_id and exists 
                                                        (select 'x' from tasks tsk
                                                            inner join content con on con.content_id = tsk.content_id and 
                                                                                      con.content_language = tsk.content_language
                                                            inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                            cf.folder_id in (" + folderIdFilter + @")
                                                            WHERE tsk.task_id = th.task_id 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }

        /// <summary>
        /// There is no content join here. The filter is generated for alias tsk, so it is tested
        /// against the task's own columns as ContentSyncFilter names them.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // A t row passes when any history record with its entry_id refers to a task that
                // satisfies the generated filter.
                return selectStatement + @" where exists (select 'x' from task_history_tracking th 
                                                      where th.entry_id = t.entry_id and exists 
                                                        (select 'x' from tasks_tracking tsk
                                                         where tsk.task_id = th.task_id and
                                                            " + ContentSyncFilter.GetInstance().Generate("tsk", template.GetIdAndLangClause()) + @"
                                                        )
                                                      )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from task_history th 
                                                      where th.entry_id = t.entry_id and exists 
                                                        (select 'x' from tasks tsk
                                                         where tsk.task_id = th.task_id and
                                                            " + ContentSyncFilter.GetInstance().Generate("tsk", template.GetIdAndLangClause()) + @"
                                                        )
                                                      )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
		}
	}
}
