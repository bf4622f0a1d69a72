/*
 * Builds the collection sync query for a navigation table: the caller's select gets a WHERE clause
 * keeping rows of alias t whose nav_id is in collectionIdFilter and that pass the
 * TimestampFilterClause condition.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// NavTblQueryBuilder class
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class NavTblQueryBuilder : BaseTableQueryBuilder, ICollectionSyncQueryBuilder
    {
        public NavTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        public string GenerateCollectionSyncQuery(string selectStatement, string collectionIdFilter)
        {
            // An empty collectionIdFilter would produce IN (), which is not valid SQL, so callers
            // must pass at least one id.
            return selectStatement + @" where t.nav_id IN (" + collectionIdFilter + @") 
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
