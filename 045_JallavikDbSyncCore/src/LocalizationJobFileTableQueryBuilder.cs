/*
 * Appends the filter that picks job file rows for a folder sync or a content sync to the caller's
 * select statement, then ANDs on the clause that TimestampFilterClause.Generate builds for alias
 * t. A file row is reached through its job: each filter looks in localizationskeletontable for
 * rows that share its jobid. The select statement must expose its row source as alias t. It must
 * also end where a where clause can follow, since " where" is appended with only a leading space
 * to separate it.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using Jallavik.FileSync.Common;

    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    public class LocalizationJobFileTableQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public LocalizationJobFileTableQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }

        /// <summary>
        /// A row is kept when its jobid belongs to any skeleton row whose itemid is content in a
        /// chosen folder. With folderIdFilter "3,7" the subquery reads con.folder_id in (3,7). A
        /// job with several matching skeleton rows is still returned once, since IN only tests
        /// membership.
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
        /// The filter text is generated for alias sk with the columns itemid and sourcelanguage,
        /// and it sits inside the EXISTS. It therefore limits which skeleton rows count for the
        /// job. The selected 'x' is never read, because EXISTS only tests whether a row is found.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                      @" where exists (select 'x' from localizationskeletontable sk where 
                                                        sk.jobid = t.jobid and
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("sk", template.GetIdAndLangClause(), "itemid", "sourcelanguage", null) + @"
                                                        ) 
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                                      @" where exists (select 'x' from localizationskeletontable sk where 
                                                        sk.jobid = c.jobid and
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("sk", template.GetIdAndLangClause(), "itemid", "sourcelanguage", null) + @"
                                                        ) 
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
