/*
 * Runs one change-detection pass over a local file-system replica with the extended, hash-mode
 * sync provider and saves its reports as a status list under the profile's sync ID. The provider
 * gets a callback that asks the remote peer's site communication service for file hash codes,
 * along with the profile. It is then set up and initialized. A handler object that writes into the
 * list is attached to its detection events only while the detection task runs. Exceptions
 * increment the exceptions counter and are rethrown, and any provider that was created is
 * disposed.
 */
using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.WindowsServices.Common;
using Jallavik.Cms;
using Jallavik.Sync.Framework;
using Microsoft.Synchronization.Files.Extended;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using Microsoft.Synchronization;
using Jallavik.Cms.Common;

namespace Jallavik.Sync.Communication
{
    static class HashModeFileSyncChangeDetectionManager
    {
        internal static void DetectChangesOnFileSystemReplica(Guid replicaId, string replicaRootPath, FileSyncScopeFilter filter, FileSyncOptions options, BasicSyncProfile profile, FolderToSync folderToSync)
        {

            DebugWriter.WriteLine("Executing DetectChangesOnFileSystemReplica() method.");

            HashModeInitiatingServerLocalFileSyncProvider provider = null;
            try
            {
                FileSyncStatusInfoList list = null;
                try
                {
                    list = new FileSyncStatusInfoList(OperationType.DETECT_FILE_CHANGES, DateTime.UtcNow);
                    // Built from the profile's remote server name and port 8732; the lambda
                    // captures it, so each hash request from the provider goes to that host.
                    string wcfUrl = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", profile.RemoteServerName);
                    Func<System.Collections.Generic.List<FileHashCode>, ActionResult<Jallavik.FileSync.Common.FileHashCode>> remoteHashRetrieverFunc = (List<FileHashCode> hashCodes) =>
                    {
                        return RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResult<Jallavik.FileSync.Common.FileHashCode>>(RemotePeerCallHelper.GET_HASH_CODES_FOR_FILESYNC_METHOD, new object[] { hashCodes }, wcfUrl);
                    };
                    provider = new HashModeInitiatingServerLocalFileSyncProvider();
                    // The hash retriever and profile wrapper are put on the instance state before
                    // SetUp and Initialize are called.
                    provider.InstanceState.RemoteHashCodeRetrieverFunction = remoteHashRetrieverFunc;
                    provider.InstanceState.Profile = new SyncProfileActions(profile);
                    provider.SetUp(replicaId, replicaRootPath, filter, options, profile, folderToSync);
                    provider.Initialize();
                    DetectChangesOnFileSystemReplicaEventHandler handlerInstance = new DetectChangesOnFileSystemReplicaEventHandler(list);
                    try
                    {
                        // The hash-mode handler variants are needed because the extended provider
                        // raises its own event argument types.
                        provider.Provider.DetectedChanges += handlerInstance.OnHashModeDetectedChanges;
                        provider.Provider.SkippedFileDetect += handlerInstance.OnHashModeSkippedFileDetect;
                        provider.RunDetectChangesTask();
                    }
                    finally
                    {
                        provider.Provider.DetectedChanges -= handlerInstance.OnHashModeDetectedChanges;
                        provider.Provider.SkippedFileDetect -= handlerInstance.OnHashModeSkippedFileDetect;
                    }
                    // The list is saved only when detection returns normally; entries gathered
                    // before an exception are not saved.
                    if (list != null)
                    {
                        list.Save(profile.SyncID);
                    }
                }
                catch
                {
                    // Counted, then rethrown unchanged to the caller.
                    JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
                    throw;
                }
            }
            finally
            {
                // A null provider means its constructor failed; otherwise it is disposed on
                // success and failure alike.
                if (provider != null)
                {
                    provider.Dispose();
                    provider = null;
                }
            }
        }

    }
}
