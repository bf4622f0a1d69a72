using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.Sync.Entities;
using Jallavik.Sync.SyncServices;
using Jallavik.WindowsServices.Common;

namespace Jallavik.Sync.Communication
{
	/// <summary>
	/// Keeps this server's record and its sync partners' records in the local server info file, and
	/// pushes shared records to every related remote server.
	/// </summary>
	internal static class ServerInfoHelper
	{
		/// <summary>
		/// Stores the remote server info. By default this method stores the remote serve info.
		/// </summary>
		/// <param name="basicProfile">The basic profile on which esync is currently operating.</param>
		/// <param name="getInfoServerUrl">The url from which server info of remote server is fetched.</param>
		internal static void StoreServerInfo(BasicSyncProfile basicProfile, string getInfoServerUrl)
		{
			DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), string.Format("******** Executing method for URL: {0} ********", getInfoServerUrl));
			try
			{
				// Note: Following call will filter out the serverinfo.xml file based on Server information
				// which is currently executing and contained within the BasicSyncProfile object.
				// The concept is - There should be only one filtered out SyncServerInfo object which will hold the state
				// of the server on which we are currently executing.
				// Like in multi site multiple server scenario - it might be remote site target server
				// or it might be local site target server.
				// Every server is identified by it's server number.
				basicProfile.RequestState.ServerInfo.Load(basicProfile.SitePath);
				DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), string.Format("There are {0} servers within server info.", basicProfile.RequestState.ServerInfo.Count));
				if (basicProfile.RequestState.ServerInfo.Count == 0)
				{
					CreateNewServerInfoRecord(basicProfile, getInfoServerUrl, false);
				}
				else
				{
					bool serverRecordFound = false;
                    DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), string.Format("Determining whether the current server info is already present in the XML document.\r\n basicProfile is: {0}\r\n", StateExtractor.GetPropertyValues(basicProfile, 1000, 2)), 2);
				    SyncServerInfo serverInfoFound = null;
				    SyncServerInfo remoteInfoFound = null;
					foreach (SyncServerInfo serverInfo in basicProfile.RequestState.ServerInfo)
					{
						// Only the first matching record is updated and saved. If another record
						// also matches, it is left untouched because of the break below.
						if (CoreSyncHelper.ServerRecordMatchesWithSyncParam(basicProfile, serverInfo))
						{
							serverRecordFound = true;
							serverInfo.IsSyncRunning = true;
						    serverInfoFound = serverInfo;
							// The remote info is fetched only when a matching local record exists.
							// When there is no match, CreateNewServerInfoRecord makes its own
							// fetch instead.
							remoteInfoFound = GetSyncServerInfo(ServerUrlParser.GetSiteCommServiceUrl(basicProfile.RemoteUrl), basicProfile, true);
							SyncServerInfo.SetPropertiesForLocalServer(basicProfile, serverInfoFound, remoteInfoFound);
							basicProfile.RequestState.ServerInfo.Save(basicProfile.SitePath);

							break;
						}
					}

					// Both an empty file and a file without a matching record end in the same
					// path: a new local record is created and saved.
					if (!serverRecordFound)
					{
						DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), "basicProfile server info is not present within the XML document.");
						CreateNewServerInfoRecord(basicProfile, getInfoServerUrl, false);
					}
				}
			}
			finally
			{
				DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), string.Format("******** Finished executing method for URL: {0} ********", getInfoServerUrl));
			}
		}

		/// <summary>
		/// Reuses the first stored virtual remote record only when its connection info equals the
		/// remote site connection string. In every other case a fresh record is built from the
		/// remote server info.
		/// </summary>
		private static SyncServerInfo CreateVirtualRemoteServerInfoRecord(BasicSyncProfile basicProfile, SyncServerInfo remoteServerInfo,
			Guid? relationshipToken, List<SyncServerInfo> eSyncRelatedServerInfos)
		{
			SyncServerInfo virtualRemoteServerInfo = null;
			SyncServerInfoList virtualRemoteServerInfoList = new SyncServerInfoList();
            virtualRemoteServerInfoList.Load(basicProfile.SitePath, basicProfile.RemoteSiteConnString, basicProfile.LocalSiteConnString);

			if (virtualRemoteServerInfoList.Count == 0)
			{
                // When nothing is stored, the record is explicitly flagged as not local. The
                // branch below relies on the default value of that flag.
                virtualRemoteServerInfo = SyncServerInfo.CreateInstanceForRemoteServer(remoteServerInfo, basicProfile, isMultisiteStaged: false);
			}
			else
			{
				if (ConnStringHelper.AreEqual(virtualRemoteServerInfoList[0].ConnectionInfo, basicProfile.RemoteSiteConnString))
				{
					virtualRemoteServerInfo = virtualRemoteServerInfoList[0];
				}
				else
				{
					virtualRemoteServerInfo = SyncServerInfo.CreateInstanceForRemoteServer(remoteServerInfo, basicProfile);
				}
			}

			// The token is re-resolved against the related rows, so the virtual record carries the
			// same token they do rather than the raw argument.
			relationshipToken = RelationshipTokenFinder.GetPrimaryRelationshipToken(eSyncRelatedServerInfos, relationshipToken);
			virtualRemoteServerInfo.SetRelationshipToken(relationshipToken);
			return virtualRemoteServerInfo;
		}

		/// <summary>
		/// The token is passed by ref so that the caller sees the token resolved from the related
		/// rows and reuses it for the distant rows and the virtual record.
		/// </summary>
		private static List<SyncServerInfo> GetESyncRelatedServerInfos(BasicSyncProfile basicProfile, ref Guid? relationshipToken)
		{
			List<SyncServerInfo> eSyncRelatedServerInfos = ServerInfoRelationshipFinder.GetRelatedRows(
				basicProfile.RequestState.ServerInfo, basicProfile);

			relationshipToken = RelationshipTokenFinder.GetPrimaryRelationshipToken(eSyncRelatedServerInfos, relationshipToken);

			// A null or empty list skips the loop and is returned unchanged.
			if (eSyncRelatedServerInfos != null && eSyncRelatedServerInfos.Count > 0)
			{
				for (int index = 0; index < eSyncRelatedServerInfos.Count; index++)
				{
					eSyncRelatedServerInfos[index].SetRelationshipToken(relationshipToken);

					// If this esync uses computer name to identify target remote server 
					// and remote server name attribute is missing within target row 
					// then add it into the list for future processing.
					SyncServerInfo.EnsureValidityOfRemoteServerUrl(eSyncRelatedServerInfos[index]);
				}
			}

			return eSyncRelatedServerInfos;
		}

		private static void AddDistantlyRelatedServerInfosToList(List<SyncServerInfo> eSyncRelatedServerInfos, ref Guid? relationshipToken,
			BasicSyncProfile basicProfile)
		{
			List<SyncServerInfo> allDistantlyRelatedRows = new List<SyncServerInfo>();

			// Find all distantly related rows from the sync relation.
			DistantlyRelatedRowInfo rowInfo = ServerInfoRelationshipFinder.GetDistantlyRelatedRows(eSyncRelatedServerInfos,
				allDistantlyRelatedRows, basicProfile.RequestState.ServerInfo, basicProfile);

			// If there is no immediately related row with which this eSync should be linked
			// then go ahead and read relationship token from the distantly related rows.
			if (rowInfo == null || !rowInfo.PrimaryRelationshipToken.HasValue || rowInfo.PrimaryRelationshipToken.Value == Guid.Empty)
			{
				// This line also runs when rowInfo is null, so a null rowInfo throws here before
				// the null check below is reached.
				rowInfo.PrimaryRelationshipToken = RelationshipTokenFinder.GetPrimaryRelationshipToken(rowInfo.AllRelatedRows, relationshipToken);
			}

			if (rowInfo != null)
			{
				relationshipToken = rowInfo.PrimaryRelationshipToken;
			}

			// Distant rows are appended to the caller's list in place. Every later step treats
			// them the same way as directly related rows.
			for (int index = 0; index < allDistantlyRelatedRows.Count; index++)
			{
				eSyncRelatedServerInfos.Add(allDistantlyRelatedRows[index]);
			}
		}

		/// <summary>
		/// Gets the remote server info and updates all its syncing partners (including remote) server info.
		/// </summary>
		/// <param name="basicProfile">The basic profile.</param>
		/// <param name="isInitialSync">True if this is the initial sync for the current esync.</param>
		internal static void UpdateAllSitesServerInfo(BasicSyncProfile basicProfile, bool? isInitialSync)
		{
            // Both conditions must hold to skip: the configuration flag is set, and
            // IsScheduledSync is explicitly true. A null IsScheduledSync never skips.
            if (CommonConfig.DisableServerIndexUpdateDuringScheduledESync() && basicProfile.IsScheduledSync != null && basicProfile.IsScheduledSync.Value)
            {
                DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), "Skipping logic as this is a scheduled esync as per configuration.");
                return;
            }

			SyncStatusInfoList.SaveSyncInformation(
						basicProfile, SyncStatusCode.STATUS_GET_REMOTE_SERVER_INFO, basicProfile.RequestState.StatusInfo);

			DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), "........ Executing method ........ ");
			Guid? relationshipToken = null;

			try
			{
				#region Data Sync code

				// For backup-restore runs, the remote database's server indexes are reset before
				// its server info is read, so the info fetched below reflects the reset.
				if (SyncEnumeration.SkipDataSyncChanges)
				{
					DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), "Entering functionality reserved for backup - restore esync.");

					string serverUrl = ServerUrlParser.GetSiteCommServiceUrl(basicProfile.RemoteUrl);
					ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();
					try
					{
						ISiteCommunicationChannel siteCommChannel = channelManager.GetNonStreamedChannel(serverUrl);

						siteCommChannel.ResetDBServerIndexes(basicProfile.RemoteConnectionInfo, basicProfile.RemoteSitePath);
					}
					finally
					{
						channelManager.Close();
					}

					SyncStatusInfoList.SaveSyncInformation(
							basicProfile, SyncStatusCode.STATUS_GOT_REMOTE_SERVER_INFO, basicProfile.RequestState.StatusInfo);
					DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), "Completed executing ResetDBServerIndexes().");
				}
				#endregion

				DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), "Retrieving remote server info.");
				SyncServerInfo remoteServerInfo = GetSyncServerInfo(ServerUrlParser.GetSiteCommServiceUrl(basicProfile.RemoteUrl), basicProfile, true);

				// Only an initial sync may create a new token, and only when the remote has none.
				// Later syncs take the remote's token as-is, which may be null.
				if (isInitialSync.HasValue && isInitialSync.Value)
				{
					if (remoteServerInfo.RelationshipToken.HasValue)
					{
						relationshipToken = remoteServerInfo.RelationshipToken;
					}
					else
					{
						relationshipToken = Guid.NewGuid();
					}
				}
				else
				{
					relationshipToken = remoteServerInfo.RelationshipToken;
				}

				// The file is reloaded so that relationship lookups work on the current on-disk
				// state rather than on records left over from earlier steps.
				basicProfile.RequestState.ServerInfo.Load(basicProfile.SitePath);
				List<SyncServerInfo> eSyncRelatedServerInfos = GetESyncRelatedServerInfos(basicProfile, ref relationshipToken);
				AddDistantlyRelatedServerInfosToList(eSyncRelatedServerInfos, ref relationshipToken, basicProfile);
				DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), "Creating virtual remote server info record.");
                SyncServerInfo virtualRemoteServerInfo = CreateVirtualRemoteServerInfoRecord(basicProfile, remoteServerInfo, relationshipToken, eSyncRelatedServerInfos);

				bool atLeastOneUpdateApplied = UpdateServerDatabases(basicProfile, remoteServerInfo, eSyncRelatedServerInfos, virtualRemoteServerInfo);

				// The local file is written only when at least one database update was applied.
				// Remote files are updated below in every case.
				if (atLeastOneUpdateApplied)
				{
					basicProfile.RequestState.ServerInfo.Save(basicProfile.SitePath);
				}

				// Bring updated server info objects into remote servers serverinfo.xml 
				// Note: Every server generally has one entry within the serverinfo.xml 
				// referring to it's new remote.
				UpdateXMLFileOnRemoteServers(basicProfile, eSyncRelatedServerInfos, virtualRemoteServerInfo);
			}
			catch (Exception ex)
			{
				// The exception is logged with the profile and the flag, then rethrown. The
				// finally block still records the end status.
				ConsoleWriter.WriteLine(ex, new object[] { basicProfile, isInitialSync });
				throw;
			}
			finally
			{
				DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), "........ Finished Executing method ........ ");
				// The end status is saved even after the early-skip return above? No: the return
				// happens before the try, so this status is saved only when the try block is
				// entered.
				SyncStatusInfoList.SaveSyncInformation(
						basicProfile, SyncStatusCode.STATUS_GET_REMOTE_SERVER_INFO_END, basicProfile.RequestState.StatusInfo);
			}
		}

		private static void UpdateXMLFileOnRemoteServers(BasicSyncProfile basicProfile, List<SyncServerInfo> eSyncRelatedServerInfos,
			SyncServerInfo virtualRemoteServerInfo)
		{
			DebugWriter.MarkMethodEntry(SyncStep.serverinfo.ToString());

			// Create the parameter object for remote calls.
			List<SyncServerInfo> remoteCallParameter = CreateRemoteCallParameterList(eSyncRelatedServerInfos, virtualRemoteServerInfo);

			// It is possible that in a multi site multi server scenario 
			// every site has its own target server.
			// So we can not just make a call to UpdateXMLFileOnRemoteServer()
			// only with first target server from the list we have above.
			// We will have to make remote call with all target servers from that list.
			//
			// While making all those calls we will have to distinguish between - 
			// current eSync targeted site (any synchronous call will block whole esync) and 
			// other sites (async requests created for each target servers of each site)
			DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), "Going to UpdateXMLFileOnRemoteServer() synchronously for eSync targeted site.");

			// At most one record, the one matching the remote server name (case-insensitive) and
			// connection, is updated synchronously. Reference identity then keeps it out of the
			// async pass.
			SyncServerInfo esyncTargetServerInfo = null;
			foreach (SyncServerInfo syncServerInfo in eSyncRelatedServerInfos)
			{
				if (string.Compare(basicProfile.RemoteServerName, syncServerInfo.RemoteServerName, true) == 0
					&& ConnStringHelper.AreEqual(basicProfile.RemoteConnectionInfo, syncServerInfo.RemoteConnectionInfo))
				{
				    var updater = new PeerServerXmlFileUpdater();
				    // Note: Following line of code will block whole esync 
				    // until the remote svc url is not receiving these updates to serverinfo.xml
				    updater.UpdateXMLFileOnRemoteServer(basicProfile.RequestId.Value, syncServerInfo, remoteCallParameter);

					esyncTargetServerInfo = syncServerInfo;
					break;
				}
			}

			// Update original server info and virtual target server info (or syncing partners rows).
			DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), "Going to UpdateXMLFileOnRemoteServer() asynchronously for NON eSync targeted sites.");
			foreach (SyncServerInfo serverInfo in eSyncRelatedServerInfos)
			{
				if (!object.ReferenceEquals(esyncTargetServerInfo, serverInfo))
				{
                    var updater = new PeerServerXmlFileUpdater();
                    Action<Guid, SyncServerInfo, List<SyncServerInfo>> remoteMethodCaller = updater.UpdateXMLFileOnRemoteServer;

					// Note: Following method will not block whole esync operation as it calls asynchronously.
					remoteMethodCaller.BeginInvoke(
						basicProfile.RequestId.Value,
						serverInfo,
						remoteCallParameter,
						updater.UpdateXMLFileOnRemoteServerCallback,
						null);
				}
			}
		}

		private static List<SyncServerInfo> CreateRemoteCallParameterList(List<SyncServerInfo> eSyncRelatedServerInfos, SyncServerInfo virtualRemoteServerInfo)
		{
			// Create the parameter object for remote calls.
			List<SyncServerInfo> remoteCallParameter = eSyncRelatedServerInfos.Select(p => p).ToList();

			if (virtualRemoteServerInfo != null)
			{
				remoteCallParameter.Add(virtualRemoteServerInfo);
			}

			return remoteCallParameter;
		}

		private static bool UpdateServerDatabases(BasicSyncProfile basicProfile, SyncServerInfo remoteServerInfo,
			List<SyncServerInfo> eSyncRelatedServerInfos, SyncServerInfo virtualRemoteServerInfo)
		{
			bool atLeastOneUpdateApplied = false;

			// A record with MaxId 0 and ServerNumber 0 is preferred as the local initial record.
			// If none exists, the record matching both the local and remote connection strings is
			// used.
			SyncServerInfo localInitialInfo = eSyncRelatedServerInfos.Where(p => p.MaxId == 0 && p.ServerNumber == 0).FirstOrDefault();
			if (localInitialInfo == null)
			{
                localInitialInfo = eSyncRelatedServerInfos.Where(p => 
					ConnStringHelper.AreEqual(p.RemoteConnectionInfo, basicProfile.RemoteSiteConnString) &&
                    ConnStringHelper.AreEqual(p.ConnectionInfo, basicProfile.LocalSiteConnString)).FirstOrDefault();
			}

			// Check local serverinfo.xml and see if it has an entry for the 
			// server config as per current sync in question.
			// Note: When the current sync process restores (due to some intentional restore) 
			// BOTH the databases - then we are able to do necessary updates here.
			// However, if the restore was intended to apply to only one database
			// then there will be some database which will just have empty row within the XML document.
			// This means that the very next calls on this database will generate folder has changed exception
			// which will be handled appropriately as indicated in the following code.
			if (localInitialInfo != null)
			{
				// The local initial record is handled first and is the only one passed true. All
				// other related records follow with false.
				MaxIndexServerIndexGenerator.HandleServerDatabaseUpdate(remoteServerInfo, localInitialInfo,
					virtualRemoteServerInfo, basicProfile, ref atLeastOneUpdateApplied, true);
			}

			foreach (SyncServerInfo serverInfo in eSyncRelatedServerInfos)
			{
				if (!object.ReferenceEquals(localInitialInfo, serverInfo))
				{
					MaxIndexServerIndexGenerator.HandleServerDatabaseUpdate(remoteServerInfo, serverInfo,
						virtualRemoteServerInfo, basicProfile, ref atLeastOneUpdateApplied, false);
				}
			}

			return atLeastOneUpdateApplied;
		}

		internal static SyncServerInfo GetSyncServerInfo(string getInfoServerUrl, BasicSyncProfile basicProfile, bool forRemoteSite)
		{
			SyncServerInfo value = null;
			ISiteCommunicationChannel client = null;

			Uri uri = new Uri(getInfoServerUrl);
			// Local calls go straight to an in-process service instance and skip the channel and
			// the remote call counter.
			if (EnvironmentHelper.IsLocalServerCall(getInfoServerUrl))
			{
				if (forRemoteSite)
				{
					// Asking for the remote site sends the remote connection string and path with
					// false. Asking for the local site sends the local ones with true. The remote
					// branch below mirrors this.
					value = new SiteCommunicationService().GetServerInfoSecured(ServiceConfiguration.GetHostName(), basicProfile.RemoteSiteConnString, false, basicProfile.SyncDirection, basicProfile.RemoteSitePath);
				}
				else
				{
					value = new SiteCommunicationService().GetServerInfoSecured(ServiceConfiguration.GetHostName(), basicProfile.LocalSiteConnString, true, basicProfile.SyncDirection, basicProfile.SitePath);
				}

				if (value != null)
				{
					// The result is decrypted with this host's name, the same name that was passed
					// in the request.
					value.Decrypt(ServiceConfiguration.GetHostName());
				}
			}
			else
			{
				ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();
				try
				{
					client = channelManager.GetNonStreamedChannel(getInfoServerUrl);
					JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

					// Make sure that we do not make any mistake while sending connection string info.
					// Currently, we will send information as it is available.
					// It is the responsibility of this function of the method itself to properly 
					// send the data as required.
					//
					// Local server's connection string is required to filter entry for remote server which is syncing with it.
					if (forRemoteSite)
					{
						value = client.GetServerInfoSecured(ServiceConfiguration.GetHostName(), basicProfile.RemoteSiteConnString, false, basicProfile.SyncDirection, basicProfile.RemoteSitePath);
					}
					else
					{
						value = client.GetServerInfoSecured(ServiceConfiguration.GetHostName(), basicProfile.LocalSiteConnString, true, basicProfile.SyncDirection, basicProfile.SitePath);
					}

					if (value != null)
					{
						value.Decrypt(ServiceConfiguration.GetHostName());
					}
				}
				finally
				{
					channelManager.Close();
				}
			}
			return value;
		}

		/// <summary>
		/// Creates an entry into target xml file for the current operating server.
		/// </summary>
		/// <param name="basicProfile">The basic profile object.</param>
		/// <param name="getInfoServerUrl">The url of the server from which to fetch the server info.</param>
		/// <param name="forRemoteSite">If true - fetches server info of remote server.</param>
		internal static void CreateNewServerInfoRecord(BasicSyncProfile basicProfile, string getInfoServerUrl, bool forRemoteSite)
		{
			SyncServerInfo remoteInfo = null;
			SyncServerInfo localInfo = null;

			DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), string.Format("Retrieving server info from: {0}", getInfoServerUrl));
			remoteInfo = GetSyncServerInfo(getInfoServerUrl, basicProfile, forRemoteSite);

			// The new record is built from the fetched info with sync marked as not running. It is
			// added to the in-memory list and then the whole list is saved.
			localInfo = SyncServerInfo.CreateInstanceForLocalServer(remoteInfo, basicProfile, isSyncRunning: false);

			basicProfile.RequestState.ServerInfo.Add(localInfo);
			DebugWriter.WriteLine(SyncStep.serverinfo.ToString(), string.Format("Added new server info to XML document.\r\n It is: {0}\r\n", StateExtractor.GetPropertyValues(localInfo, 1000, 1)));
			basicProfile.RequestState.ServerInfo.Save(basicProfile.SitePath);
		}
	}
}
