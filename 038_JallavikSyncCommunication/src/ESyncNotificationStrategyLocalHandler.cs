/*
 * Fans sync-run notifications out to ESyncNotificationStrategy plug-ins in one of two ways: it
 * calls each locally loaded strategy in turn, or it asks the remote peer's site communication
 * service to fire the strategies there. The strategy list is loaded lazily from the object
 * factory, and every handler method of this class shares it. The local start handler gives each
 * strategy a fresh SyncCommandEventArgs and appends it to the caller's list, so the caller reads
 * cancellation requests after the call returns. Failures are caught rather than rethrown: each is
 * written to the console and saved as a MessengerGenericError sync status entry on the given
 * profile.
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
        /// <summary>
        /// Starts as an empty list rather than null, so the first read of StrategyList sees Count
        /// == 0 and triggers the load.
        /// </summary>
        private static List<ESyncNotificationStrategy> _strategyList = new List<ESyncNotificationStrategy>();

        internal static List<ESyncNotificationStrategy> StrategyList
        {
            get
            {
                // Reloads whenever the list is null or empty. If the factory finds no strategies,
                // the lookup is therefore repeated on every access instead of being cached.
                if (_strategyList == null || _strategyList.Count == 0)
                {
                    try
                    {
                        _strategyList = Cms.ObjectFactory.GetStrategyList<ESyncNotificationStrategy>("ESyncNotification");
                    }
                    catch (Exception ex)
                    {
                        // A failed load is only written out. The property then returns whatever
                        // the field held before, which on the very first access is the empty list,
                        // so callers simply loop over nothing.
                        ConsoleWriter.WriteLine(ex);
                    }
                }

                return _strategyList;
            }
        }

        #region Actions - OnAfterESyncRunStart

        /// <summary>
        /// Runs every local strategy's start hook in list order and adds one SyncCommandEventArgs
        /// to commandArgs for each strategy that returned normally. A throwing strategy does not
        /// stop the ones after it. For example, with three strategies where the second throws and
        /// the third sets Cancel, commandArgs gains two entries, and the second entry names the
        /// third strategy's type as the requester.
        /// </summary>
        internal static void OnAfterESyncRunStartFromLocal(SyncSpecificDetails details, SyncProfile syncProfileData, List<SyncCommandEventArgs> commandArgs, SyncProfileActions ewsProfile)
        {
            try
            {
                SyncCommandEventArgs currentArgs;
                foreach (ESyncNotificationStrategy strategy in StrategyList)
                {
                    try
                    {
                        // A new args object for each strategy keeps one strategy's Cancel flag
                        // from carrying over to the next.
                        currentArgs = new SyncCommandEventArgs();
                        strategy.OnAfterESyncRunStartFromLocal(details, syncProfileData, currentArgs);
                        if (currentArgs.SyncCancellationArgs.Cancel)
                        {
                            // Recording the requesting type lets the caller report which strategy
                            // stopped the run. The loop still continues to the remaining
                            // strategies.
                            currentArgs.StrategyTypeRequestingCancellation = strategy.GetType();
                            DebugWriter.WriteLine(WriterCategories.Join("warning", "esync"),
                                string.Format("Strategy '{0}' requested cancellation of eSync", strategy.GetType().FullName));
                        }
                        // Added only after the strategy returns, so a strategy that throws
                        // contributes no entry.
                        commandArgs.Add(currentArgs);
                    }
                    catch (Exception ex)
                    {
                        // The error is stored against the profile's current status info, tagged
                        // with the strategy's full type name and the exception message.
                        SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                                    string.Format("Error executing strategy '{0}' locally.", strategy.GetType().FullName), ex.Message);
                        ConsoleWriter.WriteLine(WriterCategories.Join("esync", "error"),
                            string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                        ConsoleWriter.WriteLine(ex);
                    }
                }
            }
            catch (Exception ex)
            {
                // Catches failures outside a single strategy call, such as while enumerating
                // StrategyList, so the caller does not see them.
                ConsoleWriter.WriteLine(ex);
            }
        }


        /// <summary>
        /// Asks the remote site named by RemoteSiteConfig.ServerName to fire its own start
        /// strategies through the FireESyncStrategies operation. The argument array is positional:
        /// the event name, then a PeerServerDetails carrying this machine's host name, then the
        /// details and the profile.
        /// </summary>
        internal static void OnAfterESyncRunStartFromPeer(SyncSpecificDetails details, SyncProfile syncProfileData, List<SyncCommandEventArgs> commandArgs, SyncProfileActions ewsProfile)
        {
            try
            {
                // The address is rebuilt on every call from the remote server name, with a fixed
                // port and service path.
                string serviceAddress = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", syncProfileData.RemoteSiteConfig.ServerName);

                ActionResultBoolean result = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                                            "FireESyncStrategies", new object[]
                                    { "OnAfterESyncRunStartFromPeer",  new Jallavik.Cms.CoreService.PeerServerDetails() { ServerName = System.Net.Dns.GetHostName() }, details, syncProfileData
                                    }, serviceAddress);

                // ReturnValue is a nullable bool. Only an explicit false is logged; true or no
                // value counts as nothing to report.
                if (result.ReturnValue.HasValue)
                {
                    if (!result.ReturnValue.Value)
                    {
                        DebugWriter.WriteLine("strategies", string.Format("OnAfterESyncRunStartFromLocal() execution failed on remote server {0}", syncProfileData.RemoteSiteConfig.ServerName));
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure while building the address or making the remote call ends here. It
                // is recorded as a remote strategy error and not rethrown.
                SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                            "Error executing strategy 'OnAfterESyncRunStartFromPeer' remotely.", ex.Message);

                ConsoleWriter.WriteLine(ex);
            }
        }
        #endregion // OnAfterESyncRunStart

        #region Actions - OnAfterESyncRunComplete

        /// <summary>
        /// Notifies each local strategy that the run finished. Unlike the start hook there is no
        /// args object, so strategies cannot request cancellation here. A throwing strategy is
        /// logged and the loop moves on.
        /// </summary>
        internal static void OnAfterESyncRunCompleteFromLocal(SyncSpecificDetails details, SyncProfile syncProfileData, SyncProfileActions ewsProfile)
        {
            try
            {
                foreach (ESyncNotificationStrategy strategy in StrategyList)
                {
                    try
                    {
                        strategy.OnAfterESyncRunCompleteFromLocal(details, syncProfileData);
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
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }


        /// <summary>
        /// Same remote pattern as the start variant, but it sends the completion event name so the
        /// peer fires its completion hooks.
        /// </summary>
        internal static void OnAfterESyncRunCompleteFromPeer(SyncSpecificDetails details, SyncProfile syncProfileData, SyncProfileActions ewsProfile)
        {
            try
            {
                string serviceAddress = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", syncProfileData.RemoteSiteConfig.ServerName);

                ActionResultBoolean result = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                                            "FireESyncStrategies", new object[]
                                    { "OnAfterESyncRunCompleteFromPeer",  new Jallavik.Cms.CoreService.PeerServerDetails() { ServerName = System.Net.Dns.GetHostName() }, details, syncProfileData
                                    }, serviceAddress);

                if (result.ReturnValue.HasValue)
                {
                    if (!result.ReturnValue.Value)
                    {
                        DebugWriter.WriteLine("strategies", string.Format("OnAfterESyncRunCompleteFromPeer() execution failed on remote server {0}", syncProfileData.RemoteSiteConfig.ServerName));
                    }
                }
            }
            catch (Exception ex)
            {
                SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                            "Error executing strategy 'OnAfterESyncRunCompleteFromPeer' remotely.", ex.Message);

                ConsoleWriter.WriteLine(ex);
            }
        }
        #endregion // OnAfterESyncRunComplete

        #region Actions - OnAfterESyncRunError

        /// <summary>
        /// Passes the exception that failed the run to each local strategy. A strategy's own
        /// exception is recorded separately and does not replace thrownException for the strategies
        /// after it.
        /// </summary>
        internal static void OnAfterESyncRunErrorFromLocal(Exception thrownException, SyncSpecificDetails details, SyncProfile syncProfileData, SyncProfileActions ewsProfile)
        {
            try
            {
                foreach (ESyncNotificationStrategy strategy in StrategyList)
                {
                    try
                    {
                        strategy.OnAfterESyncRunErrorFromLocal(thrownException, details, syncProfileData);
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
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }


        /// <summary>
        /// Same remote pattern, except the failing exception goes last in the positional argument
        /// array, after the profile.
        /// </summary>
        internal static void OnAfterESyncRunErrorFromPeer(Exception thrownException, SyncSpecificDetails details, SyncProfile syncProfileData, SyncProfileActions ewsProfile)
        {
            try
            {
                string serviceAddress = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", syncProfileData.RemoteSiteConfig.ServerName);

                ActionResultBoolean result = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                                            "FireESyncStrategies", new object[]
                                    { "OnAfterESyncRunErrorFromPeer",  new Jallavik.Cms.CoreService.PeerServerDetails() { ServerName = System.Net.Dns.GetHostName() }, details, syncProfileData, thrownException
                                    }, serviceAddress);

                if (result.ReturnValue.HasValue)
                {
                    if (!result.ReturnValue.Value)
                    {
                        DebugWriter.WriteLine("strategies", string.Format("OnAfterESyncRunErrorFromPeer() execution failed on remote server {0}", syncProfileData.RemoteSiteConfig.ServerName));
                    }
                }
            }
            catch (Exception ex)
            {
                SyncStatusInfoList.SaveSyncInformation(ewsProfile, SyncStatusCode.MessengerGenericError, ewsProfile.RequestState.StatusInfo, StatusType.Error,
                            "Error executing strategy 'OnAfterESyncRunErrorFromPeer' remotely.", ex.Message);

                ConsoleWriter.WriteLine(ex);
            }
        }
        #endregion // OnAfterESyncRunError
    }
}
