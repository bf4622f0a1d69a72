/*
 * Gathers the content id and language pairs that a dependency-driven content database sync has to
 * cover, then runs that sync. The collecting methods walk dependency links and append unique pairs
 * to a ContentDetailForDBSync list that the caller owns. Content blocks are walked recursively,
 * alongside assets, private assets and library items. The recursive walk also extends a master
 * link list and a list of content ids already visited, and both lists are shared across calls.
 * RunActualDatabaseSync reads the collected pairs and builds one DataSyncRequest, in preview or
 * regular mode, returning the statistics from running it. Collection has to finish before the sync
 * runs, because the request is built from the list as it stands at that moment.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.Sync.SyncServices;

namespace Jallavik.Sync.Communication
{
    using SiteCommunicationServiceReference;
    using Jallavik.Sync.SyncServices;
    using System.ServiceModel;
    using Jallavik.Sync.Framework;
    using Jallavik.Cms.Common;

    /// <summary>
    /// One content id and language pair queued for the content database sync.
    /// </summary>
    internal class ContentDetailForDBSync
    {
        public long ContentId { get; set; }
        public int ContentLanguage { get; set; }
    }

    internal static class ContentDBSyncHelper
    {
        /// <summary>
        /// Queues a criteria's pair only when both id and language are positive and that exact pair
        /// is not already in the list. For example, (42, 1033) added twice yields one entry, while
        /// (42, 1036) adds a second. The Exists check is a linear scan of the list.
        /// </summary>
        internal static void AddContentToDbSyncExecutionList(ContentSyncCriteria criteria, List<ContentDetailForDBSync> contentDetails)
        {
            if (criteria.ContentId > 0 && criteria.ContentLanguage > 0)
            {
                if (contentDetails.Exists(p => p.ContentId == criteria.ContentId && p.ContentLanguage == criteria.ContentLanguage) == false)
                {
                    contentDetails.Add(new ContentDetailForDBSync() { ContentId = criteria.ContentId, ContentLanguage = criteria.ContentLanguage });
                }
            }
        }

        /// <summary>
        /// Returns null and does nothing unless hasJallavikScope is true. Null counts as false.
        /// </summary>
        internal static DataSyncStatisticsList RunActualDatabaseSync(bool? hasJallavikScope, SiteConfigurationData siteConfigData, SiteConfigurationData remoteSiteConfigData,
            BasicSyncProfile profile, List<ContentDetailForDBSync> contentDetails)
        {
            DebugWriter.WriteLine("esync", "Entered");
            DataSyncStatisticsList retVal = null;

            if (hasJallavikScope == true)
            {
                try
                {
                    DebugWriter.WriteLine("esync", "hasJallavikScope has value...");

                    // The version comparison ignores case. A mismatch throws; the catch below
                    // records it as a failed content sync and then rethrows it.
                    if (siteConfigData.Version.ToLower() != remoteSiteConfigData.Version.ToLower())
                    {

                        throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + siteConfigData.Version
                            + " and remote version is " + remoteSiteConfigData.Version);

                    }

                    long profileId = 0;
                    // A SyncID that is not numeric leaves profileId at 0 instead of failing.
                    long.TryParse(profile.SyncID, out profileId);

                    DataSyncRequest req = null;

                    OptionalDataSyncRequestParams optionalParams = new OptionalDataSyncRequestParams();
                    // Ids and languages are projected into two separate string lists in the same
                    // order, so the nth id belongs with the nth language.
                    optionalParams.ContentIds = (from p in contentDetails
                                                 select p.ContentId.ToString()).ToList();

                    optionalParams.ContentLanguages = (from p in contentDetails
                                                       select p.ContentLanguage.ToString()).ToList();

                    optionalParams.LocalWebUri = profile.WebSitePath;
                    optionalParams.RemoteWebUri = profile.RemoteWebSitePath;
                    optionalParams.ProfileId = profileId;
                    optionalParams.UserId = profile.UserId;
                    optionalParams.UserTimeZone = profile.UserTimeZone;

                    DebugWriter.WriteLine("esync", "Creating content id and content language builders...");

                    StringBuilder contentIdBuilder = new StringBuilder();
                    StringBuilder contentLanguageBuilder = new StringBuilder();

                    // Builds comma-separated strings for logging and for the status record. For
                    // example, the pairs (5,1033) and (9,1033) give "5, 9" and "1033, 1033".
                    for (int i = 0; i < contentDetails.Count; i++)
                    {
                        if (i == 0)
                        {
                            contentIdBuilder.Append(contentDetails[i].ContentId.ToString());
                            contentLanguageBuilder.Append(contentDetails[i].ContentLanguage.ToString());
                        }
                        else
                        {
                            contentIdBuilder.Append(", " + contentDetails[i].ContentId.ToString());
                            contentLanguageBuilder.Append(", " + contentDetails[i].ContentLanguage.ToString());
                        }
                    }

                    DebugWriter.WriteLine("contentdp", "The content id's being passed are: " + contentIdBuilder.ToString());
                    DebugWriter.WriteLine("contentdp", "The content languages's being passed are: " + contentLanguageBuilder.ToString());

                    // The joined id string is saved under the RunningContentDBSync status before
                    // the request is built, so the status reflects the pending ids even if request
                    // creation then throws.
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.RunningContentDBSync, profile.RequestState.StatusInfo, StatusType.Primary, contentIdBuilder.ToString(), "");

                    // Preview mode uses the DependencyPreview scope provider and lists no real
                    // scopes. Regular mode uses CorrectDependentContent and limits the real scopes
                    // to Content. Both set the local site version parsed from the local
                    // configuration.
                    if (profile.PreviewMode)
                    {
                        DebugWriter.WriteLine("esync", "Configuring preview mode DB sync.");
                        var dataSyncRequestParameters = new CreateDataSyncRequestParameters(profile, optionalParams);

                        dataSyncRequestParameters.SetSiteProperties(siteConfigData, remoteSiteConfigData);

                        dataSyncRequestParameters.DBSyncScopeProvider = SyncScopeProvider.DependencyPreview;
                        dataSyncRequestParameters.LocalSiteVersion = CmsVersionParser.GetVersion(siteConfigData);
                        req = DBSyncHelper.CreateDataSyncRequest(dataSyncRequestParameters, profile);
                    }
                    else
                    {
                        DebugWriter.WriteLine("esync", "Configuring regular DB sync.");
                        var dataSyncRequestParameters = new CreateDataSyncRequestParameters(profile, optionalParams);

                        dataSyncRequestParameters.SetSiteProperties(siteConfigData, remoteSiteConfigData);

                        dataSyncRequestParameters.DBSyncScopeProvider = SyncScopeProvider.CorrectDependentContent;
                        dataSyncRequestParameters.RealDBSyncScopes = new List<SyncDBScope>();
                        dataSyncRequestParameters.RealDBSyncScopes.Add(SyncDBScope.Content);
                        dataSyncRequestParameters.LocalSiteVersion = CmsVersionParser.GetVersion(siteConfigData);
                        req = DBSyncHelper.CreateDataSyncRequest(dataSyncRequestParameters, profile);
                    }

                    DebugWriter.WriteLine("esync", "Created DataSyncRequest");

                    // The statistics from this run are the method's only non-null return value.
                    retVal = DBSyncHelper.RunDataSync(req, profile, "content");

                    DebugWriter.WriteLine("esync", "Finished running DataSync");

                }
                catch (Exception e)
                {
                    // Any failure, including the version mismatch, is logged and saved as
                    // ContentSyncFailed with the innermost exception's message. It is then
                    // rethrown, so callers still see it.
                    ConsoleWriter.WriteLine(e);

                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.ContentSyncFailed, profile.RequestState.StatusInfo, StatusType.Failure, "",
                        ExceptionReader.GetInnerMostError(e).Message);

                    throw;
                }
            }
            else
            {
                DebugWriter.WriteLine("esync", "hasJallavikScope has no value, skipping master content sync");
            }

            return retVal;
        }

        /// <summary>
        /// Walks content-block dependencies depth first. Each unvisited block is queued for the DB
        /// sync and marked visited, and its own dependencies are extracted. Its non-content-block
        /// links are appended to masterDependencyLinks, and the method then recurses on the new
        /// links. Because alreadySyncedContentIds carries over into deeper calls, a block is not
        /// entered again through a cycle.
        /// </summary>
        internal static void RecursiveContentBlockDBCallSimulation(List<ContentDependencyLink> dependencyLinks, List<ContentDependencyLink> masterDependencyLinks,
            ContentSyncCriteria criteria, BasicSyncProfile profile, List<long> alreadySyncedContentIds, ref int recursionDepthCounter,
            List<ContentDetailForDBSync> contentDetails)
        {
            DebugWriter.WriteLine("esync", "Entered");

            // A configured depth of 0 turns the limit off. Otherwise the counter is shared by
            // reference across the whole walk and only ever increases, so it caps the total number
            // of calls rather than the nesting depth. For example, with a limit of 3 the fourth
            // call returns at once.
            if (CommonConfig.DependencySyncRecursionDepth() != 0)
            {
                recursionDepthCounter++;

                if (recursionDepthCounter > CommonConfig.DependencySyncRecursionDepth())
                {
                    DebugWriter.WriteLine("esync", string.Format("Exiting as maximum recursion depth of {0} met.", recursionDepthCounter));
                    return;
                }
                else
                {
                    DebugWriter.WriteLine("esync", string.Format("Running {0} of {1} recursive DB sync calls.",
                        recursionDepthCounter, CommonConfig.DependencySyncRecursionDepth()));
                }
            }

            // A link qualifies only if it is flagged as a content block, has sync details, and its
            // first criteria id has not been visited. The filter runs once, before the loop
            // starts.
            List<ContentDependencyLink> contentBlockLinks = dependencyLinks.Where(p => p.IsContentBlock.HasValue && p.IsContentBlock.Value == true
                && p.ContentLinkDetail != null && p.ContentLinkDetail.SyncDetail != null && (!alreadySyncedContentIds.Contains(p.ContentLinkDetail.SyncDetail.CriteriaList[0].ContentId))).ToList();

            if (contentBlockLinks == null || contentBlockLinks.Count == 0)
            {
                DebugWriter.WriteLine("esync", "No content ids could be found which require a recursive run of the DB sync.");
                return;
            }

            for (int i = 0; i < contentBlockLinks.Count; i++)
            {
                try
                {
                    // Only the first criteria entry of each envelope is used, both for queuing and
                    // for the visited check.
                    ContentSyncEnvelope parameters = contentBlockLinks[i].ContentLinkDetail.SyncDetail;

                    AddContentToDbSyncExecutionList(parameters.CriteriaList[0], contentDetails);

                    // The id is marked visited before the recursive call, so a block that links
                    // back to this one is filtered out in the deeper call.
                    alreadySyncedContentIds.Add(parameters.CriteriaList[0].ContentId);

                    // Calculate the dependencies of the target content block.
                    ContentDetail contentDetailForSyncParams = ContentDetailExtractor.GetContentDetailForSyncParams(parameters.CriteriaList[0], parameters.SyncProfile, SiteDBCommonData.GetInstance());

                    // Reassigning the local parameter leaves the caller's list unchanged. The
                    // already materialised contentBlockLinks still drives this loop.
                    dependencyLinks = ContentDependencyExtractor.Process(contentDetailForSyncParams,
                        profile, SiteDBCommonData.GetInstance(), null, false);

                    List<ContentDependencyLink> nonContentBlockLinks = ContentDependencyFilter.GetNonContentBlockDependencies(dependencyLinks);

                    if (nonContentBlockLinks != null && nonContentBlockLinks.Count > 0)
                    {
                        masterDependencyLinks.AddRange(nonContentBlockLinks);
                    }


                    // Check if the target content block has other content block links, if it does then recursively call this function to take into account
                    // the other content blocks.
                    RecursiveContentBlockDBCallSimulation(dependencyLinks, masterDependencyLinks, criteria, profile, alreadySyncedContentIds, ref recursionDepthCounter, contentDetails);
                }
                catch (Exception e)
                {
                    // A failure on one block is written to the console and the loop continues with
                    // the next block. The id stays marked visited, so it is not retried later in
                    // the walk.
                    ConsoleWriter.WriteLine(e);
                }
            }
        }

        /// <summary>
        /// Queues DB sync pairs for public asset links first and then private asset links, applying
        /// the same per-link rules to both.
        /// </summary>
        internal static void SimulateAssetDependencyDBCall(List<ContentDependencyLink> dependencyLinks, List<ContentDetailForDBSync> contentDetails)
        {
            DebugWriter.WriteLine("esync", "Entered");

            List<ContentDependencyLink> assetLinks = ContentDependencyFilter.GetAssetsDependencies(dependencyLinks);

            SimulateDbSyncForAssetDependencies(assetLinks, contentDetails);

            List<ContentDependencyLink> privateAssetLinks = ContentDependencyFilter.GetPrivateAssetsDependencies(dependencyLinks);

            SimulateDbSyncForAssetDependencies(privateAssetLinks, contentDetails);
        }

        private static void SimulateDbSyncForAssetDependencies(List<ContentDependencyLink> assetLinks, List<ContentDetailForDBSync> contentDetails)
        {
            if (assetLinks != null && assetLinks.Count > 0)
            {
                for (int i = 0; i < assetLinks.Count; i++)
                {
                    // A link without sync details is skipped with a log line. Otherwise its first
                    // criteria pair is queued, subject to the positivity and duplicate checks in
                    // AddContentToDbSyncExecutionList.
                    if (assetLinks[i] == null || assetLinks[i].AssetLinkDetail == null || assetLinks[i].AssetLinkDetail.SyncDetail == null)
                    {
                        DebugWriter.WriteLine("dbsync", "Skipping as one of these is NULL: assetLinks[i], assetLinks[i].AssetLinkDetail OR assetLinks[i].AssetLinkDetail.SyncParameters. This can happen for a thumbnail.");
                        continue;
                    }
                    else
                    {
                        AddContentToDbSyncExecutionList(assetLinks[i].AssetLinkDetail.SyncDetail.CriteriaList[0], contentDetails);
                        continue;
                    }
                }
            }
            else
            {
                DebugWriter.WriteLine("esync", "No asset links could be found which require a DB sync.");
            }
        }


        /// <summary>
        /// A library link can carry several details, unlike an asset link. Each detail that has
        /// sync details contributes its first criteria pair. Null links and links with no details
        /// are skipped with a log line.
        /// </summary>
        internal static void SimulateDbSyncForLibraryDependencies(List<ContentDependencyLink> libraryLinks, List<ContentDetailForDBSync> contentDetails)
        {
            if (libraryLinks != null && libraryLinks.Count > 0)
            {
                for (int i = 0; i < libraryLinks.Count; i++)
                {
                    if (libraryLinks[i] == null || libraryLinks[i].LibraryLinkDetails == null || libraryLinks[i].LibraryLinkDetails.Count == 0)
                    {
                        DebugWriter.WriteLine("dbsync", "Skipping as one of these is NULL/ Zero: libraryLinks[i], libraryLinks[i].LibraryLinkDetails, libraryLinks[i].LibraryLinkDetails.Count. This can happen for a thumbnail.");
                    }
                    else
                    {
                        for (int k = 0; k < libraryLinks[i].LibraryLinkDetails.Count; k++)
                        {
                            if (libraryLinks[i].LibraryLinkDetails[k].SyncDetail == null)
                            {
                                DebugWriter.WriteLine("dbsync", "Skipping as libraryLinks[i].LibraryLinkDetails[k].SyncParameters = NULL");
                                continue;
                            }
                            else
                            {
                                AddContentToDbSyncExecutionList(libraryLinks[i].LibraryLinkDetails[k].SyncDetail.CriteriaList[0], contentDetails);
                            }
                        }
                    }
                }
            }
            else
            {
                DebugWriter.WriteLine("esync", "No library links could be found which require a DB sync.");
            }
        }
    }
}
