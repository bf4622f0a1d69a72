/*
 * Runs a packaged menu sync in two phases. ExecuteSyncActions resolves the local site's connection
 * string name into a field, temporarily modifies the sync profile, and then runs a
 * MenuContentSyncHandler built from this handler and that name. It follows that with
 * SyncMenuScope, which builds and runs a database sync request limited to the menu scope. A
 * finally block undoes the profile change using scope flags captured beforehand. The
 * database-detail hooks are empty, so status is recorded only through the SyncStatusInfoList calls
 * in SyncMenuScope.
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
    public class PackagedMenuSyncHandler : BasePackagedEntitySyncHandler
    {
        /// <summary>
        /// Filled through the out parameter in ExecuteSyncActions and handed to
        /// MenuContentSyncHandler; it stays null if the lookup fails, and the sync then stops
        /// early.
        /// </summary>
        private string _localSiteConnectionStringName = null;

        /// <summary>
        /// Empty: no error details are written here, because SyncMenuScope saves its own error
        /// status before rethrowing.
        /// </summary>
        protected override void UpdateSyncDetailsInDatabaseOnError(Exception ex)
        {
        }

        protected override void ExecuteSyncActions()
        {
            DebugWriter.MarkMethodEntry("esync");

            ISiteDBCommonData siteDbCommonData = SiteDBCommonData.GetInstance();
            // On failure nothing is synced and the profile is never modified, which is why this
            // return sits before the try and needs no reset.
            if (!ConnStringHelper.GetConnStringName(siteDbCommonData, this.Envelope.SyncProfile.ConnectionInfo, this.Envelope.SyncProfile.SitePath, out this._localSiteConnectionStringName))
            {
                DebugWriter.WriteLine("esync", "Exiting as cannot retrieve local site's connection string name.");
                return;
            }

            // Both flags are captured before the profile is modified so the finally block can
            // restore exactly these values even if a phase throws.
            bool? originalHasJallavikScope = this.HasJallavikScope;
            bool originalHasDBScope = this.Envelope.SyncProfile.DBScope.Contains(SyncDBScope.JallavikDBScope);
            try
            {
                this.TemporarilyModifySyncProfile(originalHasJallavikScope, originalHasDBScope);
                DebugWriter.WriteLine("esync", "Initialized sync profile.");
                // Content sync runs before the menu scope sync; a throw here skips SyncMenuScope
                // but still reaches the reset in finally.
                MenuContentSyncHandler menuContentHandler = new MenuContentSyncHandler(this, this._localSiteConnectionStringName);
                menuContentHandler.ExecuteSync();

                DebugWriter.WriteLine("esync", "Executed Content Sync.");

                this.SyncMenuScope();

                DebugWriter.WriteLine("esync", "Executed Menu Scope Sync.");
            }
            finally 
            {
                // Reset the set back to original
                this.ResetModifiedSyncProfile(originalHasJallavikScope, originalHasDBScope);
            }
        }

        /// <summary>
        /// Sends only the menu database scope to the remote site, and only when the handler has the
        /// Jallavik scope; otherwise just the started status is saved.
        /// </summary>
        private void SyncMenuScope()
        {
            SyncStatusInfoList.SaveSyncInformation(this.Envelope.SyncProfile, SyncStatusCode.SyncStarted, _envelope.SyncProfile.RequestState.StatusInfo, StatusType.Update);
            // Value throws InvalidOperationException if the inherited flag was never set, so it
            // must be assigned before this runs.
            if (this._hasJallavikScope.Value)
            {
                try
                {
                    // The compare ignores case, so "9.2SP1" and "9.2sp1" match; a mismatch is
                    // thrown inside the try, saved as an error status below and rethrown.
                    if (this._siteConfigData.Version.ToLower() != this._remoteSiteConfigData.Version.ToLower())
                    {
                        throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + this._siteConfigData.Version + " and remote version is " + this._remoteSiteConfigData.Version);
                    }

                    long profileId = 0;
                    // TryParse leaves profileId at 0 when SyncID is null or not numeric, so "42"
                    // gives 42 and "abc" gives 0.
                    long.TryParse(this.Envelope.SyncProfile.SyncID, out profileId);

                    // Create OptionalDataSyncRequestParams for converting the menu id to a string
                    OptionalDataSyncRequestParams OptionalDataSyncRequestParameters = new OptionalDataSyncRequestParams();
                    OptionalDataSyncRequestParameters.MenuIds = this.Envelope.PackageCriteria.SyncedMenuCriteria.Select(p => p.MenuID.ToString()).ToList();
                    
                    // Logging menu Ids
                    StringBuilder menuids = new StringBuilder();
                    // Joins the IDs for the log and status record, so ["12", "15", "30"] becomes
                    // "12, 15, 30"; an empty list yields an empty string.
                    for (int i = 0; i < OptionalDataSyncRequestParameters.MenuIds.Count; i++)
                    {
                        if (i == 0)
                        {
                            menuids.Append(OptionalDataSyncRequestParameters.MenuIds[i]);
                        }
                        else
                        {
                            menuids.Append(", " + OptionalDataSyncRequestParameters.MenuIds[i]);
                        }
                    }

                    DebugWriter.WriteLine("contentdp", "The menu id's being passed are: " + menuids.ToString());
                    SyncStatusInfoList.SaveSyncInformation(Envelope.SyncProfile, SyncStatusCode.GenericStatus, this.Envelope.SyncProfile.RequestState.StatusInfo, StatusType.Success, menuids.ToString(), "");

                    // Create DataSyncRequest for Menu
                    OptionalDataSyncRequestParameters.LocalWebUri = Envelope.SyncProfile.WebSitePath;
                    OptionalDataSyncRequestParameters.RemoteWebUri = Envelope.SyncProfile.RemoteWebSitePath;
                    OptionalDataSyncRequestParameters.ProfileId = profileId;
                    OptionalDataSyncRequestParameters.UserId = Envelope.SyncProfile.UserId;
                    OptionalDataSyncRequestParameters.UserTimeZone = Envelope.SyncProfile.UserTimeZone;
                    CreateDataSyncRequestParameters createDataSyncRequestParameters = new CreateDataSyncRequestParameters(this.Envelope.SyncProfile, OptionalDataSyncRequestParameters);
                    createDataSyncRequestParameters.SetSiteProperties(this._siteConfigData, this._remoteSiteConfigData);
                    // The scope provider and the explicit scope list both name only the menu
                    // scope, so no other database scope goes into this request.
                    createDataSyncRequestParameters.DBSyncScopeProvider = SyncScopeProvider.MenuOnlyDBScope;
                    createDataSyncRequestParameters.RealDBSyncScopes = new List<SyncDBScope>();
                    createDataSyncRequestParameters.RealDBSyncScopes.Add(SyncDBScope.MenuDBScope);
                    createDataSyncRequestParameters.LocalSiteVersion = CmsVersionParser.GetVersion(this._siteConfigData);
                    DataSyncRequest request = DBSyncHelper.CreateDataSyncRequest(createDataSyncRequestParameters, this.Envelope.SyncProfile);
                    DBSyncHelper.RunDataSync(request, this.Envelope.SyncProfile, "menu");
                }
                catch (Exception exception)
                {
                    // The innermost exception's message becomes the error text, and throw; keeps
                    // the original stack so ExecuteSyncActions' finally still resets the profile.
                    ConsoleWriter.WriteLine(exception);
                    SyncStatusInfoList.SaveSyncInformation(this.Envelope.SyncProfile, SyncStatusCode.GenericError, this._envelope.SyncProfile.RequestState.StatusInfo, StatusType.Error, "", ExceptionReader.GetInnerMostError(exception).Message);
                    throw;
                }
            }
        }

        /// <summary>
        /// Empty before-run and after-run hooks: this handler records no sync details around the
        /// run.
        /// </summary>
        protected override void UpdateSyncDetailsInDatabaseBeforeSyncRun()
        {
        }

        protected override void UpdateSyncDetailsInDatabaseAfterSyncRun()
        {
        }
    }
}
