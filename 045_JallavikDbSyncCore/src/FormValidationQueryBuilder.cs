/*
 * Appends filter text to a caller's select statement to choose form validation rows for folder,
 * content, user-generated-content and user synchronization. Rows reach folders through their
 * content (content_id plus content_language) and reach users through user_id. Each method picks
 * tracking or plain tables from the same site-version compatibility check and finishes with the
 * timestamp condition for alias t.
 */
using System;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable, QueryBuilderClass, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class FormValidationQueryBuilder: BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        public FormValidationQueryBuilder(VersionDetail siteVersion): base(siteVersion)
        { }

        /// <summary>
        /// Unlike most builders here, it narrows rows with inner joins, so selectStatement must end
        /// where a join clause may follow. The join to content matches both id and language, and
        /// the join to the content folder table carries the folder list, so only rows whose content
        /// sits in a listed folder survive. The where keyword is added here, before the timestamp
        /// condition.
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
        /// No subquery is needed because each row holds its own content id and language; the
        /// content sync filter is generated for the row alias and combined with the timestamp
        /// condition by "and".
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
        /// Selects rows whose user still exists in the users table, with no folder or content
        /// restriction.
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
        /// Adds the explicit user list to the user-existence test; userIdFilter is inserted between
        /// the parentheses unchanged, so "2,6" yields "usr.user_id in (2,6)". It must be a
        /// non-empty SQL list.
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
