/*
 * Returns the users-sync query for one table. It passes the select statement and user id filter to
 * the IUsersSyncQueryBuilder stored for that table.
 */
using System;

namespace Jallavik.DbSync.Core
{
    public class UsersSyncQueryBuilder : BaseSyncEntityQueryBuilder<IUsersSyncQueryBuilder>
    {
        public UsersSyncQueryBuilder(string dbVersion, Jallavik.FileSync.Common.CmsVersion? siteVersion)
            : base("Users", dbVersion, siteVersion)
        {
        }

        public string GenerateUsersSyncQuery(string tableName, string selectStatement, string userIdFilter)
        {
            try
            {
                // An unsupported table throws here; the handler below logs the select statement
                // and rethrows the same exception.
                return GetQueryBuilder(tableName.ToLower(), true).GenerateUsersSyncQuery(selectStatement, userIdFilter);
            }
            catch (TableNotHandledForSyncException)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("info", string.Format("The Select Statement is: {0}", selectStatement));
                throw;
            }
        }
    }
}
