/*
 * Checks that a database name is still free on an RDS SQL Server instance by querying
 * sys.databases through the master catalog. The constructor builds the connection strings from the
 * instance endpoint and master user straight away, so Validate needs no further setup. A name that
 * is found, or any SqlException, gives an invalid result with a message.
 */
namespace Jallavik.Cloud.Amazon.Deployment.RDS
{
    using Jallavik.Cloud.Amazon;
    using System;
    using System.Data.SqlClient;

    public class DBNameValidator : Validator, IValidator
    {
        private DBInstance _dbInstance;

        private string _dbName = string.Empty;
        private string _password = string.Empty;

        private string _connectionString = string.Empty;
        private string _masterconnectionString = string.Empty;

        /// <summary>
        /// dbInstance must have a non-null Endpoint, because BuildConnectionString reads it here.
        /// </summary>
        public DBNameValidator(string DatabaseName, string Password, DBInstance dbInstance)
        {
            this._dbInstance = dbInstance;
            this._dbName = DatabaseName;
            this._password = Password;
            this.BuildConnectionString();
        }

        public ValidationResult Validate()
        {
            ValidationResult validationResult = new ValidationResult();
            string error = CheckIfDbExists();

            if (!string.IsNullOrEmpty(error))
            {
                validationResult.IsValid = false;
                validationResult.Message = error;
            }
            else {
                validationResult.IsValid = true;
            }

            return validationResult;
        }

        private void BuildConnectionString()
        {
            SqlConnectionStringBuilder csbuilder = new SqlConnectionStringBuilder();
            // SQL Server takes a host and port written as host,port; for example, port 1433 gives
            // host,1433.
            csbuilder.DataSource = this._dbInstance.Endpoint.Address + "," + this._dbInstance.Endpoint.Port;
            csbuilder.InitialCatalog = this._dbName;
            csbuilder.UserID = this._dbInstance.MasterUsername;
            csbuilder.Password = this._password;
            csbuilder.Pooling = true;

            this._connectionString = csbuilder.ToString();

            // The same builder is reused with the master catalog, where the name lookup runs
            // whether or not the target database exists.
            csbuilder.InitialCatalog = "master";
            this._masterconnectionString = csbuilder.ToString();
        }

        public string CheckIfDbExists()
        {
            string errorMessage = string.Empty;
            
            try
            {
                using (SqlConnection con = new SqlConnection(_masterconnectionString))
                {
                    // The name goes in as a parameter, so every character in it is matched
                    // literally.
                    using (SqlCommand cmd = new SqlCommand("select name from sys.databases where name=@name", con))
                    {
                        con.Open();
                        cmd.Parameters.Add("@name", System.Data.SqlDbType.NVarChar).Value = this._dbName;
                        // ExecuteScalar gives null when no row matches, and Convert.ToString turns
                        // that into an empty string, which counts as not found.
                        string name = System.Convert.ToString(cmd.ExecuteScalar());
                        if (!string.IsNullOrEmpty(name))
                        {
                            errorMessage = "Database Already Exists";
                        }
                    }
                }
            }
            catch (SqlException se)
            {
                // Connection and login failures also end up here, so a wrong password makes the
                // result invalid and carries the server's message.
                errorMessage = se.Message;
            }

            return errorMessage;
        }
    }
}
