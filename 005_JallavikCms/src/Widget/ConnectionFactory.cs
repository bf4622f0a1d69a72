namespace Jallavik.Cms.Widget
{
    using System.Configuration;
    using System.Data.SqlClient;

    /// <summary>
    /// Hands out a new connection from the "Jallavik.DbConnection" connection string, already
    /// opened; the caller owns it and must dispose it.
    /// </summary>
    public class ConnectionFactory
    {
        private static string _connectionString
        {
            get
            {
                return ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ConnectionString;
            }
        }

        public static SqlConnection GetConnection()
        {
            SqlConnection conn = new SqlConnection(_connectionString);
            if (conn.State != System.Data.ConnectionState.Open)
                conn.Open();
            return conn;
        }
    }
}
