/*
 * Per-table contract combining a select statement with a menu id filter into one query.
 */
namespace Jallavik.DbSync.Core
{
    public interface IMenuSyncQueryBuilder : IQueryBuilder
    {
        string GenerateMenuSyncQuery(string selectStatement, string menuIdFilter);
    }
}
