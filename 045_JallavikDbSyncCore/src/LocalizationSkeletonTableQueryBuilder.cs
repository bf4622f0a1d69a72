/*
 * Picks skeleton rows by matching each row's ItemID against content. The folder filter checks
 * content for a folder_id in the caller's list. The content filter applies the generated filter
 * straight to the row, with no subquery.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using Jallavik.FileSync.Common;

    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    public class LocalizationSkeletonTableQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public LocalizationSkeletonTableQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }

        /// <summary>
        /// A skeleton row is kept when content with id ItemID lies in a listed folder. Several
        /// matching content rows still yield the row once, as EXISTS stops at the first match.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                      @" where exists (select 'x' from content con where c.ItemID = con.content_id and con.folder_id in (" + folderIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                                      @" where exists (select 'x' from content con where c.ItemID = con.content_id and con.folder_id in (" + folderIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// This builder passes template.GetIdClause() rather than the id-and-language clause, with
        /// ItemID as the id column and null for the language column.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                      @" where " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("c", template.GetIdClause(), "ItemID", null, null) + " and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                                @" where " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("c", template.GetIdClause(), "ItemID", null, null) + " and " + TimestampFilterClause.Generate("t");
        }
    }
}
