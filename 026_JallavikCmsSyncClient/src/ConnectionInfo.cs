using System;
using System.Linq;
using System.Data.SqlClient;

namespace Jallavik.Cms.Sync.Client
{
    public class ConnectionInfo
    {
        #region Constants

        /// <summary>
        /// The character used to split connection string info by key/value pair.
        /// </summary>
        private const Char ConnectionStringDelimiter = ';';

        /// <summary>
        /// The character used to split a key and a value.
        /// </summary>
        private const Char ConnectionStringEntryDelimiter = '=';

        /// <summary>
        /// The key to the DatabaseName entry in a connection string.
        /// </summary>
        private const String DatabaseNameKey = "database";

        /// <summary>
        /// The key to the ServerName entry in a connection string.
        /// </summary>
        private const String ServerNameKey = "server";

        /// <summary>
        /// The key to the IntegratedSecurity entry in a connection string.
        /// </summary>
        private const String IntegratedSecurityKey = "integrated security";

        #endregion

        #region Fields

        /// <summary>
        /// The full ADO.NET connection string used to generate the connection.
        /// </summary>
        private String _connectionString;

        #endregion

        #region Constructors

        /// <summary>
        /// Builds a ConnectionInfo object from a simple string.
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        public ConnectionInfo( String connectionString )
        {
            if( connectionString == null )
            {
                throw new ArgumentNullException( "connectionString" );
            }

            _connectionString = connectionString;

            // Empty segments from doubled or trailing semicolons are dropped, so "server=a;;"
            // yields just one segment.
            String[] connectionStringSegments = _connectionString.Split( new Char[] { ConnectionStringDelimiter }, StringSplitOptions.RemoveEmptyEntries );
            foreach( String connectionStringSegment in connectionStringSegments )
            {
                // A value containing '=' splits into more than two parts and the whole entry is
                // skipped; an entry with an empty value gives one part and is skipped too.
                String[] connectionStringComponents = connectionStringSegment.Split( new Char[] { ConnectionStringEntryDelimiter }, StringSplitOptions.RemoveEmptyEntries );

                // Want a key/value pair
                if( connectionStringComponents.Length != 2 )
                {
                    continue;
                }

                // Switch on key
                switch( connectionStringComponents[0].ToLower() )
                {
                    case DatabaseNameKey:
                        DatabaseName = connectionStringComponents[1];
                        break;
                    case ServerNameKey:
                        ServerName = connectionStringComponents[1];
                        break;
                    case IntegratedSecurityKey:
                        Boolean integratedSecurity = false;
                        // "SSPI" counts as true; any other value that TryParse rejects leaves the
                        // flag false, because TryParse only accepts "true" or "false".
                        if( !Boolean.TryParse( connectionStringComponents[1], out integratedSecurity ) )
                        {
                            integratedSecurity = String.Equals( connectionStringComponents[1].Trim(), "sspi", StringComparison.OrdinalIgnoreCase );
                        }
                        IntegratedSecurity = integratedSecurity;
                        break;
                }
            }

            // We only want to build it if either of these is missing.
            if( String.IsNullOrEmpty( DatabaseName ) || String.IsNullOrEmpty( ServerName ) )
            {
                // SqlConnection parses the string itself and recognizes aliases like "Data Source"
                // and "Initial Catalog"; an invalid string throws here. No connection is opened.
                using( SqlConnection sqlConnection = new SqlConnection( _connectionString ) )
                {
                    // Both names are overwritten from SqlConnection, even the one that was already
                    // parsed above.
                    DatabaseName = sqlConnection.Database;
                    ServerName = sqlConnection.DataSource;
                }
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// The full ADO.NET connection string used to generate the connection.
        /// </summary>
        public String ConnectionString
        {
            get
            {
                return _connectionString;
            }
        }

        /// <summary>
        /// The name of the database given in the connection string.
        /// </summary>
        public String DatabaseName { get; private set; }

        /// <summary>
        /// The name of the server given in the connection string.
        /// </summary>
        public String ServerName { get; private set; }

        /// <summary>
        /// True if the connection string calls for Windows Authentication
        /// </summary>
        public Boolean IntegratedSecurity { get; private set; }

        #endregion
    }
}
