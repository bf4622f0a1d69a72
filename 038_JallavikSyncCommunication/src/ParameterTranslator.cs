/*
 * Turns a stored schedule into the SyncProfileActions that drive a sync run. PopulateSyncParams
 * copies endpoints and maps the schedule's text options for conflict policy, direction, items,
 * filters and database scope onto flags and lists. It also reads the schedule's external arguments
 * from the site database through GetExternalArgs. When those hold an XML cloud request for an
 * amazon compute setup, Deserialize parses it and the remote endpoint and paths come from the
 * provisioned host; otherwise the remote server and site path come from the schedule's remote
 * configuration.
 */
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Jallavik.Sync.Communication
{
    public static class ParameterTranslator
    {
        /// <summary>
        /// Steps run in a fixed order because later ones read earlier results. The external
        /// arguments fetched near the top decide the cloud or regular branch, and the flags set
        /// from SyncItems decide how extended items apply. Exceptions reach the caller unchanged.
        /// </summary>
        public static SyncProfileActions PopulateSyncParams(ScheduleInfo scheduleData, long scheduleId)
        {
            SyncProfileActions sParam = null;
            try
            {
                //Multisite or Profile
                if (scheduleData.MultiSiteFolderId != null)
                {
                    // A multisite folder id selects the MultiSiteSyncParameters subtype; the id
                    // must parse as a 64-bit integer or Int64.Parse throws and the whole
                    // translation fails.
                    sParam = new MultiSiteSyncParameters();
                    ((MultiSiteSyncParameters)sParam).MultiSiteId = Int64.Parse(scheduleData.MultiSiteFolderId);
                }
                else
                {
                    sParam = new SyncProfileActions();
                }

                string siteurl = scheduleData.SiteUrl;
                sParam.SiteUrl = siteurl;
                sParam.SyncID = scheduleId.ToString();
                // RemoteWins is the default and stays when the schedule has no conflict policy.
                sParam.ConflictResolutionPolicy = ConflictResolution.RemoteWins;
                sParam.LocalSiteConnString = scheduleData.LocalSite;
                sParam.RemoteSiteConnString = scheduleData.RemoteSite;
                sParam.RemoteUrl = scheduleData.RemoteUrl;
                // Created empty here so the file and directory include or exclude lists below can
                // be assigned onto it.
                sParam.ScopeFilter = new EkFileSyncScopeFilter();


                //External Arguments
                sParam.ExternalArgs = GetExternalArgs(scheduleId, scheduleData.LocalSite);

                if (scheduleData.ConflictPolicy != null)
                {
                    // Matching is exact and case-sensitive: "destination" gives RemoteWins,
                    // "source" gives LocalWins, and any other non-null text, such as "Source",
                    // gives Undefined.
                    if (scheduleData.ConflictPolicy == "destination")
                    {
                        sParam.ConflictResolutionPolicy = ConflictResolution.RemoteWins;
                    }
                    else if (scheduleData.ConflictPolicy == "source")
                    {
                        sParam.ConflictResolutionPolicy = ConflictResolution.LocalWins;
                    }
                    else
                    {
                        sParam.ConflictResolutionPolicy = ConflictResolution.Undefined;
                    }
                }

                //SyncDirection
                if (scheduleData.SyncDirection == null)
                {
                    sParam.SyncDirection = SyncDirection.Bidirectional;
                }
                else
                {
                    // Parsed case-insensitively against the SyncDirection names; text that matches
                    // no name makes Enum.Parse throw ArgumentException.
                    sParam.SyncDirection = (SyncDirection)Enum.Parse(typeof(SyncDirection), scheduleData.SyncDirection, true);
                }

                //Sync Items
                if (scheduleData.SyncItems != null)
                {
                    // Each recognised value switches on one flag, and continue skips the remaining
                    // tests. Values are compared case-sensitively, and unknown ones are ignored,
                    // so flags not named stay as they were.
                    foreach (var item in scheduleData.SyncItems)
                    {
                        if (item.Value == "database")
                        {
                            sParam.SyncDatabase = true;
                            continue;
                        }

                        if (item.Value == "assets")
                        {
                            sParam.SyncAssets = true;
                            continue;
                        }

                        if (item.Value == "privateassets")
                        {
                            sParam.SyncPrivateAssets = true;
                            continue;
                        }

                        if (item.Value == "uploadedfiles")
                        {
                            sParam.SyncUploadedFiles = true;
                            continue;
                        }
						
                        if (item.Value == "uploadedimages")
                        {
                            sParam.SyncUploadedImages = true;
                            continue;
                        }

                        if (item.Value == "templates")
                        {
                            sParam.SyncTemplates = true;

                            // SyncBin is set only together with templates, and only when the
                            // syncbin attribute is exactly "true"; any other text, or none, sets
                            // it false.
                            if (item.syncbin != null && item.syncbin == "true")
                            {
                                sParam.SyncBin = true;
                            }
                            else
                            {
                                sParam.SyncBin = false;
                            }

                            continue;
                        }

                        if (item.Value == "workarea")
                            sParam.SyncWorkArea = true;
                    }
                }

                //Extended Sync Items
                var isExtendedSupported = scheduleData.HasExtendedValue == "True";

                // When "database" is selected without extended items, all file items are synced as well.
                if ((scheduleData.ExtendedSyncItems == null && sParam.SyncDatabase) || (!isExtendedSupported && sParam.SyncDatabase))
                {
                    sParam.SyncAssets = true;
                    sParam.SyncPrivateAssets = true;
                    sParam.SyncUploadedImages = true;
                    sParam.SyncUploadedFiles = true;
                }
                else if (isExtendedSupported && scheduleData.ExtendedSyncItems != null)
                {
                    // Reached only when extended items are supported and present. Here selecting
                    // the database adds nothing by itself: with HasExtendedValue "True" and
                    // ExtendedSyncItems holding only "Assets", SyncAssets is the only file flag
                    // this step adds. When neither branch runs, the flags stay as SyncItems left
                    // them.
                    foreach (var item in scheduleData.ExtendedSyncItems)
                    {
                        if (!String.IsNullOrEmpty(item.Value))
                        {
                            // Lower-cased first, so unlike SyncItems these values match in any
                            // case; unrecognised values are skipped.
                            switch (item.Value.ToLower())
                            {
                                case "assets":
                                    sParam.SyncAssets = true;
                                    break;
                                case "privateassets":
                                    sParam.SyncPrivateAssets = true;
                                    break;
                                case "uploadedimages":
                                    sParam.SyncUploadedImages = true;
                                    break;
                                case "uploadedfiles":
                                    sParam.SyncUploadedFiles = true;
                                    break;
                            }

                        }
                    }
                }

                //Include/Exclude by file & Directories
                if (scheduleData.Files != null)
                {
                    if (!String.IsNullOrEmpty(scheduleData.Files.Value))
                    {
                        // Empty text leaves the filter untouched, and a filter other than
                        // "include" or "exclude" is ignored. The value is split on commas with no
                        // trimming, so "a.txt, b.txt" yields "a.txt" and " b.txt" with its leading
                        // space.
                        if (scheduleData.Files.filter == "include")
                        {
                            sParam.ScopeFilter.FileNameIncludes = new List<String>(scheduleData.Files.Value.Split(','));
                        }
                        else if (scheduleData.Files.filter == "exclude")
                        {
                            sParam.ScopeFilter.FileNameExcludes = new List<String>(scheduleData.Files.Value.Split(','));
                        }
                    }
                }

                if (scheduleData.Directories != null)
                {
                    if (!String.IsNullOrEmpty(scheduleData.Directories.Value))
                    {
                        if (scheduleData.Directories.filter == "include")
                        {
                            sParam.ScopeFilter.SubdirectoryIncludes = new List<string>(scheduleData.Directories.Value.Split(','));
                        }
                        else if (scheduleData.Directories.filter == "exclude")
                        {
                            sParam.ScopeFilter.SubdirectoryExcludes = new List<string>(scheduleData.Directories.Value.Split(','));
                        }
                    }
                }

                //ScopeItems
                if (scheduleData.ScopeItems != null)
                {
                    if (scheduleData.ScopeItems.Length > 0)
                    {
                        // The list is created only when at least one scope item exists; an empty
                        // array leaves DBScope as it was.
                        sParam.DBScope = new List<SyncDBScope>();
                    }

                    foreach (var item in scheduleData.ScopeItems)
                    {
                        // This Enum.Parse is case-sensitive, so each value must match a
                        // SyncDBScope name exactly or the translation throws.
                        sParam.DBScope.Add((SyncDBScope)Enum.Parse(typeof(SyncDBScope), item.Value));
                    }
                }

                // Only the exact text "bidirectionaldownloadfirst" enables download-then-upload;
                // anything else, including null, disables it.
                if (scheduleData.IsDownloadUpload != null && scheduleData.IsDownloadUpload == "bidirectionaldownloadfirst")
                {
                    sParam.IsDownloadUpload = true;
                }
                else
                {
                    sParam.IsDownloadUpload = false;
                }

                // cloud
                if (!String.IsNullOrEmpty(sParam.ExternalArgs))
                {
                    // Malformed XML does not throw here; Deserialize returns a freshly constructed
                    // request instead.
                    var externalParam = Deserialize<Jallavik.Cloud.Common.CloudServiceRequest>(sParam.ExternalArgs);

                    // Only an amazon container config, compared case-insensitively, with compute
                    // arguments qualifies. When external arguments are present but fail this test,
                    // neither branch sets RemoteServerName or RemoteSitePath.
                    if (externalParam != null && !String.IsNullOrEmpty(externalParam.ContainerConfigName) && externalParam.ContainerConfigName.ToLower() == "amazon" && externalParam.ServiceArguments != null && externalParam.ServiceArguments.ComputeArguments != null)
                    {
                        sParam.ProfileType = ProfileType.Cloud;

                        var remoteDns = String.Empty;
                        var provisioningClient = new Cloud.Common.CloudProvisioningClient("amazon");
                        // Looks up the public DNS name of the compute instance from the request's
                        // name, keys, instance count and location. An empty result leaves the
                        // remote fields as copied from the schedule.
                        remoteDns = provisioningClient.Provisioning.GetAmazonPublicDns(externalParam.ServiceArguments.ComputeArguments.Name, externalParam.ServiceArguments.AccessKey, externalParam.ServiceArguments.SecretKey,
                            externalParam.ServiceArguments.ComputeArguments.InstanceCount, externalParam.ServiceArguments.ComputeArguments.Location);

                        if (!String.IsNullOrEmpty(remoteDns))
                        {
                            var cmsServiceUrl = String.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", remoteDns);
                            var scheduleServiceUrl = String.Format("http://{0}:8732/Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc", remoteDns);

                            sParam.RemoteServerName = remoteDns;
                            sParam.RemoteUrl = cmsServiceUrl;
                            sParam.RemoteSiteConnString = scheduleData.RemoteSite;

                            // remote contextual information
                            RemoteSiteConfigurationData[] remoteSiteList = null;
                            // The remote schedule service reports its CMS sites. Only the first
                            // entry is used, and it overrides the connection string copied from
                            // the schedule just above.
                            remoteSiteList = SecureSyncComm.GetAllCMSSitesInformation(scheduleServiceUrl, "CLOUDAPP");

                            if (remoteSiteList != null && remoteSiteList.Length > 0)
                            {
                                sParam.RemoteAssetLibraryPath = remoteSiteList[0].AssetLibraryPath;
                                sParam.RemoteAssetsPath = remoteSiteList[0].AssetsPath;
                                sParam.RemotePrivateAssetsPath = remoteSiteList[0].PrivateAssetsPath;
                                sParam.RemoteSiteConnString = remoteSiteList[0].ConnectionInfo;
                                sParam.RemoteSitePath = remoteSiteList[0].SitePath;
                                sParam.RemoteUploadedFilesPath = remoteSiteList[0].UploadedFilesPath;
                                sParam.RemoteUploadedImagesPath = remoteSiteList[0].UploadedImagesPath;
                                sParam.RemoteUrl = cmsServiceUrl;
                                sParam.RemoteWebSitePath = remoteSiteList[0].RemoteWebSitePath;
                                sParam.RemoteWorkareaPath = remoteSiteList[0].WorkareaPath;
                            }
                        }
                    }
                }
                else // regular
                {
                    // Regular schedules take the remote server and site path straight from the
                    // schedule's remote configuration, so that data must be present.
                    sParam.RemoteServerName = scheduleData.RemoteSiteConfigData.RemoteAddress;
                    sParam.RemoteSitePath = scheduleData.RemoteSiteConfigData.SitePath;
                }

                sParam.SourceServerName = ServiceConfiguration.GetHostName();
                sParam.SitePath = scheduleData.LocalSiteConfigData.SitePath;

                sParam.IsScheduledSync = false;

                // -- clientscheduleservice endpoint configuration - start
                string servicehost = String.Empty;
                servicehost = sParam.SiteUrl;
                sParam.SiteUrl = servicehost.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc");
                // -- clientscheduleservice endpoint configuration - end
            }
            catch
            {
                throw;
            }
            return sParam;
        }

        /// <summary>
        /// Finds the site database settings matching the connection string, opens that database
        /// through Enterprise Library by the settings name, and reads external_args for the
        /// schedule id with a parameterised query. Convert.ToString turns a null or DBNull result
        /// into an empty string. Failures are written to the console and rethrown.
        /// </summary>
        private static string GetExternalArgs(long relationId, string connectionString)
        {
            string returnVal = null;

            try
            {
                var siteSetting = SiteDBCommonData.GetInstance().SiteDbConfigList.GetSiteDBSettingsForConnection(connectionString);
                Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory factory = new Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory();
                var database = factory.Create(siteSetting.Name);
                var command = database.GetSqlStringCommand("select external_args from scheduler where scheduleid=@scheduleid");
                database.AddInParameter(command, "scheduleid", System.Data.DbType.Int64, relationId);
                returnVal = Convert.ToString(database.ExecuteScalar(command));
            }
            catch (Exception ex)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine(ex);
                throw;
            }

            return returnVal;
        }

        /// <summary>
        /// Starts from a new T for reference types, or default(T) for value types. That starting
        /// value is returned unchanged when data is null or empty, or when XML deserialization
        /// throws, because every exception is swallowed.
        /// </summary>
        private static T Deserialize<T>(string data) where T : new()
        {
            T returnObject = default(T) == null ? new T() : default(T);

            try
            {
                if (!string.IsNullOrEmpty(data))
                {
                    var xmlSerializer = new System.Xml.Serialization.XmlSerializer(typeof(T));
                    using (System.IO.StringReader stringReader = new System.IO.StringReader(data))
                    {
                        returnObject = (T)xmlSerializer.Deserialize(stringReader);
                    }
                }
            }
            catch (Exception)
            {
            }

            return returnObject;
        }
    }
}
