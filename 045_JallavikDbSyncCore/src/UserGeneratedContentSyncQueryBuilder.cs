/*
 * Builds the user-generated-content sync query for one table. It uses the table's builder when one
 * is registered and otherwise appends a default timestamp filter.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    public class UserGeneratedContentSyncQueryBuilder : BaseSyncEntityQueryBuilder<IUserGeneratedContentSyncQueryBuilder>
    {
        public UserGeneratedContentSyncQueryBuilder(string dbVersion, Jallavik.FileSync.Common.CmsVersion? siteVersion)
            : base("UGC", dbVersion, siteVersion)
        {
        }

        public string GenerateUserGeneratedContentSyncQuery(string tableName, string selectStatement)
        {
            try
            {
                // Passing false returns null for a missing table instead of throwing. The catch
                // below therefore only sees the exception if the table's own builder raises it.
                IUserGeneratedContentSyncQueryBuilder queryBuilder = GetQueryBuilder(tableName.ToLower(), false);
                if (queryBuilder != null)
                {
                    return queryBuilder.GenerateUserGeneratedContentSyncQuery(selectStatement);
                }
                else
                {
                    // The default clause is generated for alias t, so it fits only a select
                    // statement whose table carries that alias.
                    return selectStatement + string.Format(" WHERE {0}", TimestampFilterClause.Generate("t"));
                }
            }
            catch (TableNotHandledForSyncException)
            {
                ConsoleWriter.WriteLine("info", string.Format("The Select Statement is: {0}", selectStatement));
                throw;
            }
        }
    }
}
