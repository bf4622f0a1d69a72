/*
 * Abstract base for UGC sync handlers, holding the controller and local connection string name
 * that each subclass's ExecuteSync reads.
 */
using System;

namespace Jallavik.Sync.Communication
{
    [Serializable]
    abstract partial class BaseUgcSyncHandler
    {
        #region Fields

        protected CoreScopeESyncController _basicController;
        protected string _localSiteConnectionStringName;

        #endregion

        #region Public Methods

        internal abstract void ExecuteSync();

        #endregion
    }
}
