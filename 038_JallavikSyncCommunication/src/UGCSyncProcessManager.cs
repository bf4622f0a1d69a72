/*
 * Static helpers that record a profile's sync status and run a user-generated-content database
 * sync between a local and a remote site. ExecuteSyncActivities saves an in-progress status and
 * checks that both sites report the same version. It then builds the request parameters, runs the
 * data sync, and saves a completed status. On any failure it saves a failed status and rethrows.
 * The three Update methods write last-run results to the sync profile through
 * LastSyncRunResultsUpdateHandler, differing only in the message text and flags they pass.
 */
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;
using System;
using System.Collections.Generic;

namespace Jallavik.Sync.Communication
{
	/// <summary>
	/// Stateless; every method works only on the profile and configuration objects it receives.
	/// </summary>
	public static class UGCSyncProcessManager
	{
		//------------------------------------------------------------
		public static void UpdateSyncDetailsInDatabaseOnError(BasicSyncProfile profile, Exception ex)
		{
			// Passes the exception's own message as the result text, with the same three false
			// flags used after a run.
			LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString
				, ex.Message
				, false,false,false, profile.SitePath, profile);
		}

		//------------------------------------------------------------
		public static void ExecuteSyncActivities(BasicSyncProfile profile, bool? hasJallavikScope
			, SiteConfigurationData remoteSiteConfigData, SiteConfigurationData siteConfigData)
		{
			SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.UGCSyncInProgress,
					profile.RequestState.StatusInfo, StatusType.Info, "", "");

			// Throws InvalidOperationException when hasJallavikScope is null; when it is false,
			// only the in-progress status is saved and no sync runs.
			if (hasJallavikScope.Value)
			{
				try
				{
					//perform beginning of UGSync operations here.
					#region version check
					if (siteConfigData.Version.ToLower() != remoteSiteConfigData.Version.ToLower())
					{
						// The comparison ignores case, so "8.1A" and "8.1a" match; a mismatch is
						// thrown into the catch below, which records a failed status and rethrows.
						throw new SyncedSiteVersionMismatchException(
							"Version mismatch between local and remote sites, local version is " + siteConfigData.Version + " and remote version is " + remoteSiteConfigData.Version);
					}
					#endregion

					#region perform Micro DB sync operations

					#region setup the request parameters
					long profileId = 0;
					// If SyncID is null or not numeric, TryParse leaves profileId at 0 rather than
					// throwing.
					long.TryParse(profile.SyncID, out profileId);
					OptionalDataSyncRequestParams optionalDarams = new OptionalDataSyncRequestParams()
					{
						LocalWebUri = profile.WebSitePath,
						RemoteWebUri = profile.RemoteWebSitePath,
						ProfileId = profileId,
						UserId = profile.UserId,
						UserTimeZone = profile.UserTimeZone
					};

					Jallavik.DbSync.Core.CreateDataSyncRequestParameters dataSyncRequestProperties =
						new Jallavik.DbSync.Core.CreateDataSyncRequestParameters(profile, optionalDarams);
					dataSyncRequestProperties.SetSiteProperties(siteConfigData, remoteSiteConfigData);
					// The scope provider and the single UserGeneratedContent scope limit this
					// request to user-generated content.
					dataSyncRequestProperties.DBSyncScopeProvider = SyncScopeProvider.UGCVersion811;
					dataSyncRequestProperties.RealDBSyncScopes = new List<SyncDBScope>() { SyncDBScope.UserGeneratedContent };
					dataSyncRequestProperties.LocalSiteVersion = CmsVersionParser.GetVersion(siteConfigData);

					DataSyncRequest dataSyncRequest = DBSyncHelper.CreateDataSyncRequest(dataSyncRequestProperties
						, profile);
					#endregion

					DBSyncHelper.RunDataSync(dataSyncRequest, profile, "ugc");

					SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.UGCSyncCompleted,
						profile.RequestState.StatusInfo, StatusType.Info, "", "");

					#endregion
				}
				catch (Exception ex)
				{
					ConsoleWriter.WriteLine(ex);
					// Stores the innermost exception's message as the error detail; the bare throw
					// then rethrows the exception with its original stack trace.
					SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.LastSyncRunFailed,
						profile.RequestState.StatusInfo, StatusType.Error, "", Sync.Framework.ExceptionReader.GetInnerMostError(ex).Message);
					throw;
				}
			}
		}

		/// <summary>
		/// This Method Updates last sync run Results in SyncProfile
		/// </summary>
		//------------------------------------------------------------
		public static void UpdateSyncDetailsInDatabaseBeforeSyncRun(BasicSyncProfile profile,
			ISiteDBCommonData siteDbCommonData)
		{
			// Unlike the other two update methods, this overload passes no message text or flags.
			LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, profile.SitePath, profile);
		}

		/// <summary>
		/// This Method Updates last sync run Results in SyncProfile
		/// </summary>
		//------------------------------------------------------------
		public static void UpdateSyncDetailsInDatabaseAfterSyncRun(BasicSyncProfile profile, EntitySyncStatusIds entitySyncStatusIds, ISiteDBCommonData siteDbCommonData)
		{
			// An empty message string marks a run that ended without an error.
			LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString
				, "", false, false, false, profile.SitePath, profile);
		}
	}
}
