using System;
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Entities;
using Jallavik.DbSync.Framework;
using Jallavik.DbSync.Framework.SqlBuilder;
using Jallavik.DbSync.Core.Config;
using Jallavik.DbSync.Core.DataProvider;
using Jallavik.WindowsServices.Common;

namespace Jallavik.Sync.Communication
{
    [Serializable]
    abstract class BaseUgcSyncHandler
    {

        /// <summary>
        /// The controller is stored without a null check; only the connection string name is
        /// required.
        /// </summary>
        public BaseUgcSyncHandler(CoreScopeESyncController controller, string localSiteConnectionStringName)
        {
            _basicController = controller;
            if (localSiteConnectionStringName == null)
                throw new NullReferenceException("localSiteConnectionStringName cannot be NULL");
            _localSiteConnectionStringName = localSiteConnectionStringName;
        }

        protected CoreScopeESyncController _basicController;
        protected string _localSiteConnectionStringName;

        internal abstract void ExecuteSync();
    }
}
