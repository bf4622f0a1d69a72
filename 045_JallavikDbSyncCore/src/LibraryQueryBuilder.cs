/*
 * Appends where text to a caller-supplied select over library rows, supporting sync by folder, by
 * content, of all user-generated rows, and by user list. Apart from the folder query, each method
 * uses the site version check from the base class to pick its outer alias. It uses t, with
 * users_tracking where users are read, when the check passes, and c, with users, otherwise. Every
 * text ends by ANDing the TimestampFilterClause condition on t.
 */
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;

namespace Jallavik.DbSync.Core
{
    [System.SerializableAttribute()]
    [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [Jallavik.DbSync.Core.QueryBuilderClassAttribute()]
    public class LibraryQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        public LibraryQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// This method has no version branch: rows are always matched on t.sync_folder_id, with the
        /// timestamp condition ({1}) placed before the folder list ({0}).
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            return selectStatement + string.Format(@"  WHERE {1} and t.sync_folder_id IN ({0})", folderIdFilter, TimestampFilterClause.Generate("t"));
        }

        /// <summary>
        /// The branch only changes which alias the generated content condition is applied to: t
        /// when the check passes, c otherwise.
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + " WHERE " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("t", template.GetIdAndLangClause(), null, null, null) + " and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + " WHERE " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("c", template.GetIdAndLangClause(), null, null, null) + " and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps every row whose user_id exists in the user table, with no id list, so rows whose
        /// user_id has no user row are dropped. The text is written with \r\n and \t escapes
        /// instead of a verbatim string, which affects only whitespace in the SQL.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + " where exists (select 'x' from users_tracking usr \r\n                                                      where t.user_id = usr.user_id)\t\r\n                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + " where exists (select 'x' from users usr \r\n                                                      where c.user_id = usr.user_id)\t\r\n                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Works like the user-generated query, but the matching user must also appear in
        /// userIdFilter, which is inserted verbatim; for example, "3,8" limits the result to users
        /// 3 and 8.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                        where t.user_id = usr.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from users usr 
                                                        where c.user_id = usr.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
