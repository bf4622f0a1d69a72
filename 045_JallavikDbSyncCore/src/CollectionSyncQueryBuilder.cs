/*
 * Produces the collection-sync query for one table. It looks up the table's
 * ICollectionSyncQueryBuilder under the lower-cased table name and passes it the select statement
 * and id filter.
 */
using System;

namespace Jallavik.DbSync.Core
{
    public class CollectionSyncQueryBuilder : BaseSyncEntityQueryBuilder<ICollectionSyncQueryBuilder>
    {
        public CollectionSyncQueryBuilder(string dbVersion, Jallavik.FileSync.Common.CmsVersion? siteVersion)
            : base("Collection", dbVersion, siteVersion)
        {
        }

        public string GenerateCollectionSyncQuery(string tableName, string selectStatement, string menuIdFilter)
        {
            try
            {
                // Passing true makes an unsupported table throw, so the catch below logs the
                // select statement and rethrows with the original stack.
                return GetQueryBuilder(tableName.ToLower(), true).GenerateCollectionSyncQuery(selectStatement, menuIdFilter);
            }
            catch (TableNotHandledForSyncException)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("info", string.Format("The Select Statement is: {0}", selectStatement));
                throw;
            }
        }
    }
}
