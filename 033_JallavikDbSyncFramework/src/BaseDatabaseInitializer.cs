using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Provider;

namespace Jallavik.DbSync.Framework
{
    /// <summary>
    /// The database initializer class.
    /// </summary>
    internal abstract class BaseDatabaseInitializer
    {
        #region Fields

        /// <summary>
        /// The request.
        /// </summary>
        protected DataSyncRequest _dataSyncRequest;

        /// <summary>
        /// The current scope.
        /// </summary>
        protected string _currentScope;

        /// <summary>
        /// The provider.
        /// </summary>
        protected DBSyncProcessor _processor;

        #endregion

        /// <summary>
        /// Keeps the processor, request and scope for subclasses. Nothing is checked here, so a
        /// null argument only fails when a subclass first uses its field.
        /// </summary>
        protected BaseDatabaseInitializer(DBSyncProcessor processor, DataSyncRequest dataSyncRequest, string currentScope)
        {
            _dataSyncRequest = dataSyncRequest;
            _currentScope = currentScope;
            _processor = processor;
        }
    }
}
