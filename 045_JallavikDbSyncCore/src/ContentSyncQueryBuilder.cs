/*
 * Produces the content-sync query for one table. It passes the select statement and filter
 * template to the IContentSyncQueryBuilder stored under the table's lower-cased name.
 */
using System;

namespace Jallavik.DbSync.Core
{
    public class ContentSyncQueryBuilder : BaseSyncEntityQueryBuilder<IContentSyncQueryBuilder>
    {
        public ContentSyncQueryBuilder(string dbVersion, Jallavik.FileSync.Common.CmsVersion? siteVersion)
            : base("Content", dbVersion, siteVersion)
        {
        }

        public string GenerateContentSyncQuery(string tableName, string selectStatement, ContentSyncFilterTemplate template)
        {
            try
            {
                return GetQueryBuilder(tableName.ToLower(), true).GenerateContentSyncQuery(selectStatement, template);
            }
            catch (TableNotHandledForSyncException)
            {
                // Runs only for an unknown table. The select statement is written to the console,
                // then the same exception is rethrown unchanged.
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("info", string.Format("The Select Statement is: {0}", selectStatement));
                throw;
            }
        }
    }
}
