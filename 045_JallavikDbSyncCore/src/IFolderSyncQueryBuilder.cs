/*
 * Per-table contract combining a select statement with a folder id filter into one query.
 */
namespace Jallavik.DbSync.Core
{
    public interface IFolderSyncQueryBuilder : IQueryBuilder
    {
        string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter);
    }
}
