/*
 * Per-table contract combining a select statement with a package id filter into one query.
 */
namespace Jallavik.DbSync.Core
{
    public interface IPackageDefinitionSyncQueryBuilder : IQueryBuilder
    {
        string GeneratePackageDefinitionSyncQuery(string selectStatement, string packageIdFilter);
    }
}
