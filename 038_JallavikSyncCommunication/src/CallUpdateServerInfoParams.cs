/*
 * Carries a server info record, a local-call flag and a sync profile together as one parameter
 * object.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{

    internal class CallUpdateServerInfoParams
    {
        #region PROPERTIES

        internal SyncServerInfo Info { get; set; }

       
        internal bool IsLocalCall { get; set; }
        internal BasicSyncProfile SyncParams { get; set; }

        #endregion
    }
}
