/*
 * Handles folder sync runs the same way, passing each strategy both the FolderSyncProfile and the
 * SyncProfile. Local handlers run every loaded strategy in order and wrap each call in its own
 * try. For the start event they gather one SyncCommandEventArgs per successful strategy into the
 * caller's list. Remote handlers send the event name, this host's name and both profiles to
 * FireFolderSyncStrategies on the server named by the SyncProfile's remote site config. Failures
 * are saved against an ISyncProfileActions and written to the console.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.CoreService;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.FileSync.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.FileSync.Framework;

namespace Jallavik.Sync.Communication
{
    internal partial class ESyncNotificationStrategyLocalHandler
    {
        #region Actions - OnAfterFolderSyncRunStart

        /// <summary>
        /// Cancellation is reported through commandArgs, not through a return value, so the caller
        /// has to scan the list for an entry with its Cancel flag set. For example, with strategies
        /// A and B where A cancels, the list holds A's args with A's type recorded, followed by B's
        /// args, since B still runs.
        /// </summary>
        internal static void OnAfterFolderSyncRunStartFromLocal(FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData, List<SyncCommandEventArgs> commandArgs, ISyncProfileActions ewsProfile)
        {
            SyncCommandEventArgs currentArgs;
            foreach (ESyncNotificationStrategy strategy in StrategyList)
            {
                try
                {
                    // One args object per strategy, so a flag set by one strategy does not leak
                    // into another.
                    currentArgs = new SyncCommandEventArgs();
                    strategy.OnAfterFolderSyncRunStartFromLocal(folderSyncProfileData, syncProfileData, currentArgs);
                    if (currentArgs.SyncCancellationArgs.Cancel)
                    {
                        // Names the strategy that asked to stop, so the caller can report it.
                        currentArgs.StrategyTypeRequestingCancellation = strategy.GetType();
                        DebugWriter.WriteLine(WriterCategories.Join("warning", "esync"),
                            string.Format("Strategy '{0}' requested cancellation of Folder Sync", strategy.GetType().FullName));
                    }
                    // Skipped when the strategy throws, so the list can be shorter than
                    // StrategyList.
                    commandArgs.Add(currentArgs);
                }
                catch (Exception ex)
                {
                    // Stored on the current status info with the strategy's full type name and the
                    // exception message. The loop then continues with the next strategy.
                    SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                                string.Format("Error executing strategy '{0}' locally.", strategy.GetType().FullName), ex.Message);
                    ConsoleWriter.WriteLine(WriterCategories.Join("esync", "error"),
                        string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }


        /// <summary>
        /// Fires the folder start hooks on the peer. In the positional argument array, the folder
        /// profile comes before the sync profile.
        /// </summary>
        internal static void OnAfterFolderSyncRunStartFromPeer(FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData, List<SyncCommandEventArgs> commandArgs, ISyncProfileActions ewsProfile)
        {
            try
            {
                // The remote server name from RemoteSiteConfig decides where the call goes; the
                // port and path are fixed.
                string serviceAddress = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", syncProfileData.RemoteSiteConfig.ServerName);

                ActionResultBoolean result = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                                            "FireFolderSyncStrategies", new object[]
                                    { "OnAfterFolderSyncRunStartFromPeer",  new Jallavik.Cms.CoreService.PeerServerDetails() { ServerName = System.Net.Dns.GetHostName() }, folderSyncProfileData, syncProfileData
                                    }, serviceAddress);

                // A null ReturnValue is treated like success. Only false is logged.
                if (result.ReturnValue.HasValue)
                {
                    if (!result.ReturnValue.Value)
                    {
                        DebugWriter.WriteLine("strategies", string.Format("OnAfterFolderSyncRunStartFromLocal() execution failed on remote server {0}", syncProfileData.RemoteSiteConfig.ServerName));
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception from building the address or from the remote call lands here and
                // is recorded as an error, not rethrown.
                SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                            "Error executing strategy 'OnAfterFolderSyncRunStartFromLocal' remotely.", ex.Message);

                ConsoleWriter.WriteLine(ex);
            }
        }
        #endregion // OnAfterFolderSyncRunStart

        #region Actions - OnAfterFolderSyncRunComplete

        /// <summary>
        /// Completion hooks take no args object, so they cannot cancel. Each strategy's failure is
        /// recorded, and the rest still run.
        /// </summary>
        internal static void OnAfterFolderSyncRunCompleteFromLocal(FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData, ISyncProfileActions ewsProfile)
        {
            foreach (ESyncNotificationStrategy strategy in StrategyList)
            {
                try
                {
                    strategy.OnAfterFolderSyncRunCompleteFromLocal(folderSyncProfileData, syncProfileData);
                }
                catch (Exception ex)
                {
                    SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                                string.Format("Error executing strategy '{0}' locally.", strategy.GetType().FullName), ex.Message);
                    ConsoleWriter.WriteLine(WriterCategories.Join("esync", "error"),
                        string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }


        /// <summary>
        /// Same remote pattern as the start forwarder, with the completion event name.
        /// </summary>
        internal static void OnAfterFolderSyncRunCompleteFromPeer(FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData, ISyncProfileActions ewsProfile)
        {
            try
            {
                string serviceAddress = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", syncProfileData.RemoteSiteConfig.ServerName);

                ActionResultBoolean result = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                                            "FireFolderSyncStrategies", new object[]
                                    { "OnAfterFolderSyncRunCompleteFromPeer",  new Jallavik.Cms.CoreService.PeerServerDetails() { ServerName = System.Net.Dns.GetHostName() }, folderSyncProfileData, syncProfileData
                                    }, serviceAddress);

                if (result.ReturnValue.HasValue)
                {
                    if (!result.ReturnValue.Value)
                    {
                        DebugWriter.WriteLine("strategies", string.Format("OnAfterFolderSyncRunCompleteFromPeer() execution failed on remote server {0}", syncProfileData.RemoteSiteConfig.ServerName));
                    }
                }
            }
            catch (Exception ex)
            {
                SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                            "Error executing strategy 'OnAfterFolderSyncRunCompleteFromPeer' remotely.", ex.Message);

                ConsoleWriter.WriteLine(ex);
            }
        }
        #endregion // OnAfterFolderSyncRunComplete

        #region Actions - OnAfterFolderSyncRunError

        /// <summary>
        /// Hands the same run exception to every strategy. An exception thrown by a strategy is
        /// recorded on its own and does not change what later strategies receive.
        /// </summary>
        internal static void OnAfterFolderSyncRunErrorFromLocal(Exception thrownException, FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData, ISyncProfileActions ewsProfile)
        {
            foreach (ESyncNotificationStrategy strategy in StrategyList)
            {
                try
                {
                    strategy.OnAfterFolderSyncRunErrorFromLocal(thrownException, folderSyncProfileData, syncProfileData);
                }
                catch (Exception ex)
                {
                    SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                                string.Format("Error executing strategy '{0}' locally.", strategy.GetType().FullName), ex.Message);
                    ConsoleWriter.WriteLine(WriterCategories.Join("esync", "error"),
                        string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }


        /// <summary>
        /// The run exception is appended after both profiles as the last positional argument.
        /// </summary>
        internal static void OnAfterFolderSyncRunErrorFromPeer(Exception thrownException, FolderSyncProfile folderSyncProfileData, SyncProfile syncProfileData, ISyncProfileActions ewsProfile)
        {
            try
            {
                string serviceAddress = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", syncProfileData.RemoteSiteConfig.ServerName);

                ActionResultBoolean result = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                                            "FireFolderSyncStrategies", new object[]
                                    { "OnAfterFolderSyncRunErrorFromPeer",  new Jallavik.Cms.CoreService.PeerServerDetails() { ServerName = System.Net.Dns.GetHostName() }, folderSyncProfileData, syncProfileData, thrownException
                                    }, serviceAddress);

                if (result.ReturnValue.HasValue)
                {
                    if (!result.ReturnValue.Value)
                    {
                        DebugWriter.WriteLine("strategies", string.Format("OnAfterFolderSyncRunErrorFromPeer() execution failed on remote server {0}", syncProfileData.RemoteSiteConfig.ServerName));
                    }
                }
            }
            catch (Exception ex)
            {
                // The error text names this event, so failed remote error notifications can be
                // told apart from start and completion ones.
                SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                            "Error executing strategy 'OnAfterFolderSyncRunErrorFromPeer' remotely.", ex.Message);

                ConsoleWriter.WriteLine(ex);
            }
        }
        #endregion // OnAfterFolderSyncRunError
    }
}
