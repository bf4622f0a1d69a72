using System;
using System.Threading;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// What the classic and the hash-mode state of one file sync service session share: the
    /// service they serve, and the abort of a sync that is still running when a new one asks
    /// to replace it.
    /// </summary>
    public abstract class BaseDrareZaState
    {
        protected DrareZa _service;

        protected BaseDrareZaState(DrareZa service)
        {
            _service = service;
        }

        protected abstract void CreateProviderInstance(string metaDataPath, FolderToSync folderToSync);

        protected abstract void SetDelegatesToProvider();

        /// <summary>Cancels the sync orchestrator when it is running; true when it was asked to cancel.</summary>
        protected abstract bool CancelSyncAgent();

        /// <summary>
        /// Ends the sync that runs on the service's sync thread: the orchestrator is cancelled, and
        /// a thread that does not end within a minute is aborted.
        /// </summary>
        protected void AbortSyncThread()
        {
            _service.RaiseSyncAbortCalledEvent(_service.GetRemoteServerName());
            bool cancelled = CancelSyncAgent();
            Thread syncThread = _service.SyncThread;
            if (syncThread != null && syncThread.IsAlive)
            {
                if (!cancelled || !syncThread.Join(TimeSpan.FromMinutes(1)))
                {
                    DebugWriter.WriteLine("remfilesync", "Aborting the sync thread.");
                    syncThread.Abort();
                }
            }
            _service.SyncThread = null;
        }
    }
}
