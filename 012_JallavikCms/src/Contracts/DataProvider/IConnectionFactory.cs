namespace Jallavik.Cms.Contracts.DataProvider
{
    using System.Data;

    /// <summary>
    /// Represents a connection factory
    /// </summary>
    public interface IConnectionFactory
    {
        /// <summary>
        /// Creates a connection to the database specified by the connection string
        /// </summary>
        /// <param name="connectionString">String; the database connection string</param>
        /// <returns>IDbConnection</returns>
        IDbConnection Create(string connectionString);
    }
}
