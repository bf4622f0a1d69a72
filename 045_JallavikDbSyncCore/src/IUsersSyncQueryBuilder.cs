/*
 * Per-table contract combining a select statement with a user id filter into one query.
 */
namespace Jallavik.DbSync.Core
{
    public interface IUsersSyncQueryBuilder : IQueryBuilder
    {
        string GenerateUsersSyncQuery(string selectStatement, string userIdFilter);
    }
}
