/*
 * Creates the menu-sync query for a table. It hands the select statement and menu id filter to
 * that table's IMenuSyncQueryBuilder from the base lookup.
 */
using System;

namespace Jallavik.DbSync.Core
{
    public class MenuSyncQueryBuilder : BaseSyncEntityQueryBuilder<IMenuSyncQueryBuilder>
    {
        public MenuSyncQueryBuilder(string dbVersion, Jallavik.FileSync.Common.CmsVersion? siteVersion)
            : base("Menu", dbVersion, siteVersion)
        {
        }

        public string GenerateMenuSyncQuery(string tableName, string selectStatement, string menuIdFilter)
        {
            try
            {
                return GetQueryBuilder(tableName.ToLower(), true).GenerateMenuSyncQuery(selectStatement, menuIdFilter);
            }
            catch (TableNotHandledForSyncException)
            {
                // Logs the select statement that could not be handled, then rethrows, so callers
                // still see the unsupported table.
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("info", string.Format("The Select Statement is: {0}", selectStatement));
                throw;
            }
        }
    }
}
