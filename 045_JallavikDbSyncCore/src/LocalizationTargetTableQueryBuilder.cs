/*
 * Picks target rows, which reach content only through their skeleton: each filter finds the
 * LocalizationSkeletonTable row with the same SkeletonID and tests that row. The folder filter
 * nests a second EXISTS over content. The content filter hands the skeleton's ItemID and
 * SourceLanguage columns to the generated filter. Both branches of each method read the same
 * tables.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using Jallavik.FileSync.Common;

    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class LocalizationTargetTableQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public LocalizationTargetTableQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }

        /// <summary>
        /// Trace: with folderIdFilter "5", a target of skeleton 9 is kept when skeleton 9's ItemID
        /// names content whose folder_id is 5. Several such content rows still return the target
        /// once.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from LocalizationSkeletonTable sk 
                                                        where sk.SkeletonID = t.SkeletonID and 
                                                        exists(select 'x' from content con where con.content_id = sk.ItemID and con.folder_id in (" + folderIdFilter + @"))
                                                        )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from LocalizationSkeletonTable sk 
                                                        where sk.SkeletonID = t.SkeletonID and 
                                                        exists(select 'x' from content con where con.content_id = sk.ItemID and con.folder_id in (" + folderIdFilter + @"))
                                                        )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// The generated filter for alias sk is a condition of the skeleton subquery. It limits
        /// which skeleton counts for the target rather than testing the target row itself.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from LocalizationSkeletonTable sk 
                                                        where sk.SkeletonID = t.SkeletonID and 
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("sk", template.GetIdAndLangClause(), "ItemID", "SourceLanguage", null) + @" 
                                                        )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from LocalizationSkeletonTable sk 
                                                        where sk.SkeletonID = t.SkeletonID and 
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("sk", template.GetIdAndLangClause(), "ItemID", "SourceLanguage", null) + @" 
                                                        )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
