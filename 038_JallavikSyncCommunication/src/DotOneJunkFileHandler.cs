/*
 * After a file sync, asks the receiving server's site communication service to clean up junk
 * files. The request carries the profile's include and exclude filters, its conflict policy and
 * hash-code lookups of the included files on both the sending and the receiving folder. Each hash
 * lookup comes from the service on the server that holds that folder, and the cleanup request is
 * sent one-way to the receiving server. The sync direction decides which server sends and which
 * receives; two-way sync runs the exchange once in each direction. Status records mark the start
 * and end of the step and its completion, and exceptions are only written to the console.
 */
using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;
using Jallavik.Sync.Entities;
using System.ServiceModel;
using System.ServiceModel.Channels;

namespace Jallavik.Sync.Communication
{
    class DotOneJunkFileHandler
    {
        /// <summary>
        /// Asks the named server's service for hash codes of the included files under folderPath;
        /// the result may be null or not safe, and callers check for both before using it.
        /// </summary>
        ActionResult<Dictionary<string, string>> GetHashCodesForFiles(string serverName, string folderPath, List<string> includedFileNames)
        {
            string wcfUrl = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", serverName);
            return RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResult<Dictionary<string, string>>>(RemotePeerCallHelper.GET_HASH_CODES_FOR_FILES_METHOD, new object[] { folderPath, includedFileNames }, wcfUrl);
        }
        internal void FixDotOneFilesOnReceivingServer(string localFolderPath, string remoteFolderPath, ISyncProfileActions profileActions)
        {
            DebugWriter.MarkMethodEntry(ComponentCommLog.BLANK_FILESYNC);
            // When cleanup is switched off in configuration, the method returns before any status
            // record is written.
            if (!CommonConfig.CleanJunkFilesAfterFileSync())
            {
                return;
            }
            // With no include patterns there is nothing to hash, so it returns here; these checks
            // come before the try, so the finally block that dereferences profileActions never
            // sees a null one.
            if (profileActions == null || profileActions.ScopeFilter == null || profileActions.ScopeFilter.FileNameIncludes == null || profileActions.ScopeFilter.FileNameIncludes.Count == 0)
            {
                DebugWriter.WriteLine(ComponentCommLog.BLANK_FILESYNC, "Skipping junk file handler because FileNameIncludes is NULL or EMPTY.");
                return;
            }
            try
            {
                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.FILESYNC_JUNK_FILES_HANDLER_START, profileActions.RequestState.StatusInfo, StatusType.FILE, "", "");

                // One filter object serves every request; each direction branch rewrites only the
                // paths, server names and hash lookups.
                FilteredFileSyncDetails filterData = new FilteredFileSyncDetails
                {
                    ExcludedFileNames = profileActions.ScopeFilter.FileNameExcludes,
                    ExcludedSubFolders = profileActions.ScopeFilter.SubdirectoryExcludes,
                    IncludedFileNames = profileActions.ScopeFilter.FileNameIncludes,
                    ConflictResolutionPolicy = profileActions.ConflictResolutionPolicy

                };

                ActionResult<Dictionary<string, string>> hashCodesResult = null;
                string wcfUrl = null;

                // LocalToRemote: the source server sends and the remote server receives, so the
                // remote folder is the one cleaned.
                if (profileActions.SyncDirection == SyncDirection.LocalToRemote)
                {
                    filterData.ReceivingFolderPath = remoteFolderPath;
                    filterData.SendingServerName = profileActions.SourceServerName;
                    filterData.ReceivingServerName = profileActions.RemoteServerName;
                    hashCodesResult = this.GetHashCodesForFiles(profileActions.SourceServerName, localFolderPath, filterData.IncludedFileNames);

                    // A failed or unsafe lookup leaves that side's lookup unset instead of
                    // aborting; the request is still sent.
                    if (hashCodesResult != null && hashCodesResult.ResultSafe())
                    {
                        filterData.SenderFilesHashCodeLookUp = hashCodesResult.Result;
                    }

                    hashCodesResult = this.GetHashCodesForFiles(profileActions.RemoteServerName, remoteFolderPath, filterData.IncludedFileNames);
                    if (hashCodesResult != null && hashCodesResult.ResultSafe())
                    {
                        filterData.ReceiverFilesHashCodeLookUp = hashCodesResult.Result;
                    }

                    wcfUrl = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", profileActions.RemoteServerName);
                    // No result is read back from this call, so the end record below only means
                    // the request was sent.
                    RemotePeerCallHelper.MakeOneWayCallToSiteCommService(RemotePeerCallHelper.HANDLE_FILE_SYNC_JUNK_FILES_METHOD, new object[] { filterData }, wcfUrl);
                }
                else if (profileActions.SyncDirection == SyncDirection.RemoteToLocal)
                {
                    // RemoteToLocal mirrors the branch above: the remote server sends and the
                    // local folder on the source server is cleaned.
                    filterData.ReceivingFolderPath = localFolderPath;
                    filterData.SendingServerName = profileActions.RemoteServerName;
                    filterData.ReceivingServerName = profileActions.SourceServerName;

                    hashCodesResult = this.GetHashCodesForFiles(profileActions.RemoteServerName, remoteFolderPath, filterData.IncludedFileNames);
                    if (hashCodesResult != null && hashCodesResult.ResultSafe())
                    {
                        filterData.SenderFilesHashCodeLookUp = hashCodesResult.Result;
                    }

                    hashCodesResult = this.GetHashCodesForFiles(profileActions.SourceServerName, localFolderPath, filterData.IncludedFileNames);
                    if (hashCodesResult != null && hashCodesResult.ResultSafe())
                    {
                        filterData.ReceiverFilesHashCodeLookUp = hashCodesResult.Result;
                    }

                    // The request goes to the source server's service, because the source server
                    // is the receiver in this direction.
                    wcfUrl = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", profileActions.SourceServerName);
                    RemotePeerCallHelper.MakeOneWayCallToSiteCommService(RemotePeerCallHelper.HANDLE_FILE_SYNC_JUNK_FILES_METHOD, new object[] { filterData }, wcfUrl);
                }

                else if (profileActions.SyncDirection == SyncDirection.BothWays)
                {
                    // BothWays first repeats the LocalToRemote pass to clean the remote folder.
                    filterData.ReceivingFolderPath = remoteFolderPath;
                    filterData.SendingServerName = profileActions.SourceServerName;
                    filterData.ReceivingServerName = profileActions.RemoteServerName;
                    
                    hashCodesResult = this.GetHashCodesForFiles(profileActions.SourceServerName, localFolderPath, filterData.IncludedFileNames);
                    if (hashCodesResult != null && hashCodesResult.ResultSafe())
                    {
                        filterData.SenderFilesHashCodeLookUp = hashCodesResult.Result;
                    }

                    hashCodesResult = this.GetHashCodesForFiles(profileActions.RemoteServerName, remoteFolderPath, filterData.IncludedFileNames);
                    if (hashCodesResult != null && hashCodesResult.ResultSafe())
                    {
                        filterData.ReceiverFilesHashCodeLookUp = hashCodesResult.Result;
                    }

                    wcfUrl = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", profileActions.RemoteServerName);
                    RemotePeerCallHelper.MakeOneWayCallToSiteCommService(RemotePeerCallHelper.HANDLE_FILE_SYNC_JUNK_FILES_METHOD, new object[] { filterData }, wcfUrl);

                    // The second pass swaps the roles so that the local folder is cleaned as well.
                    filterData.ReceivingFolderPath = localFolderPath;
                    filterData.SendingServerName = profileActions.RemoteServerName;
                    filterData.ReceivingServerName = profileActions.SourceServerName;
                    // Clearing both lookups keeps first-pass hash codes from being sent with the
                    // second request when a fetch fails.
                    filterData.SenderFilesHashCodeLookUp = null;
                    filterData.ReceiverFilesHashCodeLookUp = null;

                    // If a hash lookup fails in this second pass, that side's lookup stays unset
                    // and the request is still sent.
                    hashCodesResult = this.GetHashCodesForFiles(profileActions.RemoteServerName, remoteFolderPath, filterData.IncludedFileNames);
                    if (hashCodesResult != null && hashCodesResult.ResultSafe())
                    {
                        filterData.SenderFilesHashCodeLookUp = hashCodesResult.Result;
                    }

                    hashCodesResult = this.GetHashCodesForFiles(profileActions.SourceServerName, localFolderPath, filterData.IncludedFileNames);
                    if (hashCodesResult != null && hashCodesResult.ResultSafe())
                    {
                        filterData.ReceiverFilesHashCodeLookUp = hashCodesResult.Result;
                    }

                    wcfUrl = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", profileActions.SourceServerName);
                    RemotePeerCallHelper.MakeOneWayCallToSiteCommService(RemotePeerCallHelper.HANDLE_FILE_SYNC_JUNK_FILES_METHOD, new object[] { filterData }, wcfUrl);
                }

                // Reached only if nothing above threw; the completion record in the finally block
                // is written either way.
                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.FILESYNC_JUNK_FILES_HANDLER_END, profileActions.RequestState.StatusInfo, StatusType.FILE, "", "");
            }
            catch (Exception ex)
            {
                // Exceptions from the cleanup steps are logged here and not rethrown.
                ConsoleWriter.WriteLine(ex);
            }
            finally
            {
                // Written after a failure too, so each run that passes the early checks ends with
                // a completion record.
                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.FILESYNC_JUNK_FILES_HANDLER_COMPLETION, profileActions.RequestState.StatusInfo, StatusType.FILE, "", "");
            }
        }
    }
}
