/*
 * Constructor part of the UGC sync handler: stores the controller and the local site connection
 * string name, refusing a null name.
 */
using System;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;

namespace Jallavik.Sync.Communication
{
    abstract partial class BaseUgcSyncHandler
    {

        public BaseUgcSyncHandler(CoreScopeESyncController controller, string localSiteConnectionStringName)
        {
            _basicController = controller;
            // The controller is already stored when this check runs, but a null name still stops
            // construction with NullReferenceException.
            if (localSiteConnectionStringName == null)
                throw new NullReferenceException("localSiteConnectionStringName cannot be NULL");
            _localSiteConnectionStringName = localSiteConnectionStringName;
        }
    }
}
