/*
 * Per-table contract turning a select statement and a ContentSyncFilterTemplate into a
 * content-sync query.
 */
namespace Jallavik.DbSync.Core
{
    public interface IContentSyncQueryBuilder : IQueryBuilder
    {
        string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template);
    }
}
