/*
 * Appends filter text to a caller's select statement to choose form validation edit rows for
 * folder, content, user-generated-content and user synchronization. Rows are tied to content by
 * content_id and content_language, and to users by user_id. Each method picks tracking or plain
 * tables from the same site-version compatibility check and ends with the timestamp condition for
 * alias t.
 */
using System;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable, QueryBuilderClass, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class FormValidationEditQueryBuilder: BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        public FormValidationEditQueryBuilder(VersionDetail siteVersion): base(siteVersion)
        { }

        /// <summary>
        /// Filters with inner joins rather than exists, so the appended text starts with "inner
        /// join" and selectStatement must end at a point where further joins are legal, after its
        /// from clause. The where keyword is supplied here, before the timestamp condition. The
        /// folder list sits in the join condition, so rows whose content lies outside the listed
        /// folders are removed by the join itself.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                return selectStatement + @" inner join content_tracking con on con.content_id = t.content_id and 
                                                                  con.content_language = t.content_language
                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and 
                                                                            cf.folder_id in (" + folderIdFilter + @")
                                        where " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" inner join content con on con.content_id = c.content_id and 
                                                                  con.content_language = c.content_language
                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and 
                                                                            cf.folder_id in (" + folderIdFilter + @")
                                        where " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// These rows carry content_id and content_language themselves, so the content sync filter
        /// is applied directly to the row alias with no subquery, giving "where &lt;filter&gt; and
        /// &lt;timestamp&gt;".
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                return selectStatement + " where " + ContentSyncFilter.GetInstance().Generate("t", template.GetIdAndLangClause()) + " and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + " where " + ContentSyncFilter.GetInstance().Generate("c", template.GetIdAndLangClause()) + " and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Keeps rows whose user_id still exists in the users table, whatever folder or content
        /// they belong to.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                      where t.user_id = usr.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from users usr 
                                                      where c.user_id = usr.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Like the user-generated query, but the matching user must also be in userIdFilter, which
        /// is spliced verbatim inside "in (...)"; for "4,8" the subquery reads "usr.user_id in
        /// (4,8)". The caller must pass a non-empty SQL list.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                        where t.user_id = usr.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )	
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from users usr 
                                                        where c.user_id = usr.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )	
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
