using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication.SyncLoadBalanceServiceReference;
using Jallavik.Sync.SyncServices;

namespace Jallavik.Sync.Communication
{
	/// <summary>
	/// SyncLoadBalancerController is for performing tasks related to load balancing
	/// through the esync service.
	/// </summary>
	internal static class LoadBalancerController
	{
		/// <summary>
		/// Enables or disables LB for perticular synced folders.
		/// </summary>
		/// <param name="profileActions">Sync profile entity.</param>
		/// <param name="enable">True if LB should be enabled, false if we need to disable it.</param>
		/// <param name="foldersSynced">List of folders synced in the current job.</param>
		internal static void EnableOrDisableLBOnAllServersLBToRemoteServer(SyncProfileActions profileActions, bool enable, List<FolderToSync> foldersSynced = null)
		{
			DebugWriter.MarkMethodEntryIfAllowed("loadbalance", 3);

			SyncLoadBalanceChannel channel = null;

			//Set the status message to be Enabling Load Balancing or Disabling Load Balancing if not preview.
			if (profileActions != null && profileActions.RequestState != null)
			{
				if (enable)
					SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.EnablingLoadBalancing,
						profileActions.RequestState.StatusInfo, StatusType.ProfileMessage, "", "");
				else
					SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.DisablingLoadBalancing,
						profileActions.RequestState.StatusInfo, StatusType.ProfileMessage, "", "");
			}

			#region EnableOrDisableLoadBalancing of remote servers

			if (EnvironmentHelper.IsLocalServerCall(profileActions.RemoteUrl))
			{
				DebugWriter.WriteLine("loadbalance", "Local service call to RemoteUrl=" + profileActions.RemoteUrl, 3);
				var lbService = new SyncLoadBalanceService();
				lbService.InternalSetLoadBalancingControlOnServersInProfile(profileActions, enable, true,
					NetworkHelper.GetLocalHostUniqueIdentifier(), foldersSynced);
			}
			else
			{
				string remoteServerLBUrl = ServerUrlParser.GetLoadBalServiceUrl(profileActions.RemoteUrl);
				DebugWriter.WriteLine("loadbalance", "Remote service call to RemoteUrl=" + remoteServerLBUrl, 3);

				// Create the binding for us.
				ChannelManager<SyncLoadBalanceChannel> lbRemoteChannelMgr = new ChannelManager<SyncLoadBalanceChannel>();

				try
				{
					channel = lbRemoteChannelMgr.GetNonStreamedChannel(remoteServerLBUrl);
					JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
					channel.SetLoadBalancingControlOnServersInProfile(profileActions, enable, true,
						NetworkHelper.GetLocalHostUniqueIdentifier(), foldersSynced != null ? foldersSynced.ToArray() : null);
				}
				catch (Exception ex)
				{
					ConsoleWriter.WriteLine(ex);
					throw;
				}
				finally
				{
					lbRemoteChannelMgr.Close();
				}
			}

			#endregion

			#region Enable or Disable Load Balancing of local servers

			if (EnvironmentHelper.IsLocalServerCall(profileActions.SiteUrl))
			{
				DebugWriter.WriteLine("loadbalance", "Local service call to SiteUrl=" + profileActions.SiteUrl, 3);
				var lbService = new SyncLoadBalanceService();
				lbService.InternalSetLoadBalancingControlOnServersInProfile(profileActions, enable, false,
					NetworkHelper.GetLocalHostUniqueIdentifier(), foldersSynced);
			}
			else
			{
				string localServerLBUrl = ServerUrlParser.GetLoadBalServiceUrl(profileActions.SiteUrl);
				DebugWriter.WriteLine("loadbalance", "Remote service call to SiteUrl=" + localServerLBUrl, 3);
				channel = null;

				// Create the binding for us.
				ChannelManager<SyncLoadBalanceChannel> lbLocalChannelMngr = new ChannelManager<SyncLoadBalanceChannel>();

				try
				{
					// Add a service endpoint and use it to create a client channel
					channel = lbLocalChannelMngr.GetNonStreamedChannel(localServerLBUrl);
					JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
					channel.SetLoadBalancingControlOnServersInProfile(profileActions, enable, false,
						NetworkHelper.GetLocalHostUniqueIdentifier(), foldersSynced != null ? foldersSynced.ToArray() : null);
				}
				catch (Exception ex)
				{
					ConsoleWriter.WriteLine(ex);
					throw;
				}
				finally
				{
					lbLocalChannelMngr.Close();
				}
			}

			#endregion
		}

		/// <summary>
		/// Sends a command to a machine to enable or disable loadbalancing.
		/// </summary>
		/// <param name="serverUrl">The machine to send a command to.</param>
		/// <param name="siteAddress">The website.</param>
		/// <param name="enable">Whether the call is for enable or disable.</param>
		/// <param name="profile">The profile.</param>
		/// <returns>The options for the next action to take.</returns>
		internal static SetLibraryLoadBalancingStatus SendCommand(string serverUrl, string siteAddress, bool enable,
			LoadBalancingProfile profile)
		{
			DebugWriter.MarkMethodEntryIfAllowed("loadbalance", 3);

			return SendCommand(serverUrl, siteAddress, enable, false, profile);
		}

		/// <summary>
		/// Sends a command to a machine to enable or disable loadbalancing.
		/// </summary>
		/// <param name="serverUrl">The machine to send a command to.</param>
		/// <param name="siteAddress">The website.</param>
		/// <param name="enable">Whether the call is for enable or disable.</param>
		/// <param name="retryTillDisabled">Retry till LB status is disabled.</param>
		/// <param name="profile">The profile.</param>
		/// <returns>The options for the next action to take.</returns>
		internal static SetLibraryLoadBalancingStatus SendCommand(string serverUrl, string siteAddress, bool enable,
			bool retryTillDisabled,
			LoadBalancingProfile profile)
		{
			DebugWriter.MarkMethodEntryIfAllowed("loadbalance", 3);

			// Now append the "LoadBalanceService" part.
			serverUrl = ServerUrlParser.GetLoadBalServiceUrl(serverUrl);

			// Check if this is a local call.
			if (EnvironmentHelper.IsLocalServerCall(serverUrl))
			{
				var lbService = new SyncLoadBalanceService();
				return lbService.EnableOrDisableLoadBalancing(enable, NetworkHelper.GetLocalHostUniqueIdentifier(), profile);
			}

			// Construct the called URL.
			if (serverUrl != null)
				DebugWriter.WriteLine(string.Format("SendLoadBalancerControlCommand() | Calling EnableOrDisableLoadBalancing() on '{0}'.",
					serverUrl));

			// Create the binding here.
			ChannelManager<SyncLoadBalanceChannel> lbChannelMngr = new ChannelManager<SyncLoadBalanceChannel>();

			try
			{
				var channel = lbChannelMngr.GetNonStreamedChannel(serverUrl);
				JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
				return channel.EnableOrDisableLoadBalancing(enable,
					NetworkHelper.GetLocalHostUniqueIdentifier(), profile);
			}
			catch
			{
				JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
				throw;
			}
			finally
			{
				lbChannelMngr.Close();
			}
		}
	}
}
