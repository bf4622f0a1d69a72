using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.Sync.Communication.ContentServiceReference;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.Sync.SyncServices;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.Sync.Communication
{
	/// <summary>
	/// Helper class: Handler of the LaastSyncRunResults.
	/// To reduce external sound in the main E-Sync Service class,
	/// All related code has been moved to this class.
	/// </summary>
	internal static class LastSyncRunResultsUpdateHandler
	{
		/// <summary>
		/// Update the last Sync run status in database.
		/// </summary>
		/// <param name="syncId">The sync profile id.</param>
		/// <param name="connectionInfo">The connection string.</param>
		/// <param name="sitePath">The Cms site path.</param>
		/// <param name="parameters">The input sync parameters.</param>
		internal static void UpdateSyncProfileInDB(string syncId, string connectionInfo, string sitePath, ISyncProfile parameters)
		{
			DebugWriter.MarkMethodEntry("esync", 4);

			if (parameters.PreviewMode)
			{
				DebugWriter.WriteLine("esync", "Skipping UpdateSyncProfileInDB() because this is just a preview sync.");
				return;
			}

			try
			{
				var sites = SiteDBCommonData.GetInstance().SiteDbConfigList;
				ServiceSpecificConfigData configData = SiteDBCommonData.GetInstance().SiteDbConfigList.GetSiteDBSettingsForConnection(sites, connectionInfo, sitePath);
				DatabaseProviderFactory providerFactory = new DatabaseProviderFactory();
				Database cmsDb = providerFactory.Create(configData.Database);

				DbCommand updateSchduleRun = cmsDb.GetStoredProcCommand("cms_updateschedulerun");
				cmsDb.AddInParameter(updateSchduleRun, "scheduleid", DbType.Int64, (long.Parse(syncId)));
				cmsDb.AddInParameter(updateSchduleRun, "lastruntime", DbType.DateTime, DateTime.UtcNow);
                cmsDb.AddInParameter(updateSchduleRun, "lastrunresult", DbType.String, "");//Reset this.
				cmsDb.AddInParameter(updateSchduleRun, "isfullsync", DbType.Boolean, true);
                // Older CMS versions use a stored procedure without this parameter, so it is only added for other versions.
                if (configData.Version.Trim() != "7.6.6.47sp2"
                    && configData.Version.Trim() != "7.6.6.47sp1"
                    && configData.Version.Trim() != "7.6.6.47"
                    && configData.Version.Trim() != "7.6.5.28"
                    && configData.Version.Trim().ToLower() != "7.6.5.28sp1"
                    && configData.Version.Trim().ToLower() != "7.6.5.28sp2"
                    && configData.Version.Trim().ToLower() != "7.6.5.28sp3")
                {
                    cmsDb.AddInParameter(updateSchduleRun, "scheduledesc", DbType.String, "running");
                }
                cmsDb.ExecuteNonQuery(updateSchduleRun);
				DebugWriter.WriteLine("schedule", "Executed cms_updateschedulerun");
			}
			catch
			{
				JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
				throw;
			}
		}

		/// <summary>
		/// Update Profile stuff in DB
		/// </summary>
		/// <param name="syncId">The Id for the current sync job.</param>
		/// <param name="connectionInfo">The connection string for the DB.</param>
		/// <param name="errorString">The error string that is to be written.</param>
		/// <param name="isInitialSync">Whether the sync is an intial sync or not.</param>
		/// <param name="isDatabaseSync">Whether the sync is an database sync or not.</param>
		/// <param name="writeToDb">Whether to write if it is database sync.</param>
		/// <param name="sitePath">The physical path to the site.</param>
		/// <param name="syncParams">The sync profile parameters.</param>
		internal static void UpdateSyncProfileInDB(
			string syncId, string connectionInfo, string errorString,
			bool? isInitialSync, bool isDatabaseSync, bool writeToDb, string sitePath,
			BasicSyncProfile syncParams)
		{
			if (syncParams.PreviewMode)
			{
				DebugWriter.WriteLine("esync", "Skipping UpdateSyncProfileInDB() because this is just a preview sync.");
				return;
			}

			DebugWriter.WriteLine("esync", "Executing UpdateLastSyncRunResultsInDB() method.");

			try
			{
				//Read the cms db sync configuration.
                var sites = SiteDBCommonData.GetInstance().SiteDbConfigList;
                ServiceSpecificConfigData configData = SiteDBCommonData.GetInstance().SiteDbConfigList.GetSiteDBSettingsForConnection(sites, connectionInfo, sitePath);
                DatabaseProviderFactory providerFactory = new DatabaseProviderFactory();
                Database cmsDb = providerFactory.Create(configData.Database);

                DbCommand updateSchduleRun = cmsDb.GetStoredProcCommand("cms_updateschedulerun");
                cmsDb.AddInParameter(updateSchduleRun, "scheduleid", DbType.Int64, (long.Parse(syncId)));
                cmsDb.AddInParameter(updateSchduleRun, "lastruntime", DbType.DateTime, DateTime.UtcNow);
                cmsDb.AddInParameter(updateSchduleRun, "lastrunresult", DbType.String, errorString);
                cmsDb.AddInParameter(updateSchduleRun, "isfullsync", DbType.Boolean, writeToDb);
                cmsDb.ExecuteNonQuery(updateSchduleRun);
                DebugWriter.WriteLine("esync", "Executed cms_updateschedulerun.");

				//For intial syncs invoke the SP - makeprofile_fromrel:
				if (isInitialSync != null && (bool)isInitialSync)
				{
					if (isDatabaseSync && errorString == "")
					{
						DebugWriter.WriteLine("esync", "Executing logic for initial sync.");

                        cmsDb = providerFactory.Create(configData.Database);
                        var makeProfileStoredProc = cmsDb.GetStoredProcCommand("makeprofile_fromrel");
                        cmsDb.AddInParameter(makeProfileStoredProc, "inparentsyncId", DbType.Int64, (long.Parse(syncId)));
                        cmsDb.ExecuteNonQuery(makeProfileStoredProc);
						DebugWriter.WriteLine("esync", "Executed makeprofile_fromrel.");

						//Format the source url:
						var sourceUrl = syncParams.RemoteUrl;
						sourceUrl = sourceUrl.Replace("Jallavik.DbSync.Service/DataSyncService.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");
						sourceUrl = sourceUrl.Replace("Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");
						sourceUrl = sourceUrl.Replace("Jallavik.Sync.Communication/SyncLoadBalanceService2.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");
						sourceUrl = sourceUrl.Replace("FileSyncService2.svc", "SiteCommunicationService2.svc");

						//Now reset it for the remote if it is a initial sync.
						UpdateSyncProfileInDB(syncParams.RemoteSiteConnString, errorString, syncParams.RemoteSitePath,
							syncParams.RemoteScheduleId, sourceUrl, syncParams.RemoteServerName, syncParams);
					}
				}
			}
			catch
			{
				JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
				throw;
			}
		}

		/// <summary>
		/// Update Profile stuff in DB
		/// </summary>
		/// <param name="connectionInfo">The connection string for the DB.</param>
		/// <param name="errorString">The error string that is to be written.</param>
		/// <param name="sitePath">The site path.</param>
		/// <param name="scheduleId">The schedule Id.</param>
		/// <param name="remoteUrl">The source url to invoke it against. We could use the same remote or local url from the scheduling process as well.</param>
		/// <param name="siteAddress">The name of the site to get connect strings with. :)</param>
		/// <param name="parameters">The basic sync profile.</param>
		internal static void UpdateSyncProfileInDB(string connectionInfo, string errorString, string sitePath, long scheduleId, string remoteUrl, string siteAddress, ISyncProfile parameters)
		{
			if (parameters.PreviewMode)
			{
				DebugWriter.WriteLine("esync", "Skipping UpdateSyncProfileInDB() because this is just a preview sync.");
				return;
			}

			DebugWriter.WriteLine("esync", "Executing UpdateLastSyncRunResultsInDB() method.");
			SiteCommunicationServiceReference.ISiteCommunicationChannel remoteContentSvcProxy = null;

			try
			{
				if (EnvironmentHelper.IsLocalServerCall(remoteUrl))
				{
					var syncService2 = new SiteCommunicationService();
					syncService2.UpdateLastSyncRunResultsInDB(connectionInfo, errorString, sitePath, scheduleId);
				}
				else
				{
					ChannelManager<SiteCommunicationServiceReference.ISiteCommunicationChannel> siteCommChannel = new ChannelManager<SiteCommunicationServiceReference.ISiteCommunicationChannel>();

					try
					{
						remoteContentSvcProxy = siteCommChannel.GetNonStreamedChannel(remoteUrl);
						JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
						remoteContentSvcProxy.UpdateLastSyncRunResultsInDB(connectionInfo, errorString, sitePath, scheduleId);
					}
					finally
					{
						siteCommChannel.Close();
					}
				}
			}
			catch
			{
				JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
				throw;
			}
		}

        /// <summary>
        /// Updates the package entity sync status entity record in the database.
        /// </summary>
        /// <param name="profile">A valid profile to use for performing database queries.</param>
        /// <param name="siteDbCommonData">A valid interface instance of ISiteDBCommonData that holds CMS site DB configuration data.</param>
        /// <returns></returns>
        internal static EntitySyncStatusIds UpdateEntitySyncStatusInDBBeforeSyncRun(BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData)
        {
            EntitySyncStatusIds returnData = new EntitySyncStatusIds();

            if (profile.PreviewMode)
            {
                DebugWriter.WriteLine("esync", "Skipping UpdateEntitySyncStatusInDBBeforeSyncRun() because this is just a preview sync.");
                return returnData;
            }

            // Create entity sync status records in local site and remote sites ...

            #region Local site descriptor
            string localConnStringName = null;

            if (ConnStringHelper.GetConnStringName(siteDbCommonData, profile.ConnectionInfo, profile.SitePath, out localConnStringName))
            {
                NonQueryParameter<InsertOrUpdatePackageEntitySyncStatusParameter> localPackageEntitySyncStatusInput = new NonQueryParameter<InsertOrUpdatePackageEntitySyncStatusParameter>();
                localPackageEntitySyncStatusInput.DataSourceEntity = new InsertOrUpdatePackageEntitySyncStatusParameter();
                localPackageEntitySyncStatusInput.DataSourceEntity.EntitySyncStatus = Jallavik.FileSync.Common.Packages.EntitySyncStatusCode.RunInProgress;
                localPackageEntitySyncStatusInput.DataSourceEntity.EntityTypeId = Jallavik.FileSync.Common.Packages.EntityType.OutgoingSync;
                localPackageEntitySyncStatusInput.DataSourceEntity.ProfileId = profile.ProfileId;
                localPackageEntitySyncStatusInput.ConnectionStringName = localConnStringName;
                localPackageEntitySyncStatusInput.OperationValue = NonQueryOperation.InsertOrUpdate;

                var localEntitySyncStatusDbUpdateResult = new InsertOrUpdatePackageEntitySyncStatusHandler().Execute(localPackageEntitySyncStatusInput);

                if (localEntitySyncStatusDbUpdateResult.IsSuccessful() && localEntitySyncStatusDbUpdateResult.ExecutionResults != null && localEntitySyncStatusDbUpdateResult.ExecutionResults.Count > 0)
                {
                    returnData.LocalEntitySyncStatusId = localEntitySyncStatusDbUpdateResult.ExecutionResults[0].EntitySyncStatusId;
                }
            }
            #endregion

            #region Remote site descriptor
            byte[] serviceResponse = null;
            object[] serviceParameters = {
                                            profile.RemoteScheduleId,
                                            profile.RemoteConnectionInfo,
                                            profile.RemoteSitePath
                                         };
            // Our thinking is that paired instances collaborate via their dedicated Site Comm Services.
            string remoteServiceUrl = ServerUrlParser.GetSiteCommServiceUrl(profile.RemoteUrl);

            DebugWriter.WriteLine("contentdp", string.Format("Executing UpdateEntitySyncStatusInDBBeforeSyncRun() on URL: {0}", remoteServiceUrl));

            if (EnvironmentHelper.IsLocalServerCall(remoteServiceUrl))
            {
                serviceResponse = new SiteCommunicationService().ExecuteActionOnPeerService("UpdateEntitySyncStatusInDBBeforeSyncRun", BinaryObjectSerializer<object>.Serialize(serviceParameters));
            }
            else
            {
                ChannelManager<SiteCommunicationServiceReference.ISiteCommunicationChannel> channelManager = new ChannelManager<SiteCommunicationServiceReference.ISiteCommunicationChannel>();

                try
                {
                    var remoteContentSvcProxy = channelManager.GetNonStreamedChannel(remoteServiceUrl);
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    serviceResponse = remoteContentSvcProxy.ExecuteActionOnPeerService("UpdateEntitySyncStatusInDBBeforeSyncRun", BinaryObjectSerializer<object>.Serialize(serviceParameters));
                }
                finally
                {
                    channelManager.Close();
                }
            }

            if (serviceResponse != null)
            {
                 var remoteIds = BinaryObjectSerializer<EntitySyncStatusIds>.Deserialize(serviceResponse);

                if (remoteIds != null)
                {
                    returnData.RemoteEntitySyncStatusId = remoteIds.RemoteEntitySyncStatusId;
                }
            }
            #endregion

            return returnData;
        }

        /// <summary>
        /// Updates a prior created package entity sync status entity record in the database after successful completion of profile run job.
        /// </summary>
        /// <param name="profile">A valid profile to use for performing database queries.</param>
        /// <param name="entitySyncStatusIds">A valid EntitySyncStatusIds entity that defines all entity sync status entries to verify and update.</param>
        /// <param name="siteDbCommonData">A valid interface instance of ISiteDBCommonData that holds CMS site DB configuration data.</param>
        internal static void UpdateEntitySyncStatusInDBAfterSyncRun(BasicSyncProfile profile, EntitySyncStatusIds entitySyncStatusIds, ISiteDBCommonData siteDbCommonData)
        {
            if (profile.PreviewMode)
            {
                DebugWriter.WriteLine("esync", "Skipping UpdateEntitySyncStatusInDBAfterSyncRun() because this is just a preview sync.");
                return;
            }

            if (entitySyncStatusIds != null)
            {
                #region Local site descriptor
                if (entitySyncStatusIds.LocalEntitySyncStatusId != null)
                {
                    string localConnStringName = null;

                    if (ConnStringHelper.GetConnStringName(siteDbCommonData, profile.ConnectionInfo, profile.SitePath, out localConnStringName))
                    {
                        NonQueryParameter<InsertOrUpdatePackageEntitySyncStatusParameter> localPackageEntitySyncStatusInput = new NonQueryParameter<InsertOrUpdatePackageEntitySyncStatusParameter>();
                        localPackageEntitySyncStatusInput.DataSourceEntity = new InsertOrUpdatePackageEntitySyncStatusParameter();
                        localPackageEntitySyncStatusInput.DataSourceEntity.EntitySyncStatus = Jallavik.FileSync.Common.Packages.EntitySyncStatusCode.RunCompleted;
                        localPackageEntitySyncStatusInput.DataSourceEntity.EntityTypeId = Jallavik.FileSync.Common.Packages.EntityType.OutgoingSync;
                        localPackageEntitySyncStatusInput.DataSourceEntity.ProfileId = profile.ProfileId;
                        localPackageEntitySyncStatusInput.DataSourceEntity.EntityLastSyncDate = DateTime.UtcNow;
                        localPackageEntitySyncStatusInput.DataSourceEntity.EntitySyncStatusId = entitySyncStatusIds.LocalEntitySyncStatusId;
                        localPackageEntitySyncStatusInput.ConnectionStringName = localConnStringName;
                        localPackageEntitySyncStatusInput.OperationValue = NonQueryOperation.InsertOrUpdate;

                        var localEntitySyncStatusDbUpdateResult = new InsertOrUpdatePackageEntitySyncStatusHandler().Execute(localPackageEntitySyncStatusInput);
                    }
                }
                #endregion

                #region Remote site descriptor
                if (entitySyncStatusIds.RemoteEntitySyncStatusId != null)
                {
                    object[] serviceParameters = {
                                            profile.RemoteScheduleId,
                                            entitySyncStatusIds.RemoteEntitySyncStatusId.Value,
                                            profile.RemoteConnectionInfo,
                                            profile.RemoteSitePath
                                         };
                    // Our thinking is that paired instances collaborate via their dedicated Site Comm Services.
                    string remoteServiceUrl = ServerUrlParser.GetSiteCommServiceUrl(profile.RemoteUrl);

                    DebugWriter.WriteLine("contentdp", string.Format("Executing UpdateEntitySyncStatusInDBAfterSyncRun() on URL: {0}", remoteServiceUrl));

                    if (EnvironmentHelper.IsLocalServerCall(remoteServiceUrl))
                    {
                        new SiteCommunicationService().ExecuteActionOnPeerService("UpdateEntitySyncStatusInDBAfterSyncRun", BinaryObjectSerializer<object>.Serialize(serviceParameters));
                    }
                    else
                    {
                        ChannelManager<SiteCommunicationServiceReference.ISiteCommunicationChannel> channelManager = new ChannelManager<SiteCommunicationServiceReference.ISiteCommunicationChannel>();

                        try
                        {
                            var remoteContentSvcProxy = channelManager.GetNonStreamedChannel(remoteServiceUrl);
                            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                            remoteContentSvcProxy.ExecuteActionOnPeerService("UpdateEntitySyncStatusInDBAfterSyncRun", BinaryObjectSerializer<object>.Serialize(serviceParameters));
                        }
                        finally
                        {
                            channelManager.Close();
                        }
                    }
                }
                #endregion
            }
        }
    }
}
