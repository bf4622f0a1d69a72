/*
 * Fetches hash codes for a batch of remote files and stores each one against the matching
 * temporary copy. When configured, it also adds a copy to the persistent hash state. The public
 * entry point saves a status entry and picks the parallel or sequential path. Both paths run only
 * if using the original file hash for temp files is enabled. Results are collected into a
 * dictionary keyed by remote path, filled chunk by chunk through AddHashCodesByRemotePath. The
 * final pass then looks up each lookup entry by key, so the order in which chunks complete does
 * not matter.
 */
using System;
using System.Collections.Generic;
using Jallavik.Sync.Framework;

namespace Jallavik.FileSync.Common
{
    public class RemoteFileHashDownloader
    {
        public void GetHashCodesFromRemoteAndSetItLocally(Dictionary<string, string> remoteFilePathToLocalPathLookUp, Func<List<FileHashCode>, ActionResult<FileHashCode>> remoteHashCodeRetrieverFunction,
            ISyncProfileActions profile)
        {
            // A null retriever returns before any status entry is saved.
            if (remoteHashCodeRetrieverFunction == null)
            {
                return;
            }
            try
            {
                DebugWriter.WriteLine("filesync", "Going to get hash codes from remote.");
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.DownloadingFileHashes, profile.RequestState.StatusInfo, StatusType.Information, string.Empty, string.Empty);

                if (CommonConfig.DownloadFileStreamsInParallel())
                    GetHashCodesFromRemoteAndSetItLocallyInParallel(remoteFilePathToLocalPathLookUp, remoteHashCodeRetrieverFunction, profile);
                else
                    GetHashCodesFromRemoteAndSetItLocallyInSequence(remoteFilePathToLocalPathLookUp, remoteHashCodeRetrieverFunction, profile);
            }
            catch (Exception ex)
            {
                // Exceptions are logged and swallowed, so a failed batch leaves some temp files
                // without hash codes.
                ConsoleWriter.WriteLine(ex);
            }
            finally
            {
                DebugWriter.WriteLine("filesync", "Finished getting hash codes from remote.");
            }
        }

        private void GetHashCodesFromRemoteAndSetItLocallyInParallel(Dictionary<string, string> remoteFilePathToLocalPathLookUp, Func<List<FileHashCode>, ActionResult<FileHashCode>> remoteHashCodeRetrieverFunction, ISyncProfileActions profile)
        {
            // The configuration check comes after the status entry has been saved. With the option
            // off, a status is recorded but nothing is downloaded.
            if (remoteFilePathToLocalPathLookUp.Count < 1 || remoteHashCodeRetrieverFunction == null || !CommonConfig.UseOriginalFileHashForTempFilesDuringFileSync())
            {
                return;
            }
            DebugWriter.WriteLine("filesync", "Going to get hash codes in parallel.");
            // Keying by remote path lets chunk results be matched to files without relying on
            // chunk order.
            var hashCodeByRemotePath = new Dictionary<string, FileHashCode>();
            var fileInfoForWeb = new List<FileHashCode>();
            foreach (var remoteFileAndLocalPath in remoteFilePathToLocalPathLookUp)
            {
                fileInfoForWeb.Add(new FileHashCode { FullFileName = remoteFileAndLocalPath.Key });
            }
            DebugWriter.WriteLine("filesync", string.Format("{0} hash codes need to be retrieved.", fileInfoForWeb.Count));
            // Below 250 files, a single call is made; its result goes through the same recording
            // helper as the chunks.
            if (fileInfoForWeb.Count < 250)
            {
                AddHashCodesByRemotePath(hashCodeByRemotePath, fileInfoForWeb, remoteHashCodeRetrieverFunction(fileInfoForWeb));
            }
            else
            {
                var partitionedList = DataPartitioner.PartitionBy(250, fileInfoForWeb);
                var remoteFileHashCodeResultSyncLock = new object();
                // Chunks complete in any order, so each chunk's results are recorded by the remote
                // paths of that chunk.
                ForLoopParallelizer.ExecuteInParallel(partitionedList, (List<FileHashCode> items) =>
                                                                              {
                                                                                  // The remote call runs outside the lock, so chunk
                                                                                  // requests overlap; only the dictionary update is
                                                                                  // serialised.
                                                                                  var subResult = remoteHashCodeRetrieverFunction(items);
                                                                                  // The lock serialises writes to the shared lookup.
                                                                                  lock (remoteFileHashCodeResultSyncLock)
                                                                                  {
                                                                                      AddHashCodesByRemotePath(hashCodeByRemotePath, items, subResult);
                                                                                  }
                                                                              });
            }

            // An empty dictionary means every call failed or returned nothing, and no file is
            // touched.
            if (hashCodeByRemotePath.Count > 0)
            {
                // now save temp file landmarks
                string tempFilePath = null;
                // Each lookup entry is paired with the result recorded for its remote path within
                // its own chunk; entries without a result are skipped.
                foreach (var remoteFileAndLocalPath in remoteFilePathToLocalPathLookUp)
                {
                    FileHashCode remoteHashCode;
                    if (!hashCodeByRemotePath.TryGetValue(remoteFileAndLocalPath.Key, out remoteHashCode))
                    {
                        continue;
                    }
                    tempFilePath = FilePathAdjuster.ToLocalFilePath(remoteFileAndLocalPath.Key, profile);
                    TempFileHelper.SetTempFileHashCode(remoteFileAndLocalPath.Value, remoteHashCode, tempFilePath);

                    // The clone receives the local path, so the object passed to
                    // SetTempFileHashCode keeps its remote name.
                    var clonedCloudFile = remoteHashCode.DeepClone();
                    clonedCloudFile.FullFileName = tempFilePath;
                    // The persistent state is looked up by the local path. The clone is added only
                    // when a state exists for that path.
                    if (PersistentFileHashStorage.GetState(clonedCloudFile.FullFileName) != null)
                    {
                        PersistentFileHashStorage.GetState(clonedCloudFile.FullFileName).Add(clonedCloudFile);
                    }

                    if (LogLevel.Allowed(LogLevel.Warning))
                    {
                        // The second path in this message is the clone's local path, not the
                        // remote one.
                        DebugWriter.WriteLine("filesync", string.Format("Set hash code for temp file '{0}' corresponding to {1}. Used profile properties RemoteSitePath={2} and SitePath={3}.",
                            remoteFileAndLocalPath.Value, clonedCloudFile.FullFileName, profile.RemoteSitePath, profile.SitePath), LogLevel.Warning);
                    }
                }
            }
        }

        /// <summary>
        /// Records each result of a successful call against the remote path requested at the same
        /// position of that call.
        /// </summary>
        private static void AddHashCodesByRemotePath(Dictionary<string, FileHashCode> hashCodeByRemotePath, List<FileHashCode> requested, ActionResult<FileHashCode> result)
        {
            if (result == null || !result.Success.HasValue || !result.Success.Value || result.Results == null)
            {
                return;
            }
            // The loop stops at the shorter of the two lists. For example, 3 requested and 2
            // returned records only the first two paths, and the third file is skipped later.
            for (int i = 0; i < requested.Count && i < result.Results.Count; i++)
            {
                // Requests come from dictionary keys, so each path appears once, and the indexer
                // does not clash across chunks.
                hashCodeByRemotePath[requested[i].FullFileName] = result.Results[i];
            }
        }

        /// <summary>
        /// Fetches chunks one at a time into the same path-keyed dictionary as the parallel method.
        /// </summary>
        private void GetHashCodesFromRemoteAndSetItLocallyInSequence(Dictionary<string, string> remoteFilePathToLocalPathLookUp, Func<List<FileHashCode>, ActionResult<FileHashCode>> remoteHashCodeRetrieverFunction, ISyncProfileActions profile)
        {
            // Same guards as the parallel path, including the configuration flag.
            if (remoteFilePathToLocalPathLookUp.Count < 1 || remoteHashCodeRetrieverFunction == null || !CommonConfig.UseOriginalFileHashForTempFilesDuringFileSync())
            {
                return;
            }
            DebugWriter.WriteLine("filesync", "Going to get hash codes in sequence.");
            var hashCodeByRemotePath = new Dictionary<string, FileHashCode>();
            var fileInfoForWeb = new List<FileHashCode>();
            foreach (var remoteFileAndLocalPath in remoteFilePathToLocalPathLookUp)
            {
                fileInfoForWeb.Add(new FileHashCode { FullFileName = remoteFileAndLocalPath.Key });
            }
            DebugWriter.WriteLine("filesync", string.Format("{0} hash codes need to be retrieved.", fileInfoForWeb.Count));
            if (fileInfoForWeb.Count < 250)
            {
                AddHashCodesByRemotePath(hashCodeByRemotePath, fileInfoForWeb, remoteHashCodeRetrieverFunction(fileInfoForWeb));
            }
            else
            {
                var partitionedList = DataPartitioner.PartitionBy(250, fileInfoForWeb);
                // Chunks are handled in order, but order does not affect the outcome because
                // results are keyed by path.
                foreach (var items in partitionedList)
                {
                    // A failed chunk records no results, and its files are skipped below.
                    AddHashCodesByRemotePath(hashCodeByRemotePath, items, remoteHashCodeRetrieverFunction(items));
                }
            }

            if (hashCodeByRemotePath.Count > 0)
            {
                // now save temp file landmarks
                string tempFilePath = null;
                // Pairing is by remote path within each chunk, as in the parallel method.
                foreach (var remoteFileAndLocalPath in remoteFilePathToLocalPathLookUp)
                {
                    FileHashCode remoteHashCode;
                    if (!hashCodeByRemotePath.TryGetValue(remoteFileAndLocalPath.Key, out remoteHashCode))
                    {
                        continue;
                    }
                    tempFilePath = FilePathAdjuster.ToLocalFilePath(remoteFileAndLocalPath.Key, profile);
                    // As in the parallel path, the lookup value and the profile-derived path are
                    // both passed to the helper.
                    TempFileHelper.SetTempFileHashCode(remoteFileAndLocalPath.Value, remoteHashCode, tempFilePath);

                    // Cloning keeps the temp path assignment from changing the object handed to
                    // SetTempFileHashCode.
                    var clonedCloudFile = remoteHashCode.DeepClone();
                    clonedCloudFile.FullFileName = tempFilePath;
                    if (PersistentFileHashStorage.GetState(clonedCloudFile.FullFileName) != null)
                    {
                        PersistentFileHashStorage.GetState(clonedCloudFile.FullFileName).Add(clonedCloudFile);
                    }

                    if (LogLevel.Allowed(LogLevel.Warning))
                    {
                        DebugWriter.WriteLine("filesync", string.Format("Set hash code for temp file '{0}' corresponding to {1}. Used profile properties RemoteSitePath={2} and SitePath={3}.",
                            remoteFileAndLocalPath.Value, clonedCloudFile.FullFileName, profile.RemoteSitePath, profile.SitePath), LogLevel.Warning);
                    }
                }
            }
        }
    }
}
