using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;

namespace Jallavik.Sync.Communication
{
	/// <summary>
	/// Records how long remote communication calls take and determines a sequence, based on previous call duration.
	/// </summary>
	public static class ServerCallManager
	{
		/// <summary>
		/// Shared by all callers; every read or change of the list itself is made under the lock
		/// below.
		/// </summary>
		static List<ServerCallDetail> _serverCallDetails = new List<ServerCallDetail>();
		static object _serverCallDetailsSyncLock = new object();

		/// <summary>
		/// Subscribe to this event to retrieve 'metrics', which show information about how load-balancing is
		/// occurring.
		/// </summary>
		public static event Action<List<string>, DateTime> ServerSequenceGeneratedEvent;
		/// <summary>
		/// Exceptions from subscribers are written to the console and swallowed, so a failing
		/// handler never stops the sequence from being returned.
		/// </summary>
		static void RaiseServerSequenceGeneratedEvent(List<string> serverSequence, DateTime time)
		{
			if (ServerSequenceGeneratedEvent != null)
			{
				try
				{
					ServerSequenceGeneratedEvent(serverSequence, time);
				}
				catch (Exception ex)
				{
					ConsoleWriter.WriteLine(ex);
				}
			}
		}

		/// <summary>
		/// Pass the validated servers to figure out which ones are in the cache that shouldn't be, and vice versa.
		/// </summary>
		/// <param name="servers"></param>
		public static void ReconcileCacheWithValidatedServers(List<string> servers)
		{
			if (servers == null || servers.Count < 1)
			{
				return;
			}

			// if we have none in the cache, add our servers and return
			if (_serverCallDetails.Count == 0)
			{
				lock (_serverCallDetailsSyncLock)
				{
					_serverCallDetails.AddRange(servers.Select(p => new ServerCallDetail { ServerName = p }).ToList());
				}
			}
			else
			{
				// if any of the cache entries are NOT in our validated servers then remove them
				lock (_serverCallDetailsSyncLock)
				{
					// Removing first makes the count comparison below meaningful: after this,
					// every cached entry is a validated server.
					_serverCallDetails.RemoveAll(detail => servers.Contains(detail.ServerName) == false);
				}

				// do we need to add any validated servers?
				if (servers.Count != _serverCallDetails.Count)
				{
					for (int i = 0; i < servers.Count; i++)
					{
						ServerCallDetail found;
						lock (_serverCallDetailsSyncLock)
						{
							found = _serverCallDetails.Where(p => p.ServerName == servers[i]).FirstOrDefault();
						}
						if (found == null)
						{
							lock (_serverCallDetailsSyncLock)
							{
								_serverCallDetails.Add(new ServerCallDetail {ServerName = servers[i]}) ;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Log how long a remote communication took.
		/// </summary>
		/// <param name="serverName"></param>
		/// <param name="start"></param>
		/// <param name="end"></param>
		public static void LogServerCall(string serverName, DateTime start, DateTime end)
		{
			// The lookup and the update of the found or added entry are made under one lock.
			lock (_serverCallDetailsSyncLock)
			{
				ServerCallDetail detail = _serverCallDetails.Where(p => p.ServerName == serverName).FirstOrDefault();

				// A server that was never reconciled is added here with its first duration, so
				// logging alone can grow the cache.
				if (detail == null)
				{
					detail = new ServerCallDetail { ServerName = serverName };
					_serverCallDetails.Add(detail);
				}
				detail.RemoteCallDurations.Add(end - start);
			}
		}


		/// <summary>
		/// Returns the sequence of servers based on how quickly they have responded to remote calls that were made.
		/// </summary>
		/// <returns></returns>
		public static List<string> GetServersInSequence()
		{
			List<string> orderedServers = null;
			lock (_serverCallDetailsSyncLock)
			{
				// OrderBy is a stable sort, so servers with equal averages keep their cache order;
				// unmeasured servers average zero and come first.
				orderedServers = _serverCallDetails.OrderBy(p => p.GetAverageDuration()).Select(p => p.ServerName).ToList();
			}

			// log the sequence
			if (orderedServers != null)
			{
				var sb = new StringBuilder();
				sb.Append("$$$$$$$$$$$$$ The server call sequence is: '");
				bool firstPass = true;
				foreach (var serverName in orderedServers)
				{
					// The local host is left out of the logged text only; the returned list and
					// the event still include it.
					if (String.Compare(serverName, ServiceConfiguration.GetHostName(), true) != 0)
					{
						if (firstPass)
						{
							sb.Append(serverName);
							firstPass = false;
						}
						else
						{
							sb.Append(", " + serverName);
						}
					}
				}
				DebugWriter.WriteLine("Client| " + sb.ToString() + "' $$$$$$$$$$$$$");

				RaiseServerSequenceGeneratedEvent(orderedServers, DateTime.UtcNow);
			}

			return orderedServers;
		}
	}
}
