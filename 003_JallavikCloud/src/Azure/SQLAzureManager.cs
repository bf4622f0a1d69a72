/*
 * Manages one named database on a SQL Azure server through two connection strings built once in
 * the constructor: one that opens the database itself and one that opens master, which the create,
 * resize and drop statements use. Those statements and the script files go through ExecuteBatches,
 * which splits text at GO lines and sends each piece on one connection, while the existence check
 * and the licence-key update run as single parameterized commands. UpdateLicenseKey and the
 * scripts connect to the database itself, so they only work once the database exists. The file
 * also holds a request check that throws on the first missing field, and two exception types that
 * carry a message and the failure that caused them.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Text.RegularExpressions;
using Jallavik.Cloud.Azure.Installer;

namespace Jallavik.Cloud.Azure
{
    /// <summary>
    /// The site's database on a SQL Azure server: whether it exists, its creation from the install's
    /// minimal site scripts, its size and licence key, and its removal. Progress goes out through
    /// RaiseFormatedMessage.
    /// </summary>
    public class SQLAzureManager : HandleProgressChangeEvent
    {
        /// <summary>
        /// Raw name as given; it is bracket-escaped by EscapeIdentifier wherever it is spliced into
        /// SQL text, and bound as a parameter elsewhere.
        /// </summary>
        private readonly string _databaseName;
        private readonly string _connectionString;
        private readonly string _masterConnectionString;

        public SQLAzureManager(string serverName, string login, string password, string databaseName)
        {
            _databaseName = databaseName;
            // Encrypt = true asks for an encrypted (TLS) connection; the same builder produces
            // both strings, so they differ only in InitialCatalog.
            var builder = new SqlConnectionStringBuilder
            {
                DataSource = serverName,
                InitialCatalog = databaseName,
                UserID = login,
                Password = password,
                Encrypt = true,
            };
            _connectionString = builder.ToString();
            // Creating and dropping a database run against master, where the database may not exist yet.
            builder.InitialCatalog = "master";
            _masterConnectionString = builder.ToString();
        }

        public bool CheckIfDbExists()
        {
            using (var connection = new SqlConnection(_masterConnectionString))
            using (var command = new SqlCommand("select name from sys.databases where name=@name", connection))
            {
                command.Parameters.AddWithValue("@name", _databaseName);
                connection.Open();
                // ExecuteScalar gives null when no row matches, and Convert.ToString(null) gives
                // an empty string, so a missing database yields false rather than an exception.
                return !string.IsNullOrEmpty(Convert.ToString(command.ExecuteScalar()));
            }
        }

        /// <summary>Creates the database at the smallest size, then runs the schema, stored procedure and minimal site data scripts.</summary>
        public void SetupMinDatabase()
        {
            RaiseFormatedMessage("Creating database {0} started...", _databaseName);
            // Runs on master because the new database cannot be the connection's catalog yet; it
            // starts at a 1 GB cap, which Resize can change later.
            ExecuteBatches(_masterConnectionString, "create database [" + EscapeIdentifier(_databaseName) + "] (MAXSIZE = 1 GB)");
            RaiseFormatedMessage("Creating database {0} completed...", _databaseName);

            // The scripts run in the listed order, each fully before the next; plain string
            // concatenation means both PathInfo paths must end with a directory separator. If a
            // script throws, the later ones are skipped and the already created database is left
            // in place.
            foreach (var script in new[] { PathInfo.DatabaseScriptPath + "cms400_schema.sql", PathInfo.DatabaseScriptPath + "asm400mssql.sql", PathInfo.DatabaseScriptPath + "cms400_storedproc.sql", PathInfo.DatabaseMinDataPath + "cms400_data.sql" })
            {
                RaiseFormatedMessage("Executing {0} started...", Path.GetFileName(script));
                ExecuteBatches(_connectionString, File.ReadAllText(script));
                RaiseFormatedMessage("Executing {0} completed...", Path.GetFileName(script));
            }
        }

        /// <summary>Sets the database's maximum size in GB.</summary>
        public void Resize(int sizeInGb)
        {
            RaiseFormatedMessage("Resizing database {0} to {1} GB...", _databaseName, sizeInGb);
            // The size is an int spliced in as digits, so for example Resize(5) sends "alter
            // database [name] modify (MAXSIZE = 5 GB)".
            ExecuteBatches(_masterConnectionString, "alter database [" + EscapeIdentifier(_databaseName) + "] modify (MAXSIZE = " + sizeInGb + " GB)");
        }

        public void UpdateLicenseKey(string licenseKey)
        {
            RaiseFormatedMessage("Updating License Key...");
            using (var connection = new SqlConnection(_connectionString))
            using (var command = new SqlCommand("update settings set lic_key = @key", connection))
            {
                command.Parameters.AddWithValue("@key", licenseKey);
                connection.Open();
                command.ExecuteNonQuery();
            }
        }

        public void DropDatabase()
        {
            RaiseFormatedMessage("Deleting database {0}...", _databaseName);
            ExecuteBatches(_masterConnectionString, "drop database [" + EscapeIdentifier(_databaseName) + "]");
        }

        private static string EscapeIdentifier(string name)
        {
            // Doubling each closing bracket keeps the name one identifier inside [ ]: "a]b"
            // becomes "a]]b", so the statement reads [a]]b]. A null name becomes empty.
            return (name ?? string.Empty).Replace("]", "]]");
        }

        /// <summary>Runs a script batch by batch, split at the lines that hold only GO.</summary>
        private static void ExecuteBatches(string connectionString, string script)
        {
            using (var connection = new SqlConnection(connectionString))
            {
                connection.Open();
                using (var command = connection.CreateCommand())
                {
                    // CommandTimeout is in seconds, so each batch may run up to 10 hours before
                    // the client gives up.
                    command.CommandTimeout = 36000;
                    // Multiline makes ^ and $ match at every line, so only a line holding nothing
                    // but GO (any case, surrounding whitespace allowed) separates batches, and the
                    // GO lines themselves are dropped; one command and one open connection serve
                    // every batch, so they share a session.
                    foreach (var batch in Regex.Split(script + "\r\n", "^\\s*GO\\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                    {
                        // Pieces that are only whitespace, such as the text after a trailing GO,
                        // are skipped instead of being sent as empty commands.
                        if (batch.Trim().Length > 0)
                        {
                            command.CommandText = batch;
                            command.ExecuteNonQuery();
                        }
                    }
                }
            }
        }
    }

    /// <summary>Checks a provisioning request before a command runs on it.</summary>
    public static class CloudServiceHelper
    {
        /// <summary>The request needs a subscription, a cloud service name and at least one site.</summary>
        public static void ValidateRequest(Common.CloudServiceRequest request)
        {
            // Checks run in this order and stop at the first failure, so a request lacking both a
            // subscription and sites reports only the subscription.
            if (request == null) throw new ArgumentNullException("request");
            if (string.IsNullOrEmpty(request.SubscriptionID)) throw new ArgumentException("The request names no subscription.", "request");
            if (string.IsNullOrEmpty(request.CloudServiceName)) throw new ArgumentException("The request names no cloud service.", "request");
            if (request.WebSites == null || request.WebSites.Count == 0) throw new ArgumentException("The request holds no web site.", "request");
        }
    }

    /// <summary>
    /// Only constructor takes both a message and the causing exception, which is kept as
    /// InnerException.
    /// </summary>
    [Serializable]
    public class DatabaseCreationFailedException : Exception
    {
        public DatabaseCreationFailedException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }

    [Serializable]
    public class PackageCreationFailedException : Exception
    {
        public PackageCreationFailedException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
