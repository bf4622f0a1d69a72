/*
 * Fetches attributes for a batch of remote files and records each one on the matching local
 * temporary copy. The public entry point saves a status entry with the batch size, then picks the
 * parallel or sequential path from configuration. Both paths build a request list in the lookup's
 * enumeration order, so each request's position matches a lookup entry. Batches of 250 or more go
 * out in chunks, and the results are reassembled so that position still identifies the file. A
 * final pass walks the lookup again and pairs each entry with the result at the same index.
 */
using System;
using System.Collections.Generic;
using Jallavik.Sync.Framework;

namespace Jallavik.FileSync.Common
{
    public class RemoteFileAttributesDownloader
    {
        public void GetFileAttributesFromRemoteAndSetItLocally(Dictionary<string, string> remoteFilePathToLocalPathLookUp, Func<List<SyncedFileAttributes>, ActionResult<SyncedFileAttributes>> remoteFileAttributesRetrieverFunction,
                                                               ISyncProfileActions profile)
        {
            // A null retriever skips everything, including the status entry.
            if (remoteFileAttributesRetrieverFunction == null)
            {
                return;
            }
            try
            {
                DebugWriter.WriteLine("filesync", "Going to get file attributes from remote server.");
                // The status text reports the whole lookup count, not the chunk sizes used later.
                SyncStatusInfoList.SaveSyncInformation(
                    profile, SyncStatusCode.DownloadingFileAttributes, profile.RequestState.StatusInfo, StatusType.Information,
                    string.Format("{0} file attributes will be downloaded in the current batch.", remoteFilePathToLocalPathLookUp.Count), string.Empty);

                // Only the dispatch differs between the two modes; both produce one result list
                // aligned with the lookup before any attribute is written.
                if (CommonConfig.DownloadFileStreamsInParallel())
                    GetFileAttributesFromRemoteAndSetItLocallyInParallel(remoteFilePathToLocalPathLookUp, remoteFileAttributesRetrieverFunction, profile);
                else
                    GetFileAttributesFromRemoteAndSetItLocallyInSequence(remoteFilePathToLocalPathLookUp, remoteFileAttributesRetrieverFunction, profile);
            }
            catch (Exception ex)
            {
                // Any exception, from the retriever or the attribute writes, is written to the
                // console and not rethrown, so the caller continues as if the batch had ended.
                ConsoleWriter.WriteLine(ex);
            }
            finally
            {
                DebugWriter.WriteLine("filesync", "Finished getting file attributes from remote server.");
            }
        }

        /// <summary>
        /// Sends chunks concurrently and rebuilds a single result whose Results list has exactly
        /// one slot per requested file.
        /// </summary>
        private void GetFileAttributesFromRemoteAndSetItLocallyInParallel(Dictionary<string, string> remoteFilePathToLocalPathLookUp, Func<List<SyncedFileAttributes>, ActionResult<SyncedFileAttributes>> remoteFileAttributesRetrieverFunction,
                                                                          ISyncProfileActions profile)
        {
            // An empty lookup means no remote call is made.
            if (remoteFilePathToLocalPathLookUp.Count < 1 || remoteFileAttributesRetrieverFunction == null)
            {
                return;
            }
            DebugWriter.WriteLine("filesync", "Going to get file attributes in parallel.");
            // The request list is filled from the same dictionary enumeration as the final loop,
            // which is what lets the two be matched by index while the dictionary is unchanged.
            var fileAttributeInputForWeb = new List<SyncedFileAttributes>();
            foreach (var remoteFileAndLocalPath in remoteFilePathToLocalPathLookUp)
            {
                fileAttributeInputForWeb.Add(new SyncedFileAttributes { FullFileName = remoteFileAndLocalPath.Key });
            }
            ActionResult<SyncedFileAttributes> remoteFileAttributeResult = null;
            DebugWriter.WriteLine("filesync", string.Format("{0} file attributes need to be retrieved.", fileAttributeInputForWeb.Count));
            // Below 250 files, a single call is made and its result is used exactly as returned.
            if (fileAttributeInputForWeb.Count < 250)
            {
                remoteFileAttributeResult = remoteFileAttributesRetrieverFunction(fileAttributeInputForWeb);
            }
            else
            {
                var partitionedList = DataPartitioner.PartitionBy(250, fileAttributeInputForWeb);
                var remoteFileAttributeResultSyncLock = new object();
                // The array is sized to the full request, so after reassembly the Results count
                // equals the lookup count even when some chunks fail.
                var orderedResults = new SyncedFileAttributes[fileAttributeInputForWeb.Count];
                // Sub-results can arrive in any order, so each chunk's results are placed at the
                // chunk's position in the request. A failed or empty chunk leaves nulls there.
                ForLoopParallelizer.ExecuteInParallel(partitionedList, (List<SyncedFileAttributes> items) =>
                                                                           {
                                                                               var subResult = remoteFileAttributesRetrieverFunction(items);
                                                                               // A chunk counts only if Success is explicitly true
                                                                               // and it returned at least one item; any other chunk
                                                                               // contributes nothing.
                                                                               if (subResult != null && subResult.Success.HasValue && subResult.Success.Value && subResult.Results != null && subResult.Results.Count > 0)
                                                                               {
                                                                                   // The lock guards both the first assignment and
                                                                                   // the copy into the shared array.
                                                                                   lock (remoteFileAttributeResultSyncLock)
                                                                                   {
                                                                                       if (remoteFileAttributeResult == null)
                                                                                       {
                                                                                           // The first successful sub-result is used as the
                                                                                           // accumulator. Its Results list is replaced by the
                                                                                           // ordered results once every chunk has finished.
                                                                                           remoteFileAttributeResult = subResult;
                                                                                       }
                                                                                       // The chunk's offset is the index of its first
                                                                                       // request object in the full list. Math.Min keeps a
                                                                                       // chunk from writing into the next chunk's slots.
                                                                                       // For example, a chunk that starts at index 500 with
                                                                                       // 250 items and returns 250 results fills slots 500
                                                                                       // to 749.
                                                                                       subResult.Results.CopyTo(0, orderedResults, fileAttributeInputForWeb.IndexOf(items[0]), Math.Min(subResult.Results.Count, items.Count));
                                                                                   }
                                                                               }
                                                                           });
                // If no chunk succeeded, the result stays null and the final pass below is
                // skipped.
                if (remoteFileAttributeResult != null)
                {
                    remoteFileAttributeResult.Results = new List<SyncedFileAttributes>(orderedResults);
                }
            }

            // In the chunked case the Success flag checked here comes from the first successful
            // chunk.
            if (remoteFileAttributeResult != null && remoteFileAttributeResult.Success.HasValue && remoteFileAttributeResult.Success.Value && remoteFileAttributeResult.Results != null && remoteFileAttributeResult.Results.Count > 0)
            {
                // now save temp file landmarks
                int remoteFileIndex = 0;
                string tempFilePath = null;
                foreach (var remoteFileAndLocalPath in remoteFilePathToLocalPathLookUp)
                {
                    // Null slots belong to chunks that failed. The index still advances so that
                    // later entries stay aligned.
                    if (remoteFileAttributeResult.Results[remoteFileIndex] == null)
                    {
                        remoteFileIndex++;
                        continue;
                    }
                    // The remote key is turned into a local path using the profile. That path is
                    // passed along with the lookup's value, which is the temp file path in the log
                    // message.
                    tempFilePath = FilePathAdjuster.ToLocalFilePath(remoteFileAndLocalPath.Key, profile);
                    TempFileHelper.SetTempFileAttribute(remoteFileAndLocalPath.Value, remoteFileAttributeResult.Results[remoteFileIndex], tempFilePath);
                    // The message is only built when Warning output is enabled.
                    if (LogLevel.Allowed(LogLevel.Warning))
                    {
                        DebugWriter.WriteLine("filesync", string.Format("Set file attribute for temp file '{0}' corresponding to {1}. Used profile properties RemoteSitePath={2} and SitePath={3}.",
                            remoteFileAndLocalPath.Value, remoteFileAttributeResult.Results[remoteFileIndex].FullFileName, profile.RemoteSitePath, profile.SitePath), LogLevel.Warning);
                    }
                    remoteFileIndex++;
                }
            }
        }

        /// <summary>
        /// Fetches chunks one after another and builds one result whose Results list keeps every
        /// chunk at its own offset.
        /// </summary>
        private void GetFileAttributesFromRemoteAndSetItLocallyInSequence(Dictionary<string, string> remoteFilePathToLocalPathLookUp, Func<List<SyncedFileAttributes>, ActionResult<SyncedFileAttributes>> remoteFileAttributesRetrieverFunction, 
                                                                          ISyncProfileActions profile)
        {
            // Same early exit as the parallel path: no files or no retriever means no call.
            if (remoteFilePathToLocalPathLookUp.Count < 1 || remoteFileAttributesRetrieverFunction == null)
            {
                return;
            }
            DebugWriter.WriteLine("filesync", "Going to get file attributes in sequence.");
            var fileAttributeInputForWeb = new List<SyncedFileAttributes>();
            foreach (var remoteFileAndLocalPath in remoteFilePathToLocalPathLookUp)
            {
                fileAttributeInputForWeb.Add(new SyncedFileAttributes { FullFileName = remoteFileAndLocalPath.Key });
            }
            ActionResult<SyncedFileAttributes> remoteFileAttributeResult = null;
            DebugWriter.WriteLine("filesync", string.Format("{0} file attributes need to be retrieved.", fileAttributeInputForWeb.Count));
            // The threshold matches the parallel path, so both modes make the same single call for
            // small batches.
            if (fileAttributeInputForWeb.Count < 250)
            {
                remoteFileAttributeResult = remoteFileAttributesRetrieverFunction(fileAttributeInputForWeb);
            }
            else
            {
                var partitionedList = DataPartitioner.PartitionBy(250, fileAttributeInputForWeb);
                ActionResult<SyncedFileAttributes> subResult = null;
                // Counts files in failed chunks that come before the first success, because no
                // accumulator exists yet to hold their null slots.
                int skippedFileCount = 0;
                foreach (var items in partitionedList)
                {
                    // A chunk that fails or returns nothing is filled with nulls, so the positions
                    // of the chunks after it do not shift.
                    subResult = remoteFileAttributesRetrieverFunction(items);
                    // This success test matches the one used in the parallel path.
                    if (subResult != null && subResult.Success.HasValue && subResult.Success.Value && subResult.Results != null && subResult.Results.Count > 0)
                    {
                        if (remoteFileAttributeResult == null)
                        {
                            remoteFileAttributeResult = subResult;
                            // The first successful chunk becomes the accumulator, and nulls are
                            // added in front of its results for the earlier failed chunks. For
                            // example, if the first chunk holds 250 items and fails, 250 nulls are
                            // inserted, so the second chunk's first result lands at index 250.
                            remoteFileAttributeResult.Results.InsertRange(0, new SyncedFileAttributes[skippedFileCount]);
                        }
                        else
                        {
                            if (remoteFileAttributeResult.Results == null)
                            {
                                remoteFileAttributeResult.Results = new List<SyncedFileAttributes>();
                            }
                            // Successful chunks after the first are appended in request order.
                            remoteFileAttributeResult.Results.AddRange(subResult.Results);
                        }
                    }
                    else if (remoteFileAttributeResult == null)
                    {
                        // This case runs only while no chunk has succeeded yet; the count is
                        // applied once a chunk succeeds.
                        skippedFileCount += items.Count;
                    }
                    else
                    {
                        // A failed chunk after a success adds one null per requested item, so
                        // later chunks keep their offsets.
                        remoteFileAttributeResult.Results.AddRange(new SyncedFileAttributes[items.Count]);
                    }
                }
            }

            if (remoteFileAttributeResult != null && remoteFileAttributeResult.Success.HasValue && remoteFileAttributeResult.Success.Value && remoteFileAttributeResult.Results != null && remoteFileAttributeResult.Results.Count > 0)
            {
                // now save temp file landmarks
                int remoteFileIndex = 0;
                string tempFilePath = null;
                // Position-based matching applies here too, and entries left null by a skipped
                // chunk are passed over.
                foreach (var remoteFileAndLocalPath in remoteFilePathToLocalPathLookUp)
                {
                    // Nulls come from failed chunks, whether leading or later ones.
                    if (remoteFileAttributeResult.Results[remoteFileIndex] == null)
                    {
                        remoteFileIndex++;
                        continue;
                    }
                    tempFilePath = FilePathAdjuster.ToLocalFilePath(remoteFileAndLocalPath.Key, profile);
                    // The attribute is set on the lookup's value, with the profile-derived local
                    // path passed as the last argument.
                    TempFileHelper.SetTempFileAttribute(remoteFileAndLocalPath.Value, remoteFileAttributeResult.Results[remoteFileIndex], tempFilePath);
                    if (LogLevel.Allowed(LogLevel.Warning))
                    {
                        DebugWriter.WriteLine("filesync", string.Format("Set file attribute for temp file '{0}' corresponding to {1}. Used profile properties RemoteSitePath={2} and SitePath={3}.",
                            remoteFileAndLocalPath.Value, remoteFileAttributeResult.Results[remoteFileIndex].FullFileName, profile.RemoteSitePath, profile.SitePath), LogLevel.Warning);
                    }
                    // The index advances once per lookup entry, whether or not that entry was
                    // written.
                    remoteFileIndex++;
                }
            }
        }
    }
}
