using System;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts.DataProvider;

namespace Jallavik.Cms.BusinessObjects.DataProvider
{
    internal class SqlConnectionFactory : IConnectionFactory
    {
        public IDbConnection Create(string connectionString)
        {
            return new SqlConnection(connectionString);
        }
    }

    internal class SqlDataProvider : IDataProvider
    {
        #region private fields

        private IConnectionFactory _connectionFactory;

        /// <summary>
        /// The connection factory. Defaults to using a <see cref="SqlConnectionFactory"/>
        /// </summary>
        private IConnectionFactory connectionFactory
        {
            get
            {
                if (_connectionFactory == null)
                {
                    _connectionFactory = new SqlConnectionFactory();
                }

                return _connectionFactory;
            }
        }

        /// <summary>
        /// The connection string.
        /// </summary>
        private string connectionString;

        #endregion

        #region .ctor

        public SqlDataProvider(string connectionString)
        {
            this.connectionString = connectionString;
        }

        internal SqlDataProvider(IConnectionFactory connectionFactory, string connectionString)
        {
            this._connectionFactory = connectionFactory;
            this.connectionString = connectionString;
        }

        #endregion

        #region public methods

        /// <summary>
        /// Executes the command and defers to the callBack to handle the result.
        /// </summary>
        /// <param name="dbCommand">Command to execute</param>
        /// <param name="callBack">A callback procedure to handle the result of the executed command, if successful</param>
        public void Execute(IDbCommand dbCommand, Action<IDataReader> callBack)
        {
            using (IDbConnection conn = this.connectionFactory.Create(this.connectionString))
            {
                using (dbCommand)
                {
                    dbCommand.Connection = conn;

                    conn.Open();

                    using (IDataReader dataReader = dbCommand.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        callBack(dataReader);
                    }
                }
            }
            dbCommand.Dispose();
        }

        #endregion
    }
}
