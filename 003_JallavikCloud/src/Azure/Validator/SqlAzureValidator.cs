/*
 * Checks whether a SQL Azure database may be created: with createDb true it fails when the
 * database already exists, and with createDb false it passes without contacting the server.
 */
using Jallavik.Cloud.Azure.ServiceManagement;
using System;
using System.Data.SqlClient;

namespace Jallavik.Cloud.Azure.Validator
{
    public class SqlAzureValidator : IValidator
    {
        private SQLAzureManager _sqlAzure;

        private bool _createdb = true;

        public SqlAzureValidator(string serverName, string login, string password, string databaseName, bool createDb=true)
        {
            _createdb = createDb;
            _sqlAzure = new SQLAzureManager(serverName, login, password, databaseName);
        }

        #region IValidator

        public ValidationResult Validate()
        {
            ValidationResult result = new ValidationResult();

            try
            {
                // CheckIfDbExists runs only when _createdb is true, because && short-circuits; a
                // connection failure there lands in the catch blocks below.
                if (_createdb && _sqlAzure.CheckIfDbExists())
                {
                    result.IsValid = false;
                    result.Message = "Database already exists.";
                }
                else
                {
                    result.IsValid = true;
                    result.Message = String.Empty;
                }
            }
            catch (SqlException ex)
            {
                // SqlException and other exceptions are handled the same way, turning into an
                // invalid result with the exception's message.
                result.IsValid = false;
                result.Message = ex.Message;
            }
            catch (Exception ex)
            {
                result.IsValid = false;
                result.Message = ex.Message;
            }

            return result;
        }

        #endregion
    }
}
