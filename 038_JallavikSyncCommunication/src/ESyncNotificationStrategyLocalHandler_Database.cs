/*
 * Does the same local and remote strategy dispatch for database sync runs, sharing StrategyList
 * with the rest of the class. Local handlers call each strategy with the SyncProfile only, and the
 * start handler collects one SyncCommandEventArgs per strategy so the caller can check for
 * cancellation. Remote handlers call FireDatabaseSyncStrategies on the peer named by the profile's
 * remote site config. Unlike the eSync handlers, the local ones here have no outer try, so only
 * failures inside a single strategy call are caught. Errors are saved against an ISyncProfile.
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
        #region Actions - OnAfterDatabaseSyncRunStart

        /// <summary>
        /// Collects one args object for each strategy that returns normally, in list order. A
        /// strategy that throws adds nothing, and the loop moves on. An exception from enumerating
        /// StrategyList itself is not caught here and reaches the caller.
        /// </summary>
        internal static void OnAfterDatabaseSyncRunStartFromLocal(SyncProfile syncProfileData, List<SyncCommandEventArgs> commandArgs, ISyncProfile ewsProfile)
        {
            SyncCommandEventArgs currentArgs;
            foreach (ESyncNotificationStrategy strategy in StrategyList)
            {
                try
                {
                    // Fresh for each strategy, so an earlier strategy's Cancel flag cannot look
                    // like a later one's request.
                    currentArgs = new SyncCommandEventArgs();
                    strategy.OnAfterDatabaseSyncRunStartFromLocal(syncProfileData, currentArgs);
                    if (currentArgs.SyncCancellationArgs.Cancel)
                    {
                        // The caller can identify the cancelling strategy from this type. Later
                        // strategies still run.
                        currentArgs.StrategyTypeRequestingCancellation = strategy.GetType();
                        DebugWriter.WriteLine(WriterCategories.Join("warning", "esync"),
                            string.Format("Strategy '{0}' requested cancellation of Database Sync", strategy.GetType().FullName));
                    }
                    // Reached only when the strategy returned, so failed strategies leave no entry
                    // and the list can be shorter than StrategyList.
                    commandArgs.Add(currentArgs);
                }
                catch (Exception ex)
                {
                    // Records the failure on the profile's current status info, with the
                    // strategy's full type name and the exception message.
                    SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                                string.Format("Error executing strategy '{0}' locally.", strategy.GetType().FullName), ex.Message);
                    ConsoleWriter.WriteLine(WriterCategories.Join("esync", "error"),
                        string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }


        /// <summary>
        /// Fires the start hooks on the peer instead of locally. The positional arguments are the
        /// event name, a PeerServerDetails with this host's name, and the profile. The database
        /// variants send no SyncSpecificDetails.
        /// </summary>
        internal static void OnAfterDatabaseSyncRunStartFromPeer(SyncProfile syncProfileData, List<SyncCommandEventArgs> commandArgs, ISyncProfile ewsProfile)
        {
            try
            {
                // Built on each call from the remote server name plus a fixed port and service
                // path.
                string serviceAddress = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", syncProfileData.RemoteSiteConfig.ServerName);

                ActionResultBoolean result = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                                            "FireDatabaseSyncStrategies", new object[]
                                    { "OnAfterDatabaseSyncRunStartFromPeer",  new Jallavik.Cms.CoreService.PeerServerDetails() { ServerName = System.Net.Dns.GetHostName() }, syncProfileData
                                    }, serviceAddress);

                // Only an explicit false from the peer is logged. True or a missing value passes
                // silently.
                if (result.ReturnValue.HasValue)
                {
                    if (!result.ReturnValue.Value)
                    {
                        DebugWriter.WriteLine("strategies", string.Format("OnAfterDatabaseSyncRunStartFromPeer() execution failed on remote server {0}", syncProfileData.RemoteSiteConfig.ServerName));
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure of the remote call is saved as a status error and written out, not
                // rethrown.
                SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                            "Error executing strategy 'OnAfterDatabaseSyncRunStartFromPeer' remotely.", ex.Message);

                ConsoleWriter.WriteLine(ex);
            }
        }
        #endregion // OnAfterDatabaseSyncRunStart

        #region Actions - OnAfterDatabaseSyncRunComplete

        /// <summary>
        /// No args object is passed, so completion hooks cannot request cancellation. A throwing
        /// strategy is logged, and the next one still runs.
        /// </summary>
        internal static void OnAfterDatabaseSyncRunCompleteFromLocal(SyncProfile syncProfileData, ISyncProfile ewsProfile)
        {
            foreach (ESyncNotificationStrategy strategy in StrategyList)
            {
                try
                {
                    strategy.OnAfterDatabaseSyncRunCompleteFromLocal(syncProfileData);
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
        /// Same remote call as the start variant, with the completion event name as the first
        /// argument.
        /// </summary>
        internal static void OnAfterDatabaseSyncRunCompleteFromPeer(SyncProfile syncProfileData, ISyncProfile ewsProfile)
        {
            try
            {
                string serviceAddress = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", syncProfileData.RemoteSiteConfig.ServerName);

                ActionResultBoolean result = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                                            "FireDatabaseSyncStrategies", new object[]
                                    { "OnAfterDatabaseSyncRunCompleteFromPeer",  new Jallavik.Cms.CoreService.PeerServerDetails() { ServerName = System.Net.Dns.GetHostName() }, syncProfileData
                                    }, serviceAddress);

                if (result.ReturnValue.HasValue)
                {
                    if (!result.ReturnValue.Value)
                    {
                        DebugWriter.WriteLine("strategies", string.Format("OnAfterDatabaseSyncRunCompleteFromPeer() execution failed on remote server {0}", syncProfileData.RemoteSiteConfig.ServerName));
                    }
                }
            }
            catch (Exception ex)
            {
                SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                            "Error executing strategy 'OnAfterDatabaseSyncRunCompleteFromPeer' remotely.", ex.Message);

                ConsoleWriter.WriteLine(ex);
            }
        }
        #endregion // OnAfterDatabaseSyncRunComplete

        #region Actions - OnAfterDatabaseSyncRunError

        /// <summary>
        /// The exception that failed the run goes unchanged to every strategy. A strategy's own
        /// failure is recorded without affecting what later strategies receive.
        /// </summary>
        internal static void OnAfterDatabaseSyncRunErrorFromLocal(Exception thrownException, SyncProfile syncProfileData, ISyncProfile ewsProfile)
        {
            foreach (ESyncNotificationStrategy strategy in StrategyList)
            {
                try
                {
                    strategy.OnAfterDatabaseSyncRunErrorFromLocal(thrownException, syncProfileData);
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
        /// The failing exception is the last positional argument, after the profile, matching the
        /// order the other error forwarders use.
        /// </summary>
        internal static void OnAfterDatabaseSyncRunErrorFromPeer(Exception thrownException, SyncProfile syncProfileData, ISyncProfile ewsProfile)
        {
            try
            {
                string serviceAddress = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", syncProfileData.RemoteSiteConfig.ServerName);

                ActionResultBoolean result = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                                            "FireDatabaseSyncStrategies", new object[]
                                    { "OnAfterDatabaseSyncRunErrorFromPeer",  new Jallavik.Cms.CoreService.PeerServerDetails() { ServerName = System.Net.Dns.GetHostName() }, syncProfileData, thrownException
                                    }, serviceAddress);

                if (result.ReturnValue.HasValue)
                {
                    if (!result.ReturnValue.Value)
                    {
                        DebugWriter.WriteLine("strategies", string.Format("OnAfterDatabaseSyncRunErrorFromPeer() execution failed on remote server {0}", syncProfileData.RemoteSiteConfig.ServerName));
                    }
                }
            }
            catch (Exception ex)
            {
                // Recorded against ewsProfile, the same profile whose RequestState supplies the
                // status info.
                SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                            "Error executing strategy 'OnAfterDatabaseSyncRunErrorFromPeer' remotely.", ex.Message);

                ConsoleWriter.WriteLine(ex);
            }
        }
        #endregion // OnAfterDatabaseSyncRunError
    }
}
