/*
 * Creates the groups-sync query for one table by delegating to the IGroupsSyncQueryBuilder found
 * under the table's lower-cased name.
 */
using System;

namespace Jallavik.DbSync.Core
{
    public class GroupsSyncQueryBuilder : BaseSyncEntityQueryBuilder<IGroupsSyncQueryBuilder>
    {
        public GroupsSyncQueryBuilder(string dbVersion, Jallavik.FileSync.Common.CmsVersion? siteVersion)
            : base("Groups", dbVersion, siteVersion)
        {
        }

        public string GenerateGroupsSyncQuery(string tableName, string selectStatement, string userIdFilter)
        {
            try
            {
                // The third argument is forwarded unchanged as the builder's id filter. An
                // unsupported table throws TableNotHandledForSyncException, which is logged and
                // rethrown.
                return GetQueryBuilder(tableName.ToLower(), true).GenerateGroupsSyncQuery(selectStatement, userIdFilter);
            }
            catch (TableNotHandledForSyncException)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("info", string.Format("The Select Statement is: {0}", selectStatement));
                throw;
            }
        }
    }
}
