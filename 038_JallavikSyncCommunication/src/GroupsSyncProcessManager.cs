namespace Jallavik.Sync.Communication
{
    using Jallavik.DbSync.Core;
    using Jallavik.DbSync.Core.Enum;
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Framework;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;

    /// <summary>
    /// This class is a helper class for SyncCommunicationScheduledService and is a centralized place for all
    /// business logic for Groups sync.
    /// </summary>
    public static class GroupsSyncProcessManager
    {
        #region Update Profile

        /// <summary>
        /// Updates the sync details if an error occurs during syncing
        /// </summary>
        /// <param name="profile">A <see cref="BasicSyncProfile"/> instance.</param>
        /// <param name="ex">An <see cref="Exception"/> instance.</param>
        public static void UpdateSyncDetailsInDatabaseOnError(BasicSyncProfile profile, Exception ex)
        {
            // The exception message is stored as the last-run result, with the three flags passed
            // as false.
            LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, ex.Message, false, false, false, profile.SitePath, profile);
        }

        #endregion Update Profile

        #region Sync Activities

        /// <summary>
        /// Ececutes sync activities
        /// </summary>
        /// <param name="profile">A <see cref="BasicSyncProfile"/> instance.</param>
        /// <param name="hasJallavikScope"><see cref="bool"/> check to make if the group sync has to happen based on sync scope selection.</param>
        /// <param name="remoteSiteConfigData">A <see cref="SiteConfigurationData"/> instance which contains the site configuration data.</param>
        /// <param name="siteConfigData">A <see cref="SiteConfigurationData"/> instance which contains the site configuration data.</param>
        public static void ExecuteSyncActivities(List<long> masterGroupIdList, BasicSyncProfile profile, bool? hasJallavikScope, SiteConfigurationData remoteSiteConfigData, SiteConfigurationData siteConfigData)
        {
            // mark that the Groups sync activity is starting
            SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.GroupsBeforeExecuteSyncCommunication, profile.RequestState.StatusInfo, StatusType.Info, "");

            // Group sync runs only when the scope value is true. With false nothing happens after
            // the starting status is saved, and with null .Value throws.
            if (hasJallavikScope.Value)
            {
                try
                {
                    // throw exception if version doesn’t match
                    if (siteConfigData.Version.ToLower() != remoteSiteConfigData.Version.ToLower())
                    {
                        throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + siteConfigData.Version + " and remote version is " + remoteSiteConfigData.Version);
                    }

                    long profileId;
                    // If SyncID does not parse, TryParse leaves profileId at 0, and 0 is what gets
                    // passed on as the profile id.
                    long.TryParse(profile.SyncID, out profileId);
                    OptionalDataSyncRequestParams externalSyncContext = new OptionalDataSyncRequestParams();
                    externalSyncContext.LocalWebUri = profile.WebSitePath;
                    externalSyncContext.RemoteWebUri = profile.RemoteWebSitePath;
                    externalSyncContext.ProfileId = profileId;
                    externalSyncContext.UserId = profile.UserId;
                    externalSyncContext.UserTimeZone = profile.UserTimeZone;
                    externalSyncContext.GroupIds = masterGroupIdList.Select(p => p.ToString()).ToList();

                    StringBuilder output = new StringBuilder();
                    // This builds a comma-separated list. For example, ids 4, 7 and 9 give "4, 7,
                    // 9", and an empty list gives "".
                    for (var i = 0; i < externalSyncContext.GroupIds.Count; i++)
                    {
                        if (i == 0)
                            output.Append(externalSyncContext.GroupIds[i]);
                        else
                            output.Append(", " + externalSyncContext.GroupIds[i]);
                    }

                    DebugWriter.WriteLine(EsyncLogGroup.contentdp, "The group id's being passed are: " + output.ToString());
                    // The same id text that is logged above is saved with the status entry.
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.PassingGroupSelectedIdsToSyncingEngine, profile.RequestState.StatusInfo, StatusType.Complete, output.ToString());

                    CreateDataSyncRequestParameters createDataSyncParamObj = new CreateDataSyncRequestParameters(profile, externalSyncContext);
                    createDataSyncParamObj.SetSiteProperties(siteConfigData, remoteSiteConfigData);
                    // The data sync is limited to the groups provider and to the single
                    // GroupMaster scope.
                    createDataSyncParamObj.DBSyncScopeProvider = SyncScopeProvider.Groups;
                    createDataSyncParamObj.RealDBSyncScopes = new List<SyncDBScope>(){
                        SyncDBScope.GroupMaster
                    };
                    // The local version is taken from siteConfigData, the same object whose
                    // Version was checked above.
                    createDataSyncParamObj.LocalSiteVersion = CmsVersionParser.GetVersion(siteConfigData);

                    var request = DBSyncHelper.CreateDataSyncRequest(createDataSyncParamObj, profile);
                    // RunDataSync is passed the "groups" label. The finished status below is saved
                    // only if this call returns without throwing.
                    DBSyncHelper.RunDataSync(request, profile, "groups");

                    // mark that the Groups sync activity is finished
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.GroupsAfterExecuteSyncCommunication, profile.RequestState.StatusInfo, StatusType.Info, "");
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex, System.Reflection.MethodBase.GetCurrentMethod(), masterGroupIdList, profile, hasJallavikScope, remoteSiteConfigData, siteConfigData);
                    // The innermost exception message is saved, so the root cause is recorded and
                    // not the outer wrapper. The exception is then rethrown unchanged.
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.DBSyncIssue, profile.RequestState.StatusInfo, StatusType.Error, "", ExceptionReader.GetInnerMostError(ex).Message);

                    throw;
                }
            }
        }

        #endregion

        #region Before/After Sync

        /// <summary>
        /// Updates the DB details to before syncing.
        /// </summary>
        /// <param name="profile">A <see cref="BasicSyncProfile"/> instance.</param>
        /// <param name="siteDbCommonData">A <see cref="ISiteDBCommonData"/> instance.</param>
        public static void UpdateSyncDetailsInDatabaseBeforeSyncRun(BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData)
        {
            // The siteDbCommonData parameter is accepted but not passed on.
            LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, profile.SitePath, profile);
        }

        /// <summary>
        /// Updates the DB details to after syncing.
        /// </summary>
        /// <param name="profile">A <see cref="BasicSyncProfile"/> instance.</param>
        /// <param name="entitySyncStatusIds">A <see cref="EntitySyncStatusIds"/> instance.</param>
        /// <param name="siteDbCommonData">A <see cref="ISiteDBCommonData"/> instance.</param>
        public static void UpdateSyncDetailsInDatabaseAfterSyncRun(BasicSyncProfile profile, EntitySyncStatusIds entitySyncStatusIds, ISiteDBCommonData siteDbCommonData)
        {
            // An empty message is stored as the last-run result, with the three flags passed as
            // false. The entitySyncStatusIds are not passed on.
            LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, "", false, false, false, profile.SitePath, profile);
        }

        #endregion Before/After Sync
    }
}
