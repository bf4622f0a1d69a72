/*
 * Per-table contract combining a select statement with a group id filter into one query.
 */
namespace Jallavik.DbSync.Core
{
    public interface IGroupsSyncQueryBuilder : IQueryBuilder
    {
        string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter);
    }
}
