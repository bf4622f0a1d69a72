/*
 * Per-table contract combining a select statement with a taxonomy id filter into one query.
 */
namespace Jallavik.DbSync.Core
{
    public interface ITaxonomySyncQueryBuilder : IQueryBuilder
    {
        string GenerateTaxonomySyncQuery(string selectStatement, string taxonomyIdFilter);
    }
}
