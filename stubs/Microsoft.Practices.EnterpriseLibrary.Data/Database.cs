// Stand-in for Enterprise Library Data (Microsoft.Practices.EnterpriseLibrary.Data): the members
// the project's code calls, handing on to ADO.NET (DbProviderFactory and the connection strings of
// the application's configuration).
using System;
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace Microsoft.Practices.EnterpriseLibrary.Data
{
    /// <summary>A database reached through an ADO.NET provider factory.</summary>
    public class Database
    {
        private readonly string _connectionString;
        private readonly DbProviderFactory _factory;

        public Database(string connectionString, DbProviderFactory dbProviderFactory)
        {
            if (string.IsNullOrEmpty(connectionString)) throw new ArgumentException("The connection string is empty.", "connectionString");
            if (dbProviderFactory == null) throw new ArgumentNullException("dbProviderFactory");
            _connectionString = connectionString;
            _factory = dbProviderFactory;
        }

        public DbProviderFactory DbProviderFactory { get { return _factory; } }

        /// <summary>The connection string less its user id and password.</summary>
        public string ConnectionStringWithoutCredentials
        {
            get
            {
                var builder = new DbConnectionStringBuilder { ConnectionString = _connectionString };
                foreach (var key in new[] { "user id", "uid", "user", "password", "pwd" })
                {
                    builder.Remove(key);
                }
                return builder.ConnectionString;
            }
        }

        public DbConnection CreateConnection()
        {
            DbConnection connection = _factory.CreateConnection();
            connection.ConnectionString = _connectionString;
            return connection;
        }

        public DbCommand GetStoredProcCommand(string storedProcedureName)
        {
            DbCommand command = _factory.CreateCommand();
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = storedProcedureName;
            return command;
        }

        public DbCommand GetSqlStringCommand(string query)
        {
            DbCommand command = _factory.CreateCommand();
            command.CommandType = CommandType.Text;
            command.CommandText = query;
            return command;
        }

        public void AddInParameter(DbCommand command, string name, DbType dbType, object value)
        {
            AddParameter(command, name, dbType, ParameterDirection.Input, string.Empty, DataRowVersion.Default, value);
        }

        public void AddOutParameter(DbCommand command, string name, DbType dbType, int size)
        {
            DbParameter parameter = CreateParameter(name, dbType, ParameterDirection.Output, string.Empty, DataRowVersion.Default, DBNull.Value);
            parameter.Size = size;
            command.Parameters.Add(parameter);
        }

        public void AddParameter(DbCommand command, string name, DbType dbType, ParameterDirection direction, string sourceColumn, DataRowVersion sourceVersion, object value)
        {
            command.Parameters.Add(CreateParameter(name, dbType, direction, sourceColumn, sourceVersion, value));
        }

        public object GetParameterValue(DbCommand command, string name)
        {
            return command.Parameters[name].Value;
        }

        public IDataReader ExecuteReader(DbCommand command)
        {
            DbConnection connection = CreateConnection();
            command.Connection = connection;
            try
            {
                connection.Open();
                return command.ExecuteReader(CommandBehavior.CloseConnection);
            }
            catch
            {
                connection.Dispose();
                throw;
            }
        }

        public IDataReader ExecuteReader(string storedProcedureName, params object[] parameterValues)
        {
            DbCommand command = GetStoredProcCommand(storedProcedureName);
            AddPositionalParameters(command, parameterValues);
            return ExecuteReader(command);
        }

        public int ExecuteNonQuery(DbCommand command)
        {
            using (DbConnection connection = CreateConnection())
            {
                command.Connection = connection;
                connection.Open();
                return command.ExecuteNonQuery();
            }
        }

        public object ExecuteScalar(DbCommand command)
        {
            using (DbConnection connection = CreateConnection())
            {
                command.Connection = connection;
                connection.Open();
                return command.ExecuteScalar();
            }
        }

        public DataSet ExecuteDataSet(DbCommand command)
        {
            using (DbConnection connection = CreateConnection())
            {
                command.Connection = connection;
                DbDataAdapter adapter = _factory.CreateDataAdapter();
                adapter.SelectCommand = command;
                var dataSet = new DataSet();
                adapter.Fill(dataSet);
                return dataSet;
            }
        }

        private DbParameter CreateParameter(string name, DbType dbType, ParameterDirection direction, string sourceColumn, DataRowVersion sourceVersion, object value)
        {
            DbParameter parameter = _factory.CreateParameter();
            // The name is used exactly as the caller passes it, in this stub and in SqlDatabase
            // alike. Enterprise Library's SqlDatabase adds a leading "@" to a name that lacks one,
            // both here and when it reads a value back in GetParameterValue.
            parameter.ParameterName = name;
            parameter.DbType = dbType;
            parameter.Direction = direction;
            parameter.SourceColumn = sourceColumn ?? string.Empty;
            parameter.SourceVersion = sourceVersion;
            parameter.Value = value ?? DBNull.Value;
            return parameter;
        }

        private static void AddPositionalParameters(DbCommand command, object[] parameterValues)
        {
            if (parameterValues == null) return;
            for (int i = 0; i < parameterValues.Length; i++)
            {
                DbParameter parameter = command.CreateParameter();
                // Each value is given the name "@p0", "@p1" and so on, by its position. The
                // procedure's own parameters are never looked up, so a procedure whose parameters
                // have other names will not match these. Enterprise Library itself reads the
                // procedure's parameters from the database and gives them the values in order.
                parameter.ParameterName = "@p" + i;
                parameter.Value = parameterValues[i] ?? DBNull.Value;
                command.Parameters.Add(parameter);
            }
        }
    }

    /// <summary>The SQL Server database.</summary>
    public class SqlDatabase : Database
    {
        public SqlDatabase(string connectionString) : base(connectionString, SqlClientFactory.Instance) { }
    }

    /// <summary>The "dataConfiguration" section: names the default connection string.</summary>
    public class DatabaseSettings : ConfigurationSection
    {
        public const string SectionName = "dataConfiguration";

        [ConfigurationProperty("defaultDatabase", IsRequired = false)]
        public string DefaultDatabase
        {
            get { return (string)this["defaultDatabase"]; }
            set { this["defaultDatabase"] = value; }
        }
    }

    /// <summary>Creates databases from the connection strings of the configuration.</summary>
    public class DatabaseProviderFactory
    {
        public Database Create(string name)
        {
            ConnectionStringSettings settings = ConfigurationManager.ConnectionStrings[name];
            if (settings == null)
            {
                throw new InvalidOperationException(string.Format("The connection string '{0}' is not in the configuration.", name));
            }

            string providerName = string.IsNullOrEmpty(settings.ProviderName) ? "System.Data.SqlClient" : settings.ProviderName;
            DbProviderFactory factory = providerName == "System.Data.SqlClient" ? SqlClientFactory.Instance : DbProviderFactories.GetFactory(providerName);
            return factory is SqlClientFactory ? new SqlDatabase(settings.ConnectionString) : new Database(settings.ConnectionString, factory);
        }

        public Database CreateDefault()
        {
            var section = ConfigurationManager.GetSection(DatabaseSettings.SectionName) as DatabaseSettings;
            if (section == null || string.IsNullOrEmpty(section.DefaultDatabase))
            {
                throw new InvalidOperationException("No default database is configured (dataConfiguration/defaultDatabase).");
            }
            return Create(section.DefaultDatabase);
        }
    }
}
