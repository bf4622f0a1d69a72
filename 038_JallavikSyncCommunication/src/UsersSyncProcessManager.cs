/*
 * Runs a data sync limited to the users scope for one sync profile and records its progress.
 * ExecuteSyncActivities saves status entries to SyncStatusInfoList at the start, after the user id
 * list is built, and either at the end or on error. The three Update methods write the profile's
 * last-run results to the database through LastSyncRunResultsUpdateHandler. The class holds no
 * state, so all data reaches it through the profile and the other arguments.
 */
#region

using Jallavik.DbSync.Core;
using Core = Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;
using Jallavik.Sync.SyncServices;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

#endregion

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// All the functions concerning user syncs will be handled in this class.
    /// </summary>
    public static class UsersSyncProcessManager
    {
        #region public member function definitions

        /// <summary>
        /// Passes the outer exception's message with three false flags; ExecuteSyncActivities
        /// instead stores the innermost error's message.
        /// </summary>
        public static void UpdateSyncDetailsInDatabaseOnError(BasicSyncProfile profile, Exception ex)
        {
            LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, ex.Message, false,
                                                                  false, false, profile.SitePath, profile);
        }

        /// <summary>
        /// Runs the data sync of the given users.
        /// </summary>
        /// <param name="profile"></param>
        public static void ExecuteSyncActivities(List<long> masterUserIdList, BasicSyncProfile profile, bool? hasJallavikScope, SiteConfigurationData remoteSiteConfigData, 
                                                 SiteConfigurationData siteConfigData)
        {
            #region Data Sync

            // This is saved before the scope check, so BeginSyncRun is recorded even when the sync
            // is skipped or hasJallavikScope is null.
            SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.BeginSyncRun, 
                profile.RequestState.StatusInfo, StatusType.INFO, string.Empty, string.Empty);

                // hasJallavikScope must have a value here: a null throws InvalidOperationException
                // before the try block, so that error is not recorded as a sync status. A false
                // value skips the data sync, and then no EndSyncRun status is saved.
                if (hasJallavikScope.Value)
                {
                    try
                    {
                        // Versions are compared case-insensitively through ToLower, so "9.1A" and
                        // "9.1a" match. A null Version on either side throws
                        // NullReferenceException here, inside the try, so it is logged as a
                        // general error and rethrown.
                        if(siteConfigData.Version.ToLower() != remoteSiteConfigData.Version.ToLower())
                        {
                             // The exception is thrown inside the try, so it goes through the
                             // catch below: it is saved as SyncEntityRunGeneralError and then
                             // rethrown to the caller.
                             throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + siteConfigData.Version
                                + " and remote version is " + remoteSiteConfigData.Version );
                        }                           
                        long syncProfileId = 0;
                        // The TryParse result is ignored, so a non-numeric or empty SyncID such as
                        // "abc" leaves ProfileId at 0.
                        long.TryParse(profile.SyncID, out syncProfileId);
                        var optionalDataParameters = new OptionalDataSyncRequestParams
                                                         {
                                                             LocalWebUri = profile.WebSitePath,
                                                             RemoteWebUri = profile.RemoteWebSitePath,
                                                             ProfileId = syncProfileId,
                                                             UserId = profile.UserId,
                                                             UserTimeZone =  profile.UserTimeZone

                                                         };

                        // The ids are converted to strings in list order, and any duplicates are
                        // kept.
                        optionalDataParameters.UserIds = masterUserIdList.Select(p=> p.ToString()).ToList();

                        StringBuilder userIdList = new StringBuilder();

                        // Builds comma-separated text: ids [5, 12, 40] give "5, 12, 40", and an
                        // empty list gives an empty string.
                        for(int cntr = 0; cntr < optionalDataParameters.UserIds.Count; cntr++)
                        {
                            if(cntr == 0)
                            {
                                userIdList.Append((optionalDataParameters.UserIds[cntr]));
                            }
                            else
                            {
                                userIdList.Append(", " + optionalDataParameters.UserIds[cntr]);

                            }                                    
                        }

                        DebugWriter.WriteLine(DebugTopic.DataProvider, "The user id's being passed are: " + userIdList.ToString());

                        // The id text goes in the fourth argument, which the begin and end entries
                        // leave as string.Empty. It is recorded under the
                        // DeltaFileFromServerFinish code.
                        SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.DeltaFileFromServerFinish, 
                        profile.RequestState.StatusInfo, StatusType.INFO,
                        userIdList.ToString(), string.Empty);

                        var createDataSyncParams = new CreateDataSyncRequestParameters(profile, optionalDataParameters);
                        createDataSyncParams.SetSiteProperties(siteConfigData, remoteSiteConfigData);
                        // Selecting the user sync provider and only the Users scope limits this
                        // request to user data.
                        createDataSyncParams.DBSyncScopeProvider = Core.Enum.SyncScopeProvider.UserSyncProvider;
                        createDataSyncParams.RealDBSyncScopes = new List<SyncDBScope>
                                                                    {
                                                                        SyncDBScope.Users
                                                                    };
                        // The local version is parsed from siteConfigData here, separately from
                        // the SetSiteProperties call above.
                        createDataSyncParams.LocalSiteVersion = CmsVersionParser.GetVersion(siteConfigData);

                        // The request is built from the parameters and the profile, and then run.
                        // EndSyncRun below is saved only if RunDataSync returns without throwing.
                        DataSyncRequest dataSyncRequest = DBSyncHelper.CreateDataSyncRequest(createDataSyncParams, profile);
                        DBSyncHelper.RunDataSync(dataSyncRequest, profile, "users");

                        SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.EndSyncRun,
                                                               profile.RequestState.StatusInfo, StatusType.INFO,
                                                               string.Empty, string.Empty);
                    }
                    catch (Exception ex)
                    {
                        // The full exception goes to the console, while the saved status gets only
                        // the innermost error's message.
                        ConsoleWriter.WriteLine(ex);

                        SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SyncEntityRunGeneralError,
                                                                         profile.RequestState.StatusInfo, StatusType.ERROR,
                                                                   string.Empty,
                                                                   ExceptionReader.GetInnerMostError(ex).Message);
                        // A bare throw keeps the original stack trace, so the caller has to handle
                        // the failure after the error status has been saved.
                        throw;
                    }
                }

            #endregion
        }

        #endregion

        #region update sync status in database

        public static void UpdateSyncDetailsInDatabaseBeforeSyncRun(BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData)
        {
          
                // Uses the UpdateSyncProfileInDB overload that takes no message or flags, only the
                // sync id, connection string, site path and profile.
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, profile.SitePath, profile);
           
        }

        public static void UpdateSyncDetailsInDatabaseAfterSyncRun(BasicSyncProfile profile, EntitySyncStatusIds entitySyncStatusIds, ISiteDBCommonData siteDbCommonData)
        {
           
                // Passes an empty message with the same three false flags as the error update, so
                // the two calls differ only in the message.
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, "", false,
                                                                          false, false, profile.SitePath, profile);
           
        }

        #endregion
    }
}
