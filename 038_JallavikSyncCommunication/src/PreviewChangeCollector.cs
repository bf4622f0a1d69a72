/*
 * Copies preview results from a sync run into the profile's request PreviewState, and only when
 * preview mode is on. Database statistics are appended entry by entry. File previews from the
 * local and remote providers are adopted on the first call, and on later calls are merged into
 * what is already stored, with newer values winning.
 */
namespace Jallavik.Sync.Communication
{
    using System.Collections.Generic;
    using Jallavik.DbSync.Core;
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;

    internal static class PreviewChangeCollector
    {
        /// <summary>
        /// Returns quietly when preview is off or the result is null. Each entry adds its local and
        /// remote changes to two lists, so index i in both lists refers to the same entry.
        /// </summary>
        internal static void CollectPreviewDBChanges(ISyncProfile syncParams, DataSyncStatisticsList result)
        {
            if (syncParams.PreviewMode == false)
            {
                return;
            }

            if (result == null)
            {
                return;
            }

            for (int syncListCount = 0; syncListCount < result.Count; syncListCount++)
            {
                syncParams.RequestState.PreviewState.LocalProviderDBChanges.Add(result[syncListCount].LocalChanges);
                syncParams.RequestState.PreviewState.RemoteProviderDBChanges.Add(result[syncListCount].RemoteChanges);
            }
        }

        internal static void CollectClassicFileSyncPreviewChanges(ISyncProfileActions syncParams, ClassicInitiatingServerLocalFileSyncProvider localProvider, ClassicInitiatingServerRemoteFileSyncProvider remoteProvider)
        {
            CollectFileSyncPreviewChanges(syncParams, localProvider.InstanceState.GetPreview(), remoteProvider.GetPreview());
        }

        internal static void CollectHashModeFileSyncPreviewChanges(ISyncProfileActions syncParams, HashModeInitiatingServerLocalFileSyncProvider localProvider, HashModeInitiatingServerRemoteFileSyncProvider remoteProvider)
        {
            CollectFileSyncPreviewChanges(syncParams, localProvider.InstanceState.GetPreview(), remoteProvider.GetPreview());
        }

        /// <summary>
        /// On the first call the provider's own dictionary instance becomes the stored preview.
        /// Later calls merge into that stored instance.
        /// </summary>
        internal static void CollectFileSyncPreviewChanges(ISyncProfileActions syncParams, Dictionary<string, string> localProviderPreview, Dictionary<string, string> remoteProviderPreview)
        {
            if (!syncParams.PreviewMode)
            {
                return;
            }
            if (syncParams.RequestState.PreviewState.LocalProviderFileChanges == null)
            {
                syncParams.RequestState.PreviewState.LocalProviderFileChanges = localProviderPreview;
            }
            else
            {
                PopulateServiceProviderChanges(syncParams.RequestState.PreviewState.LocalProviderFileChanges, localProviderPreview);
            }
            if (syncParams.RequestState.PreviewState.RemoteProviderFileChanges == null)
            {
                syncParams.RequestState.PreviewState.RemoteProviderFileChanges = remoteProviderPreview;
            }
            else
            {
                PopulateServiceProviderChanges(syncParams.RequestState.PreviewState.RemoteProviderFileChanges, remoteProviderPreview);
            }
        }

        /// <summary>
        /// When the stored map is empty, every entry is added. Otherwise existing keys are
        /// overwritten and new ones are added; stored {a:1} with {a:2, b:3} becomes {a:2, b:3}.
        /// Keys absent from the new preview are kept.
        /// </summary>
        private static void PopulateServiceProviderChanges(Dictionary<string, string> serviceProviderChanges, Dictionary<string, string> currentPreviewChanges)
        {
            if (serviceProviderChanges.Count == 0)
            {
                foreach (var file in currentPreviewChanges)
                {
                    serviceProviderChanges.Add(file.Key, file.Value);
                }
                return;
            }
            foreach (KeyValuePair<string, string> previewFolder in currentPreviewChanges)
            {
                if (serviceProviderChanges.ContainsKey(previewFolder.Key) == false)
                {
                    serviceProviderChanges.Add(previewFolder.Key, previewFolder.Value);
                }
                else
                {
                    serviceProviderChanges[previewFolder.Key] = previewFolder.Value;
                }
            }
        }
    }
}
