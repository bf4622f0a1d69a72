/*
 * Builds a filter on alias.sync_row_timestamp exceeding @sync_min_timestamp, with spaces around it
 * for concatenation.
 */
namespace Jallavik.DbSync.Core
{
    public static class TimestampFilterClause
    {
        public static string Generate(string alias)
        {
            return string.Format(" {0}.sync_row_timestamp > @sync_min_timestamp ", alias);
        }
    }
}
