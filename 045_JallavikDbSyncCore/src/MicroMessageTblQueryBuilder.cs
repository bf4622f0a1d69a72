/*
 * Builds folder, content, user-generated-content and user sync queries for a micro-message table,
 * each as a WHERE clause appended to a select the caller supplies. Rows are tied to a user through
 * their UserID column. A row qualifies when its user exists and, depending on the method, owns
 * content in the listed folders, owns content passing the content filter, or is among the listed
 * user ids. Each method runs the ShadowTable compatibility check on Version.SiteVersion and then
 * reads either the *_tracking tables or the base tables. Each ends with the TimestampFilterClause
 * condition for alias t.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// MicroMessageTblQueryBuilder class
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class MicroMessageTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        public MicroMessageTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// A message qualifies when its author owns at least one content item in a listed folder;
        /// EXISTS keeps each message once however many such items there are. folderIdFilter is
        /// inserted verbatim into IN (...), so an empty string gives IN (), which is not valid SQL.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                        inner join content_tracking con on con.user_id = usr.user_id
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @") 
                                                        where usr.user_id = t.UserID
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // The base-table branch correlates on c.UserID, so the supplied select must define
            // alias c besides t.
            return selectStatement + @" where exists (select 'x' from users usr
                                                        inner join content con on con.user_id = usr.user_id
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @") 
                                                        where usr.user_id = c.UserID
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Joins users to their content and applies the ContentSyncFilter condition built for alias
        /// con, so a message is kept when its author owns any content passing the template's
        /// id-and-language clause.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                        inner join content_tracking con on con.user_id = usr.user_id
                                                        where usr.user_id = t.UserID and
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from users usr
                                                        inner join content con on con.user_id = usr.user_id
                                                        where usr.user_id = c.UserID and
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps messages whose author row exists; no caller filter is applied, only existence and
        /// the timestamp clause.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                      where usr.user_id = t.userid)
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from users usr
                                                      where usr.user_id = c.userid)
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Restricts to authors in userIdFilter: for example "5,9" gives usr.user_id in (5,9). The
        /// join to users also drops messages whose author row is missing.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                         where usr.user_id = t.userid and 
                                                         usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from users usr
                                                         where usr.user_id = c.userid and 
                                                         usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
