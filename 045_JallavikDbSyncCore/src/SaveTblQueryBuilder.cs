/*
 * Appends WHERE clauses to a caller's SELECT so that save rows are limited by folder, content item
 * or user, each combined with the shared timestamp clause on alias t. Every method branches on
 * IsCompatible for IntelligenceRelatedContentRule with Version.SiteVersion. The true side filters
 * on t.folder_id or reads the *_tracking tables on alias t. The other side switches to
 * t.sync_folder_id, the base tables or alias c.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [QueryBuilderClass]
    public class SaveTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder,
        IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        /// <summary>
        /// Adds no state; siteVersion goes straight to the BaseTableQueryBuilder constructor.
        /// </summary>
        public SaveTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// The format places argument {1} before {0}: with folderIdFilter "5,7" the compatible
        /// branch yields " WHERE &lt;timestamp on t&gt; and t.folder_id IN (5,7) ", and the other
        /// branch tests t.sync_folder_id instead.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + String.Format(@" WHERE {1} and t.folder_id IN ({0}) ",
                    folderIdFilter, TimestampFilterClause.Generate("t"));
            }
            else
            {
                return selectStatement + String.Format(@" WHERE {1} and t.sync_folder_id IN ({0}) ",
                    folderIdFilter, TimestampFilterClause.Generate("t"));
            }
        }

        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + " WHERE "
                    + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate(@"c", template.GetIdAndLangClause())
                    + " and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + " WHERE "
                    + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate(@"c", template.GetIdAndLangClause())
                    + " and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Keeps rows whose user_id exists in users_tracking (correlated on t) or in users
        /// (correlated on c); no id list is applied beyond the timestamp clause.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                      where usr.user_id = t.user_id)
                                        and " + TimestampFilterClause.Generate("t");

            }
            else
            {
                return selectStatement + @" where exists (select 'x' from users usr
                                                      where usr.user_id = c.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Narrows to rows whose user exists and is listed in userIdFilter, such as "12,40"; the
        /// subquery correlates on t.user_id when compatible and on c.user_id otherwise.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + $@" where exists (select 'x' from users_tracking usr
                                                         where usr.user_id = t.user_id and
                                                         usr.user_id in ({userIdFilter}) 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + $@" where exists (select 'x' from users usr
                                                         where usr.user_id = c.user_id and
                                                         usr.user_id in ({userIdFilter}) 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
