namespace Jallavik.Cms.Search.Contracts
{
    using System.Data;
    using System.Data.SqlClient;

    /// <summary>
    /// The pending-crawl flags of a site database: a delayed crawl request marks its crawl type as
    /// pending, and the search server's scheduled crawl picks the pending types up.
    /// </summary>
    public class CrawlFlags
    {
        private readonly string connectionString;

        private CrawlFlags(string connectionString)
        {
            this.connectionString = connectionString;
        }

        public static CrawlFlags Create(string connectionString)
        {
            return new CrawlFlags(connectionString);
        }

        /// <summary>
        /// Marks a crawl of the given type as pending.
        /// </summary>
        public void Set(CrawlType crawlType)
        {
            using (var connection = new SqlConnection(this.connectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = "set_pending_crawl";
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add("@is_pending", SqlDbType.Bit).Value = true;
                    command.Parameters.Add("@crawl_type", SqlDbType.NVarChar, 50).Value = crawlType.ToString();
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }
    }
}
