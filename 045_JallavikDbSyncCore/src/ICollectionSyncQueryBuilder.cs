/*
 * Per-table contract combining a select statement with a collection id filter into one query.
 */
namespace Jallavik.DbSync.Core
{
    public interface ICollectionSyncQueryBuilder : IQueryBuilder
    {
        string GenerateCollectionSyncQuery(string selectStatement, string collectionIdFilter);
    }
}
