/*
 * Builds the collection sync query for a navigation-to-content stage table by appending a WHERE
 * clause to a caller-supplied select aliased t. A row is kept when its nav_id is in the given
 * collection list and an EXISTS over content joined to nav_to_content_stage_tbl_tracking, on t's
 * content id and language, finds a match. The ShadowTable compatibility check on
 * Version.SiteVersion picks content_tracking or content for that subquery. The query ends with the
 * TimestampFilterClause condition for t.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// NavToContentStageTblQueryBuilder class
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class NavToContentStageTblQueryBuilder : BaseTableQueryBuilder, ICollectionSyncQueryBuilder
    {
        public NavToContentStageTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// The nav_id test sits inside the subquery but refers only to t, so it filters the outer
        /// rows. collectionIdFilter is inserted verbatim and must be a non-empty list such as
        /// "3,7".
        /// </summary>
        public string GenerateCollectionSyncQuery(string selectStatement, string collectionIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where -- Get items of selected Collections
                                              exists (select 'x' from content_tracking con
                                                        inner join nav_to_content_stage_tbl_tracking nct
                                                        on nct.content_id = t.content_id and
                                                                nct.content_language = t.content_language
                                                        where t.nav_id IN (" + collectionIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where -- Get items of selected Collections
                                              exists (select 'x' from content con
                                                        inner join nav_to_content_stage_tbl_tracking nct
                                                        on nct.content_id = t.content_id and
                                                                nct.content_language = t.content_language
                                                        where t.nav_id IN (" + collectionIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
