/*
 * Syncs package definitions in a single step. ExecuteSyncActions records a started status and,
 * when the Jallavik scope flag is set, checks that both sites report the same version and collects
 * the package IDs from the envelope's criteria. It then logs those IDs and builds and runs a
 * database sync request limited to the package-definition scope. Unlike the menu and taxonomy
 * handlers, it resolves no connection string and does not modify the sync profile. Failures are
 * saved as an error status and rethrown, and the database-detail hooks are empty.
 */
namespace Jallavik.Sync.Communication
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using Jallavik.Cms.Contracts;
    using Jallavik.DbSync.Core;
    using Jallavik.DbSync.Core.Enum;
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Framework;

    [Serializable]
    public class PackagedPackageDefinitionSyncHandler : BasePackagedEntitySyncHandler
    {
        /// <summary>
        /// Empty: the error status is saved in the catch inside ExecuteSyncActions instead.
        /// </summary>
        protected override void UpdateSyncDetailsInDatabaseOnError(Exception ex)
        {
        }

        protected override void ExecuteSyncActions()
        {
            // The started status is saved even when the flag is false and nothing else happens.
            SyncStatusInfoList.SaveSyncInformation(this.Envelope.SyncProfile, SyncStatusCode.SyncStarted, _envelope.SyncProfile.RequestState.StatusInfo, StatusType.Update);
            // Value throws InvalidOperationException if the inherited flag is null, so it must be
            // set before this runs.
            if (this._hasJallavikScope.Value)
            {
                try
                {
                    // The compare ignores case; a mismatch is thrown inside the try, so it is
                    // logged and stored as an error status before it propagates.
                    if (this._siteConfigData.Version.ToLower() != this._remoteSiteConfigData.Version.ToLower())
                    {
                        throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + this._siteConfigData.Version + " and remote version is " + this._remoteSiteConfigData.Version);
                    }

                    long profileId = 0;
                    // profileId stays 0 when SyncID is not a valid long, for example "abc" gives 0
                    // and "7" gives 7.
                    long.TryParse(this.Envelope.SyncProfile.SyncID, out profileId);

                    // Create OptionalDataSyncRequestParams for converting the package id to a string
                    OptionalDataSyncRequestParams optionalDataSyncRequestParameters = new OptionalDataSyncRequestParams();
                    // Null entries are skipped, so IDs [5, null, 8] become ["5", "8"].
                    optionalDataSyncRequestParameters.PackageIds = (from p in Envelope.PackageCriteria.SyncedPackageDefnCriteria.PackageIds
                                            where p.HasValue
                                            select p.ToString()).ToList();

                    // Logging package Ids
                    StringBuilder packageids = new StringBuilder();
                    // The IDs are comma-joined for the debug log and the status record, so the
                    // example above gives "5, 8"; an empty list gives an empty string.
                    for (int i = 0; i < optionalDataSyncRequestParameters.PackageIds.Count; i++)
                    {
                        if (i == 0)
                        {
                            packageids.Append(optionalDataSyncRequestParameters.PackageIds[i]);
                        }
                        else
                        {
                            packageids.Append(", " + optionalDataSyncRequestParameters.PackageIds[i]);
                        }
                    }

                    DebugWriter.WriteLine("contentdp", "The package id's being passed are: " + packageids.ToString());
                    SyncStatusInfoList.SaveSyncInformation(Envelope.SyncProfile, SyncStatusCode.GenericStatus, this.Envelope.SyncProfile.RequestState.StatusInfo, StatusType.Success, packageids.ToString(), "");

                    // Create DataSyncRequest for package definitions
                    optionalDataSyncRequestParameters.LocalWebUri = Envelope.SyncProfile.WebSitePath;
                    optionalDataSyncRequestParameters.RemoteWebUri = Envelope.SyncProfile.RemoteWebSitePath;
                    optionalDataSyncRequestParameters.ProfileId = profileId;
                    optionalDataSyncRequestParameters.UserId = Envelope.SyncProfile.UserId;
                    optionalDataSyncRequestParameters.UserTimeZone = Envelope.SyncProfile.UserTimeZone;
                    CreateDataSyncRequestParameters createDataSyncRequestParameters = new CreateDataSyncRequestParameters(this.Envelope.SyncProfile, optionalDataSyncRequestParameters);
                    createDataSyncRequestParameters.SetSiteProperties(this._siteConfigData, this._remoteSiteConfigData);
                    // Both scope settings name only the package-definition scope, so the request
                    // carries no other database scope.
                    createDataSyncRequestParameters.DBSyncScopeProvider = SyncScopeProvider.PackageDefinitionOnlyDBScope;
                    createDataSyncRequestParameters.RealDBSyncScopes = new List<SyncDBScope>();
                    createDataSyncRequestParameters.RealDBSyncScopes.Add(SyncDBScope.PackageDefinitionDBScope);
                    createDataSyncRequestParameters.LocalSiteVersion = CmsVersionParser.GetVersion(this._siteConfigData);
                    DataSyncRequest request = DBSyncHelper.CreateDataSyncRequest(createDataSyncRequestParameters, this.Envelope.SyncProfile);
                    DBSyncHelper.RunDataSync(request, this.Envelope.SyncProfile, "packagedefn");
                }
                catch (Exception exception)
                {
                    ConsoleWriter.WriteLine(exception);
                    SyncStatusInfoList.SaveSyncInformation(this.Envelope.SyncProfile, SyncStatusCode.GenericError, this._envelope.SyncProfile.RequestState.StatusInfo, StatusType.Error, "", ExceptionReader.GetInnerMostError(exception).Message);
                    // throw; keeps the original stack trace after the error status has been saved.
                    throw;
                }
            }
        }

        /// <summary>
        /// No sync details are written before or after the run.
        /// </summary>
        protected override void UpdateSyncDetailsInDatabaseBeforeSyncRun()
        {
        }

        protected override void UpdateSyncDetailsInDatabaseAfterSyncRun()
        {
        }
    }
}
