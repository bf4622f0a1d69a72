using System;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Generates next max index and server number bearing in mind remote peer
    /// </summary>
    public static class MaxIndexServerIndexGenerator
    {
        /// <summary>
        /// Calls UpdateServerInfo()
        /// </summary>
        /// <param name="remoteServerInfo"></param>
        /// <param name="info"></param>
        /// <param name="virtualRemoteServerInfo"></param>
        /// <param name="syncParams"></param>
        /// <param name="anythingHasChanged"></param>
        /// <param name="isBlankRecord"></param>
        public static void HandleServerDatabaseUpdate(SyncServerInfo remoteServerInfo, SyncServerInfo info,
            SyncServerInfo virtualRemoteServerInfo, BasicSyncProfile syncParams, ref bool anythingHasChanged,
            bool isBlankRecord)
        {
            try
            {
                // Server URL parsing happens inside the try block, so a parse failure is logged
                // and saved as a status entry instead of being thrown.
                ServerUrlParser.ParseServerUrlForSiteCommService(info);

                MethodInstruction instructions = GenerateIndexes(remoteServerInfo, info, virtualRemoteServerInfo,
                    syncParams, isBlankRecord);

                // GenerateIndexes never returns Continue, so this method always marks the record
                // changed and saves it.
                if (instructions == MethodInstruction.Continue)
                {
                    return;
                }

                info.AmIUpdated = true;
                anythingHasChanged = true;

                PeerServerDatabaseUpdater serverDatabaseUpdater = new PeerServerDatabaseUpdater();

                serverDatabaseUpdater.UpdateServerInfoInDB(info, true, syncParams);
            }
            catch (Exception eX)
            {
                ConsoleWriter.WriteLine(SubArea.ServerInfo, eX.ToString());
                //
                // Log information about exceptions in the web admin section.
                SyncStatusInfoList.SaveSyncInformation(syncParams, SyncStatusCode.ServerInformationUpdatesFailed,
                    syncParams.RequestState.StatusInfo, StatusType.Error, "", eX.Message);
            }
        }

        private static bool CanSetVirtualRecord(SyncServerInfo virtualRemoteServerInfo, bool isBlankRecord)
        {
            return isBlankRecord && virtualRemoteServerInfo != null;
        }

        public enum MethodInstruction
        {
            DoNothing = 0,
            Continue = 1
        }

        /// <summary>
        /// Keeps the local MaxId at least equal to the remote one and assigns server numbers on
        /// first contact. It changes remoteServerInfo and virtualRemoteServerInfo in place.
        /// </summary>
        public static MethodInstruction GenerateIndexes(SyncServerInfo remoteServerInfo,
            SyncServerInfo info, SyncServerInfo virtualRemoteServerInfo, 
            BasicSyncProfile syncParams, bool isBlankRecord)
        {
            bool canSetVirtualRecord = CanSetVirtualRecord(virtualRemoteServerInfo, isBlankRecord);

            // With local 5 and numbered, remote 8 simply copies 8 across. With local 0 and
            // unnumbered, remote 8 becomes 9, which is used as both local MaxId and ServerNumber.
            if (remoteServerInfo.MaxId > info.MaxId)
            {
                if (info.MaxId != 0
                    && info.ServerNumber > 0)
                {
                    // We update the local here, so that the local server's
                    // maxid is always greater than or equal to the remote 
                    // servers. This gets called when comparing local id with local max id, 
                    // after updating the local id, we need to update it locally
                    // and initiating a connection to the remote peer and so we can't wait.
                    DebugWriter.WriteLine(SubArea.ServerInfo,
                        "remote MaxId > local MaxId, so ONLY setting remote max id to local.");
                    info.MaxId = remoteServerInfo.MaxId;

                    if (canSetVirtualRecord)
                    {
                        virtualRemoteServerInfo.MaxId = remoteServerInfo.MaxId;
                    }
                }
                else if (info.MaxId == 0
                         && info.ServerNumber == 0)
                {
                    DebugWriter.WriteLine(SubArea.ServerInfo,
                        "remote MaxId > local MaxId, and both server number and max id is zero, so incrementing max id and setting server number.");
                    // Set local serverinfo record = remote record + 1
                    remoteServerInfo.MaxId += 1;
                    info.MaxId = remoteServerInfo.MaxId;
                    // Serverid == max id
                    info.ServerNumber = info.MaxId;

                    if (canSetVirtualRecord)
                    {
                        virtualRemoteServerInfo.MaxId = remoteServerInfo.MaxId;
                    }
                }
                else if (info.MaxId != 0 &&
                         info.ServerNumber == 0)
                {
                    // We're doing nothing here if the local data is corrupt.
                    DebugWriter.WriteLine(SubArea.ServerInfo,
                        "remote MaxId > local MaxId, and local MaxId <> 0 but local ServerNumber=0. Will not handle this condition.");
                }
            }
            else if (remoteServerInfo.MaxId == 0)
            {
                // base case - no server info updating yet at all
                if (info.MaxId == 0)
                {
                    DebugWriter.WriteLine(SubArea.ServerInfo,
                        "remote MaxId = local MaxId = 0, so setting max id to 2.");
                    // After the second test, 2 will be set, and then upon each successive 
                    // server communication, we'll add 1.
                    info.MaxId = 2;

                    if (canSetVirtualRecord)
                    {
                        virtualRemoteServerInfo.MaxId = 2;
                    }

                    // On upload the local server is 1 and the virtual remote is 2. On download the
                    // numbers are swapped, so the two sides never share a number.
                    if (syncParams.SyncDirection == SyncDirection.Upload)
                    {
                        DebugWriter.WriteLine(SubArea.ServerInfo,
                            "remote MaxId = local MaxId = 0 and SyncDirection=Upload, so setting local server number to 1.");
                        // if we're pushing content, then we will know now that we're
                        // pushing to the second server (the remote, set by 
                        // the console app), and we need to set that number into the local serverinfo
                        // table, and correspondingly, an increment of the ServerNumber to an 
                        // incoming connection.
                        info.ServerNumber = 1;

                        if (canSetVirtualRecord)
                        {
                            virtualRemoteServerInfo.ServerNumber = 2;
                        }
                    }
                    else if (syncParams.SyncDirection == SyncDirection.Download)
                    {
                        DebugWriter.WriteLine(SubArea.ServerInfo,
                            "remote MaxId = local MaxId = 0 and SyncDirection=Download, so setting local server number to 2.");
                        // Here, on a download (for 'additional' servers to clients), we need
                        // to set the local table to know that it is the second server, 
                        // and instruct the clients to use the correct index space.
                        info.ServerNumber = 2;

                        if (canSetVirtualRecord)
                        {
                            virtualRemoteServerInfo.ServerNumber = 1;
                        }
                    }
                }
                else // Case where local is not 0
                {
                    DebugWriter.WriteLine(SubArea.ServerInfo,
                        $"remote MaxId = 0, local MaxId <> 0, so incrementing max id '{info.MaxId}' by one.");
                    // Remote is empty while local already has ids: local MaxId 4 becomes 5, and
                    // the virtual remote gets 5 as both MaxId and ServerNumber.
                    info.MaxId++;

                    if (canSetVirtualRecord)
                    {
                        virtualRemoteServerInfo.MaxId = info.MaxId;
                        virtualRemoteServerInfo.ServerNumber = info.MaxId;
                    }
                }
            }
            else if (info.MaxId > remoteServerInfo.MaxId)
            {
                PeerServerDatabaseUpdater serverDatabaseUpdater = new PeerServerDatabaseUpdater();

                // The remote is behind, so its MaxId is raised to the local value, and the local
                // record is still saved afterwards.
                serverDatabaseUpdater.UpdateRemoteServerDBMaxId(syncParams, remoteServerInfo, info, virtualRemoteServerInfo);
            }

            else
            {
                if (remoteServerInfo.ServerNumber == 0)
                {
                    DebugWriter.WriteLine(SubArea.ServerInfo, "Detected a case where the remote server number is zero.");
                }
                DebugWriter.WriteLine(SubArea.ServerInfo,
                    $"remote MaxId = {remoteServerInfo.MaxId}, local MaxId = {info.MaxId}, nothing has changed, so skipping update.");
            }

            return MethodInstruction.DoNothing;
        }
    }
}
