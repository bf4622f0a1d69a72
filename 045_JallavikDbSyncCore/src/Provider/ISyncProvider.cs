/*
 * Internal contract for types that supply a Sync Framework DbSyncProvider.
 */
using Microsoft.Synchronization.Data;

namespace Jallavik.DbSync.Core.Provider {
    interface ISyncProvider {
        DbSyncProvider GetProvider();
    }
}
