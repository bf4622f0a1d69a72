/*
 * Builds the collection sync query for a navigation stage table by appending to the caller's
 * select a WHERE clause that keeps rows of alias t whose nav_id is in collectionIdFilter and that
 * pass the TimestampFilterClause condition, with no ShadowTable switch.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// NavStageTblQueryBuilder class
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class NavStageTblQueryBuilder : BaseTableQueryBuilder, ICollectionSyncQueryBuilder
    {
        public NavStageTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        public string GenerateCollectionSyncQuery(string selectStatement, string collectionIdFilter)
        {
            // collectionIdFilter is inserted verbatim, so it must be a non-empty list such as
            // "3,7".
            return selectStatement + @" where t.nav_id IN (" + collectionIdFilter + @") 
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
