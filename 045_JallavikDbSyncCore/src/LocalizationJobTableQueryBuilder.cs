/*
 * Appends the WHERE text that picks job rows for four kinds of sync: by folder, by content, by
 * user-generated content and by user. Each method appends " where ..." to the caller's select
 * statement, so that statement must not already carry a where clause. Each method closes with an
 * AND of the clause TimestampFilterClause.Generate builds for alias t. When the
 * LocalizationTracking check passes, the user filters read users_tracking; otherwise they read
 * users.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using Jallavik.DbSync.Core;
    using Jallavik.FileSync.Common;

    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class LocalizationJobTableQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        public LocalizationJobTableQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }

        /// <summary>
        /// A job is kept when any of its skeleton rows has an itemid naming content in a listed
        /// folder. folderIdFilter is inserted verbatim as the body of the IN list, so it must be a
        /// comma-separated list such as "3,7".
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {   
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                   @" where t.jobid in (select jobid from localizationskeletontable sk
                                        inner join content con on con.content_id = sk.itemid and con.folder_id in (" + folderIdFilter + @"))
                                       and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                                   @" where t.jobid in (select jobid from localizationskeletontable sk
                                        inner join content con on con.content_id = sk.itemid and con.folder_id in (" + folderIdFilter + @"))
                                       and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Unlike the folder filter, no content table is joined here. The content filter text is
        /// generated for alias sk with the columns itemid and sourcelanguage, and it is tested
        /// directly on the skeleton rows of the job.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                @" where t.jobid in (select jobid from localizationskeletontable sk where " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("sk", template.GetIdAndLangClause(), "itemid", "sourcelanguage", null) + @"
                                                    )
                                       and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                                @" where t.jobid in (select jobid from localizationskeletontable sk where " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("sk", template.GetIdAndLangClause(), "itemid", "sourcelanguage", null) + @"
                                                    )
                                       and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps a job whose userid column, written without an underscore on this table, matches a
        /// user row. No user list is applied.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                           @" where exists (select 'x' from users_tracking usr
                                                      where usr.user_id = t.userid)
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                           @" where exists (select 'x' from users usr
                                                      where usr.user_id = c.userid)
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Adds a user list to the user-generated filter. With userIdFilter "12,40", only jobs
        /// whose user is 12 or 40, and whose user row exists, are returned.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                  @" where exists (select 'x' from users_tracking usr
                                                        where usr.user_id = t.userid and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                                @" where exists (select 'x' from users usr
                                                        where usr.user_id = c.userid and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
