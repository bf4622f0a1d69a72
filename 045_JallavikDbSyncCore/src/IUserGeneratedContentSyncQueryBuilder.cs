/*
 * Per-table contract producing a user-generated-content query from a select statement alone, with
 * no id filter.
 */
namespace Jallavik.DbSync.Core
{
    public interface IUserGeneratedContentSyncQueryBuilder : IQueryBuilder
    {
        string GenerateUserGeneratedContentSyncQuery(string selectStatement);
    }
}
