/*
 * Holds one database connection and one transaction, both opened together when the object is
 * created. The private constructor makes the static BeginTransaction the only way in. Transaction
 * exposes the transaction for commands to use, and the caller finishes with Commit or Rollback
 * followed by Dispose.
 */
namespace Jallavik.Cms.DataIO
{
    using System.Data.Common;
    using CmsCommon = Jallavik.Cms.Common;

    public class CmsTransactionManager : System.IDisposable
    {
        #region Fields

        private DbTransaction _internalTransaction;
        private DbConnection _connection;

        #endregion Fields

        private CmsTransactionManager(CmsCommon.EkRequestInformation requestInformation)
        {
            // The provider factory is chosen by the configured provider name, so the connection
            // type follows configuration instead of being fixed.
            var factory = DbProviderFactories.GetFactory(requestInformation.ConnectionStringSettings.ProviderName);
            this._connection = factory.CreateConnection();
            this._connection.ConnectionString = requestInformation.ConnectionString;
            this._connection.Open();
            // The transaction begins as soon as the object exists, so the manager must be disposed
            // even if neither Commit nor Rollback is called.
            this._internalTransaction = this._connection.BeginTransaction();
        }

        public DbTransaction Transaction
        {
            get
            {
                return this._internalTransaction;
            }
        }

        public static CmsTransactionManager BeginTransaction(CmsCommon.EkRequestInformation requestInformation)
        {
            return new CmsTransactionManager(requestInformation);
        }

        public void Commit()
        {
            this._internalTransaction.Commit();
        }

        public void Rollback()
        {
            this._internalTransaction.Rollback();
        }

        public void Dispose()
        {
            if (this._connection != null)
            {
                this._connection.Dispose();
            }
            if (this._internalTransaction != null)
            {
                this._internalTransaction.Dispose();
            }
        }
    }
}
