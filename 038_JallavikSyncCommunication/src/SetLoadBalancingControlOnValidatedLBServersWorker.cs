/*
 * Sends one enable-or-disable load-balancing command, with this host's unique identifier and a
 * profile, to a single server. If the built service address resolves to this host, the local
 * service is called directly; otherwise a remote channel is opened.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
	/// <summary>
	/// Sends the enable/disable load-balancing command to a single validated server.
	/// </summary>
	internal class SetLoadBalancingControlOnValidatedLBServersWorker
	{
		internal void DoWork(bool enable, LoadBalancingProfile profile, string server)
		{
			// The server name sits between the scheme and the fixed port 8732.
			var serviceUrl = "http://" + server + ":8732/Jallavik.Sync.Communication/SyncLoadBalanceService2.svc";

			// if we are making a call on the current service, use the local interface instead of creating a channel
			DebugWriter.WriteLine("loadbalance", string.Format("serviceUrl={0}", serviceUrl));
			if (EnvironmentHelper.IsLocalServerCall(serviceUrl))
			{
				new SyncLoadBalanceService().EnableOrDisableLoadBalancing(enable, NetworkHelper.GetLocalHostUniqueIdentifier(), profile);
			}
			else
			{
				if (serviceUrl != null)
				{
					DebugWriter.WriteLine(string.Format("SendLoadBalancerControlCommand() | Calling EnableOrDisableLoadBalancing() on '{0}'.", serviceUrl));
				}

				ChannelManager<SyncLoadBalanceServiceReference.SyncLoadBalanceChannel> channelManager = new ChannelManager<SyncLoadBalanceServiceReference.SyncLoadBalanceChannel>();
				try
				{
					var syncComClient = channelManager.GetNonStreamedChannel(serviceUrl);
					// The counter is raised before the remote call, so a call that later fails is
					// still counted.
					JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

					DebugWriter.WriteLine("loadbalance", string.Format("syncComClient.EnableOrDisableLoadBalancing({0}, {1}, profile)", enable, NetworkHelper.GetLocalHostUniqueIdentifier()));
					syncComClient.EnableOrDisableLoadBalancing(enable, NetworkHelper.GetLocalHostUniqueIdentifier(), profile);
				}
				catch (Exception ex)
				{
					// Errors are written to the console and not rethrown, so the caller cannot see
					// that this server failed.
					ConsoleWriter.WriteLine(ex);
				}
				finally
				{
					// This runs on success and on failure, so every remote attempt closes its
					// channel manager.
					channelManager.Close();
				}
			}
		}
	}
}
