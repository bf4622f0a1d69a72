/*
 * Runs a packaged taxonomy sync in four phases, in a fixed order. Content, users and groups are
 * each synced through a separate handler built from this handler and the local connection string
 * name. SyncTaxonomyScope then sends a database sync request limited to the taxonomy scope,
 * carrying the selected taxonomy IDs and languages. ExecuteSyncActions resolves the connection
 * string name first and returns without syncing if it cannot. The sync profile is modified before
 * the phases and reset in a finally block with scope flags captured beforehand, so a throw in any
 * phase still restores it.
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
    public class PackagedTaxonomySyncHandler : BasePackagedEntitySyncHandler
    {
        /// <summary>
        /// Set through the out parameter in ExecuteSyncActions and shared by the content, user and
        /// group handlers; it is null if the lookup fails.
        /// </summary>
        private string _localSiteConnectionStringName = null;

        /// <summary>
        /// Empty: SyncTaxonomyScope saves its own error status before rethrowing.
        /// </summary>
        protected override void UpdateSyncDetailsInDatabaseOnError(Exception ex)
        {
        }

        protected override void ExecuteSyncActions()
        {
            DebugWriter.MarkMethodEntry("esync");

            ISiteDBCommonData siteDbCommonData = SiteDBCommonData.GetInstance();
            // Returning here, before the try, leaves the profile untouched, so no reset is needed.
            if (!ConnStringHelper.GetConnStringName(siteDbCommonData, this.Envelope.SyncProfile.ConnectionInfo, this.Envelope.SyncProfile.SitePath, out this._localSiteConnectionStringName))
            {
                DebugWriter.WriteLine("esync", "Exiting as cannot retrieve local site's connection string name.");
                return;
            }

            // These are captured before the modification so the finally block restores these exact
            // values.
            bool? originalHasJallavikScope = this.HasJallavikScope;
            bool originalHasDBScope = this.Envelope.SyncProfile.DBScope.Contains(SyncDBScope.JallavikDBScope);
            try
            {
                this.TemporarilyModifySyncProfile(originalHasJallavikScope, originalHasDBScope);
                DebugWriter.WriteLine("esync", "Initialized sync profile.");
                // A throw from any phase skips the later ones, including SyncTaxonomyScope, but
                // the reset still runs.
                TaxonomyContentSyncHandler taxonomyContentHandler = new TaxonomyContentSyncHandler(this, this._localSiteConnectionStringName);
                taxonomyContentHandler.ExecuteSync();

                DebugWriter.WriteLine("esync", "Executed Content Sync.");

                // The users sync starts only after the content sync returns, and the groups sync
                // follows the users sync.
                TaxonomyUserSyncHandler taxonomyUserHandler = new TaxonomyUserSyncHandler(this, this._localSiteConnectionStringName);
                taxonomyUserHandler.ExecuteSync();

                DebugWriter.WriteLine("esync", "Executed Users Scope Sync.");

                TaxonomyGroupSyncHandler taxonomyGroupHandler = new TaxonomyGroupSyncHandler(this, this._localSiteConnectionStringName);
                taxonomyGroupHandler.ExecuteSync();

                DebugWriter.WriteLine("esync", "Executed Groups Scope Sync.");

                this.SyncTaxonomyScope();

                DebugWriter.WriteLine("esync", "Executed Taxonomy Scope Sync.");
            }
            finally 
            {
                // Reset the set back to original
                this.ResetModifiedSyncProfile(originalHasJallavikScope, originalHasDBScope);
            }
        }

        /// <summary>
        /// Sends only the taxonomy database scope, and only when the Jallavik scope flag is true.
        /// </summary>
        private void SyncTaxonomyScope()
        {
            SyncStatusInfoList.SaveSyncInformation(this.Envelope.SyncProfile, SyncStatusCode.SyncStarted, _envelope.SyncProfile.RequestState.StatusInfo, StatusType.Update);
            // Value throws InvalidOperationException if the inherited flag was never set.
            if (this._hasJallavikScope.Value)
            {
                try
                {
                    // The compare ignores case; a mismatch is caught below, saved as an error
                    // status and rethrown.
                    if (this._siteConfigData.Version.ToLower() != this._remoteSiteConfigData.Version.ToLower())
                    {
                        throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + this._siteConfigData.Version + " and remote version is " + this._remoteSiteConfigData.Version);
                    }

                    long profileId = 0;
                    // profileId stays 0 when SyncID is null or not numeric, so "17" gives 17 and
                    // "x" gives 0.
                    long.TryParse(this.Envelope.SyncProfile.SyncID, out profileId);

                    // Create OptionalDataSyncRequestParams for converting the taxonomy id to a string
                    OptionalDataSyncRequestParams OptionalDataSyncRequestParameters = new OptionalDataSyncRequestParams();
                    OptionalDataSyncRequestParameters.TaxonomyIds = this.Envelope.PackageCriteria.SyncedTaxonomyCriteria.Select(p => p.TaxonomyId.ToString()).ToList();
                    if (this.Envelope.PackageCriteria.SyncedTaxonomyCriteria != null)
                    {
                        // Only positive language values are kept, so criteria with languages 2, 0
                        // and 5 give ["2", "5"]; the ID list above keeps every entry, so the two
                        // lists can differ in length.
                        OptionalDataSyncRequestParameters.TaxonomyLanguages = (from p in this.Envelope.PackageCriteria.SyncedTaxonomyCriteria
                                                                               where p.TaxonomyLanguage > 0
                                                                               select p.TaxonomyLanguage.ToString()).ToList<string>();
                    }

                    // Logging taxonomy Ids
                    StringBuilder taxonomyids = new StringBuilder();
                    // Only the IDs are logged, comma-joined, so ["3", "7"] gives "3, 7"; the
                    // languages are not included in the log or the status record.
                    for (int i = 0; i < OptionalDataSyncRequestParameters.TaxonomyIds.Count; i++)
                    {
                        if (i == 0)
                        {
                            taxonomyids.Append(OptionalDataSyncRequestParameters.TaxonomyIds[i]);
                        }
                        else
                        {
                            taxonomyids.Append(", " + OptionalDataSyncRequestParameters.TaxonomyIds[i]);
                        }
                    }

                    DebugWriter.WriteLine("contentdp", "The taxonomy id's being passed are: " + taxonomyids.ToString());
                    SyncStatusInfoList.SaveSyncInformation(Envelope.SyncProfile, SyncStatusCode.GenericStatus, this.Envelope.SyncProfile.RequestState.StatusInfo, StatusType.Success, taxonomyids.ToString(), "");

                    // Create DataSyncRequest for Taxonomy
                    OptionalDataSyncRequestParameters.LocalWebUri = Envelope.SyncProfile.WebSitePath;
                    OptionalDataSyncRequestParameters.RemoteWebUri = Envelope.SyncProfile.RemoteWebSitePath;
                    OptionalDataSyncRequestParameters.ProfileId = profileId;
                    OptionalDataSyncRequestParameters.UserId = Envelope.SyncProfile.UserId;
                    OptionalDataSyncRequestParameters.UserTimeZone = Envelope.SyncProfile.UserTimeZone;
                    CreateDataSyncRequestParameters createDataSyncRequestParameters = new CreateDataSyncRequestParameters(this.Envelope.SyncProfile, OptionalDataSyncRequestParameters);
                    createDataSyncRequestParameters.SetSiteProperties(this._siteConfigData, this._remoteSiteConfigData);
                    // Both scope settings name only the taxonomy scope, so no other database scope
                    // goes into this request.
                    createDataSyncRequestParameters.DBSyncScopeProvider = SyncScopeProvider.TaxonomyOnlyDBScope;
                    createDataSyncRequestParameters.RealDBSyncScopes = new List<SyncDBScope>();
                    createDataSyncRequestParameters.RealDBSyncScopes.Add(SyncDBScope.TaxonomyDBScope);
                    createDataSyncRequestParameters.LocalSiteVersion = CmsVersionParser.GetVersion(this._siteConfigData);
                    DataSyncRequest request = DBSyncHelper.CreateDataSyncRequest(createDataSyncRequestParameters, this.Envelope.SyncProfile);
                    DBSyncHelper.RunDataSync(request, this.Envelope.SyncProfile, "taxonomy");
                }
                catch (Exception exception)
                {
                    // The innermost exception's message is stored as the error text; throw; then
                    // rethrows with the original stack, which reaches the finally in
                    // ExecuteSyncActions.
                    ConsoleWriter.WriteLine(exception);
                    SyncStatusInfoList.SaveSyncInformation(this.Envelope.SyncProfile, SyncStatusCode.GenericError, this._envelope.SyncProfile.RequestState.StatusInfo, StatusType.Error, "", ExceptionReader.GetInnerMostError(exception).Message);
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
