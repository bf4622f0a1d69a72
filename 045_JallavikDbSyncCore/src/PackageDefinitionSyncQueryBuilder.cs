/*
 * Builds the package-definition sync query for one table. The IPackageDefinitionSyncQueryBuilder
 * registered under the lower-cased table name receives the select statement and package id filter.
 */
using System;

namespace Jallavik.DbSync.Core
{
    public class PackageDefinitionSyncQueryBuilder : BaseSyncEntityQueryBuilder<IPackageDefinitionSyncQueryBuilder>
    {
        public PackageDefinitionSyncQueryBuilder(string dbVersion, Jallavik.FileSync.Common.CmsVersion? siteVersion)
            : base("PackageDefinition", dbVersion, siteVersion)
        {
        }

        public string GeneratePackageDefinitionSyncQuery(string tableName, string selectStatement, string packageIdFilter)
        {
            try
            {
                // Throws TableNotHandledForSyncException for an unregistered table. The catch logs
                // the select statement and rethrows without wrapping.
                return GetQueryBuilder(tableName.ToLower(), true).GeneratePackageDefinitionSyncQuery(selectStatement, packageIdFilter);
            }
            catch (TableNotHandledForSyncException)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("info", string.Format("The Select Statement is: {0}", selectStatement));
                throw;
            }
        }
    }
}
