/*
 * Turns a table name, select statement and folder id filter into a folder-sync query. It does this
 * through the IFolderSyncQueryBuilder registered for that table in the base lookup.
 */
using System;

namespace Jallavik.DbSync.Core
{
    public class FolderSyncQueryBuilder : BaseSyncEntityQueryBuilder<IFolderSyncQueryBuilder>
    {
        public FolderSyncQueryBuilder(string dbVersion, Jallavik.FileSync.Common.CmsVersion? siteVersion)
            : base("Folder", dbVersion, siteVersion)
        {
        }

        public string GenerateFolderSyncQuery(string tableName, string selectStatement, string folderIdFilter)
        {
            try
            {
                return GetQueryBuilder(tableName.ToLower(), true).GenerateFolderSyncQuery(selectStatement, folderIdFilter);
            }
            catch (TableNotHandledForSyncException)
            {
                // Reached only for a table with no builder. The select statement is logged as info
                // before the same exception is rethrown.
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("info", string.Format("The Select Statement is: {0}", selectStatement));
                throw;
            }
        }
    }
}
