/*
 * Syncs the collections named in a package. It first runs CollectionContentSyncHandler over their
 * content, then a database sync limited to the collection configuration scope. Both steps run with
 * the profile temporarily forced to include the entity-sync scope and with a true scope flag, and
 * a finally block restores both whatever the outcome. The database step compares the two sites'
 * versions, builds an optional-data request from the package's collection criteria and the
 * profile, and runs it through DBSyncHelper. The error hook is empty and the before and after
 * hooks make no update, so run tracking comes from the base class and the status saves made here.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.ServiceModel;
using System.Text;
using System.IO.Compression;
using System.Diagnostics.CodeAnalysis;

using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;
using Jallavik.WindowsServices.Common;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Framework;
using Jallavik.Sync.Entities;
using Jallavik.DbSync.Core.Enum;


namespace Jallavik.Sync.Communication
{
    /// <summary />
    [Serializable]
    public class PackagedCollectionSyncHandler : BasePackagedEntitySyncHandler
    {
        /// <summary />
        private String _localSiteConnectionStringName;

        /// <summary />
        protected override void UpdateSyncDetailsInDatabaseOnError(Exception ex)
        {
        }

        /// <summary />
        protected override void ExecuteSyncActions()
        {
            DebugWriter.MarkMethodEntry(TraceTag.ESync, TraceLevelNumber.Info);

            // The name is resolved from the profile's connection info and site path into the
            // field, which the content handler receives below. If it cannot be resolved, the
            // method returns without syncing or touching the profile, and the base run still saves
            // its completion status.
            if (!ConnStringHelper.GetConnStringName(SiteDBCommonData.GetInstance(), _envelope.SyncProfile.ConnectionInfo, this._envelope.SyncProfile.SitePath, out _localSiteConnectionStringName))
            {
                DebugWriter.WriteLine(TraceTag.ESync, "Exiting as cannot retrieve local site's connection string name.", TraceLevelNumber.Info);

                return;
            }

            // Both original values are captured before the change so the finally block can restore
            // them exactly. The second one records whether EntitySync was already in the scope
            // list.
            var originalHasJallavikScope = this.HasJallavikScope;

            var originalHasJallavikScopeSpecified = this.Envelope.SyncProfile.DBScope.Contains(SyncDBScope.EntitySync);
            
            try
            {
                // The change is made inside the try, so the reset also runs if it fails partway.
                this.TemporarilyModifySyncProfile(originalHasJallavikScope, originalHasJallavikScopeSpecified);

                DebugWriter.WriteLine(TraceTag.ESync, "Initialized sync profile.", TraceLevelNumber.Info);
                
                // The handler receives this instance, and with it the envelope, scope flag and
                // site settings, along with the resolved connection string name.
                var contentSyncHandler = new CollectionContentSyncHandler(this, _localSiteConnectionStringName);

                contentSyncHandler.ExecuteSync();

                DebugWriter.WriteLine(TraceTag.ESync, "Executed Content Sync.", TraceLevelNumber.Info);
            
                // Runs only after content sync returns. An exception from the content step skips
                // this call, passes through the reset, and reaches the base class's error
                // handling.
                this.SyncCollectionScope();

                DebugWriter.WriteLine(TraceTag.ESync, "Executed Collection Scope Sync.", TraceLevelNumber.Info);
            }
            finally
            {
                this.ResetModifiedSyncProfile(originalHasJallavikScope, originalHasJallavikScopeSpecified);
            }
        }

        /// <summary />
        private void SyncCollectionScope()
        {
            //
            // Update the status bar for the sync service
            //
            SyncStatusInfoList.SaveSyncInformation((ISyncProfile)_envelope.SyncProfile, SyncStatusCode.SyncDBRun,
                ((BasicSyncProfile)_envelope.SyncProfile).RequestState.StatusInfo, StatusType.InProgress, "", "");

            // When reached from ExecuteSyncActions, the flag has just been forced to true, so this
            // branch runs on that path.
            if (_hasJallavikScope.Value)
            {
                try
                {
                    // Versions are compared without regard to case. Any other textual difference
                    // stops the sync with SyncedSiteVersionMismatchException, which the catch
                    // below records and rethrows.
                    if (_siteConfigData.Version.ToLower() != _remoteSiteConfigData.Version.ToLower())
                    {
                        throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + _siteConfigData.Version + " and remote version is " + _remoteSiteConfigData.Version);
                    }

                    Int64 profileId = 0;
                    // A SyncID that does not parse as a whole number leaves profileId at 0, and
                    // that 0 is passed on as the profile id.
                    Int64.TryParse(_envelope.SyncProfile.SyncID, out profileId);
                    
                    var param = new OptionalDataSyncRequestParams();

                    // Every collection criterion adds its id in string form, in criteria order.
                    param.CollectionIds = _envelope.PackageCriteria.SyncedCollectionCriteria.Select(p => p.CollectionID.ToString()).ToList();

                    //
                    // Debug - Start
                    //
                    StringBuilder strBuilderCollIds = new StringBuilder();
                    // Builds a comma-separated list for the trace and the CollectionStart status.
                    // Ids 4 and 9 give "4, 9", and an empty list gives an empty string.
                    for (int i = 0; i < param.CollectionIds.Count; i++)
                    {
                        if (i == 0)
                        {
                            strBuilderCollIds.Append(param.CollectionIds[i]);
                        }
                        else
                        {
                            strBuilderCollIds.Append(", " + param.CollectionIds[i]);
                        }

                    }
                    DebugWriter.WriteLine(TraceTag.ContentDeploy, "The collection id's being passed are: " + strBuilderCollIds.ToString(), TraceLevelNumber.Info);
                    SyncStatusInfoList.SaveSyncInformation((ISyncProfile)_envelope.SyncProfile, 
                                                            SyncStatusCode.CollectionStart,
                        ((BasicSyncProfile)_envelope.SyncProfile).RequestState.StatusInfo, StatusType.None, strBuilderCollIds.ToString(), "");
                    //
                    // Debug - End
                    //

                    param.LocalWebUri = _envelope.SyncProfile.WebSitePath;
                    param.RemoteWebUri = _envelope.SyncProfile.RemoteWebSitePath;

                    param.ProfileId = profileId;

                    param.UserId = _envelope.SyncProfile.UserId;
                    param.UserTimeZone = _envelope.SyncProfile.UserTimeZone;

                    var createDataSyncRequestParams = new CreateDataSyncRequestParameters(Envelope.SyncProfile, param);
                    createDataSyncRequestParams.SetSiteProperties(_siteConfigData, _remoteSiteConfigData);
                    createDataSyncRequestParams.DBSyncScopeProvider = SyncScopeProvider.MiscOptionalConfigurationScope;
                    // RealDBSyncScopes holds only CollectionConfiguration, set through the
                    // optional configuration scope provider, so this request covers just that
                    // scope.
                    createDataSyncRequestParams.RealDBSyncScopes = new List<SyncDBScope>();
                    createDataSyncRequestParams.RealDBSyncScopes.Add(SyncDBScope.CollectionConfiguration);
                    
                    createDataSyncRequestParams.LocalSiteVersion = CmsVersionParser.GetVersion(_siteConfigData);

                    var dataSyncRequest = DBSyncHelper.CreateDataSyncRequest(createDataSyncRequestParams, Envelope.SyncProfile);

                    DBSyncHelper.RunDataSync(dataSyncRequest, Envelope.SyncProfile, "collections");
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);

                    // Saves the innermost exception's message as a SyncDBError before rethrowing.
                    // The base class then also saves a FatalError status for the same failure.
                    SyncStatusInfoList.SaveSyncInformation((ISyncProfile)_envelope.SyncProfile, 
                                                            SyncStatusCode.SyncDBError,
                        ((BasicSyncProfile)_envelope.SyncProfile).RequestState.StatusInfo, 
                        StatusType.Error, "", ExceptionReader.GetInnerMostError(ex).Message);

                    throw;
                }
            }
        }

        /// <summary />
        /// <remarks />
        /// <remarks />
        /// <remarks />
        protected override void UpdateSyncDetailsInDatabaseBeforeSyncRun()
        {
            // Make no update before sync.
        }

        /// <summary />
        /// <remarks />
        /// <remarks />
        /// <remarks />
        protected override void UpdateSyncDetailsInDatabaseAfterSyncRun()
        {
            // Make no update after sync.
        }
    }
}
