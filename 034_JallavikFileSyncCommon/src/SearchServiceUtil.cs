/*
 * Derives a site identifier from a site id plus the SQL server and database named in a connection
 * string, with certain punctuation and spaces removed.
 */
using System.Data.SqlClient;

namespace Jallavik.FileSync.Common
{
    public static class SearchServiceUtil
    {
        private const string UniqueIdFormat = "{0}{1}{2}";

        public static string GetUniqueSiteId(string siteId, string connectionString)
        {
            var connection = new SqlConnectionStringBuilder(connectionString);
            // Example: siteId "12", Data Source "srv\SQL" and Initial Catalog "Content_DB" join
            // into "12srv\SQLContent_DB", and trimming gives "12srvSQLContentDB".
            var uniqueIdString = string.Format(UniqueIdFormat, siteId, connection.DataSource, connection.InitialCatalog);
            return TrimInvalidCharacters(uniqueIdString);
        }

        private static string TrimInvalidCharacters(string input)
        {
            string result = input;
            if (result != null)
            {
                // Each character is removed wherever it appears, not only at the ends, despite the
                // method's name.
                foreach (var c in InvalidCharacters)
                {
                    result = result.Replace(c.ToString(), string.Empty);
                }
            }

            return result;
        }

        private static readonly char[] InvalidCharacters = { '\\', '/', '$', ' ', '(', ')', '_' };
    }
}
