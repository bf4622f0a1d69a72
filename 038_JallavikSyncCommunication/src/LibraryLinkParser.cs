/*
 * Fills in library details for dependency links whose special folder type marks them as library,
 * document library or content designer links. ParseLibraryLinks checks for site DB data,
 * HandleDirectLibraryLinks filters the links, and PopulateLibraryLinkDetails picks a source by
 * sync direction: a local database query, a call to the remote site communication service, or both
 * in that order. Each successful lookup writes a fresh LibraryLinkDetails list onto the link
 * through PopulateLibraryLinkDetailFromResultSet. Both lookups skip links whose list already has
 * entries, so in a bidirectional run the remote pass only fills links the local pass left empty.
 * Exceptions are logged and not rethrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.Sync.SyncServices;
using Jallavik.FileSync.Common;
using DataConfiguration = Jallavik.FileSync.Common.DataConfiguration;

namespace Jallavik.Sync.Communication
{
    internal static class LibraryLinkParser
    {
        /// <summary>
        /// Entry point for the parse. Any exception from the filtering or the lookups, including
        /// one from a null links list, is written to the console and swallowed, so the caller gets
        /// no failure signal and links may be left without details.
        /// </summary>
        internal static void ParseLibraryLinks(BasicSyncProfile parameters, List<ContentDependencyLink> links, ISiteDBCommonData siteDbCommonData)
        {
            try
            {
                if (siteDbCommonData == null)
                {
                    DebugWriter.WriteLine("contentdp", "Cannot proceed further as siteDbCommonData is NULL.");
                    return;
                }

                HandleDirectLibraryLinks(parameters, links, siteDbCommonData);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        private static void HandleDirectLibraryLinks(BasicSyncProfile parameters, List<ContentDependencyLink> links, ISiteDBCommonData siteDbCommonData)
        {
            // Keeps only links with a special folder type of Library, DocumentLibrary or
            // ContentDesigner, and drops links that have no type. The filtered list holds the same
            // link objects, so details set on them later are visible through the caller's list.
            var libraryLinks = links.Where(p => p.SpecialFolderType.HasValue && ((p.SpecialFolderType.Value == FolderToSync.Library) ||
                (p.SpecialFolderType.Value == FolderToSync.DocumentLibrary) || (p.SpecialFolderType.Value == FolderToSync.ContentDesigner))).ToList();
            if (libraryLinks == null || libraryLinks.Count == 0)
            {
                DebugWriter.WriteLine("esync", "No direct library links were found.");
                return;
            }

            PopulateLibraryLinkDetails(parameters, libraryLinks, siteDbCommonData);
        }

        private static void PopulateLibraryLinkDetails(BasicSyncProfile parameters, List<ContentDependencyLink> libraryLinks, ISiteDBCommonData siteDbCommonData)
        {
            DataConfiguration.SiteDbConfigurationList siteDbSetList = siteDbCommonData.SiteDbConfigList;

            // Determine the sync details' URL and connection from the current operation being performed:
            if (parameters.SyncDirection == SyncDirection.LocalToRemote)
            {
                // Direction selects the source: local to remote reads the local database, remote
                // to local asks the remote site, and bidirectional does local first and then
                // remote. Any other direction value leaves every link untouched.
                GetLibraryDetailsFromLocalDB(parameters, libraryLinks, siteDbCommonData, siteDbSetList);
            }
            else if (parameters.SyncDirection == SyncDirection.RemoteToLocal)
            {
                GetLibraryDetailsFromRemoteDB(parameters, libraryLinks, siteDbCommonData, siteDbSetList);
            }
            else if (parameters.SyncDirection == SyncDirection.BiDirectional)
            {
                GetLibraryDetailsFromLocalDB(parameters, libraryLinks, siteDbCommonData, siteDbSetList);
                GetLibraryDetailsFromRemoteDB(parameters, libraryLinks, siteDbCommonData, siteDbSetList);
            }
        }

        private static void GetLibraryDetailsFromRemoteDB(BasicSyncProfile parameters, List<ContentDependencyLink> libraryLinks, ISiteDBCommonData siteDbCommonData, 
            DataConfiguration.SiteDbConfigurationList siteDbSetList)
        {
            DebugWriter.WriteLine("contentdp", "Entered");
            ISiteCommunicationChannel channel = null;
            GetLibraryDetailFromUrlEntity[] entities = null;
            // The service URL is derived once from the remote URL and reused for every link in the
            // loop.
            string syncCommunicationUrl = ServerUrlParser.GetSiteCommServiceUrl(parameters.RemoteUrl);
            for (int i = 0; i < libraryLinks.Count; ++i)
            {
                try
                {
                    // If we already have library data for this link, do not retrieve it again:
                    if (libraryLinks[i].LibraryLinkDetails != null && libraryLinks[i].LibraryLinkDetails.Count > 0)
                    {
                        continue;
                    }

                    DebugWriter.WriteLine("contentdp", String.Format("Executing GetLibraryDetailFromUrl() on URL: {0}", syncCommunicationUrl));
                    if (EnvironmentHelper.IsLocalServerCall(syncCommunicationUrl))
                    {
                        // Call a local method, without incurring WCF overhead.
                        // Note: this local method also does not decompress results.
                        SiteCommunicationService localCommunicationChannel = new SiteCommunicationService();
                        // In-process call, with the query string stripped from the URL before
                        // lookup. LanguageId.Value throws when the parent content has no language,
                        // and the per-link catch logs that and moves on to the next link.
                        entities = localCommunicationChannel.GetLibraryDetailsFromUrl(libraryLinks[i].ParentContent.LanguageId.Value,
                            libraryLinks[i].GetUrlWithoutQueryString(), parameters.RemoteConnectionInfo, parameters.RemoteSitePath);
                    }
                    else
                    {
                        // A new channel manager is created for each link. Close in the finally
                        // block runs even when the call throws, and the counter is bumped once per
                        // remote call made after a channel is obtained.
                        ChannelManager<ISiteCommunicationChannel> remoteChannel = new ChannelManager<ISiteCommunicationChannel>();
                        try
                        {
                            channel = remoteChannel.GetNonStreamedChannel(syncCommunicationUrl);
                            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                            entities = channel.GetLibraryDetailsFromUrl(libraryLinks[i].ParentContent.LanguageId.Value,
                                libraryLinks[i].GetUrlWithoutQueryString(), parameters.RemoteConnectionInfo, parameters.RemoteSitePath);
                        }
                        finally
                        {
                            remoteChannel.Close();
                        }
                    }
                    // A null or empty result leaves the link's details unchanged, so a later pass
                    // can still fill them.
                    if (entities != null && entities.Length > 0)
                    {
                        DebugWriter.WriteLine("contentdp", String.Format("Retrieved {0} entities.", entities.Length));
                        PopulateLibraryLinkDetailFromResultSet(libraryLinks[i], new List<GetLibraryDetailFromUrlEntity>(entities), parameters);
                    }
                    else
                    {
                        DebugWriter.WriteLine("contentdp", "entity was NULL.");
                    }
                }
                catch (Exception ex)
                {
                    // The per-link catch keeps one failing link from stopping the rest of the
                    // loop.
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }

        private static void GetLibraryDetailsFromLocalDB(BasicSyncProfile parameters, List<ContentDependencyLink> libraryLinks, ISiteDBCommonData siteDbCommonData, 
            DataConfiguration.SiteDbConfigurationList siteDbSetList)
        {
            string connectionName = null;
            // When no connection string name is found for the local connection info and site path,
            // no link is looked up at all.
            if (siteDbCommonData.GetConnStringName(parameters.ConnectionInfo, parameters.SitePath, out connectionName))
            {
                // The handler and parameter object are shared across the loop. The connection name
                // is set once, while language and URL are overwritten for each link.
                GetLibraryDetailFromUrlHandler queryHandle = new GetLibraryDetailFromUrlHandler();
                GetLibraryDetailFromUrlParameter queryParams = new GetLibraryDetailFromUrlParameter();
                queryParams.ConnectionStringName = connectionName;
                for (int i = 0; i < libraryLinks.Count; ++i)
                {
                    try
                    {
                        // If we already have library data for this link, do not retrieve it again:
                        if (libraryLinks[i].LibraryLinkDetails != null && libraryLinks[i].LibraryLinkDetails.Count > 0)
                        {
                            continue;
                        }

                        queryParams.LibraryItemLanguage = libraryLinks[i].ParentContent.LanguageId;
                        queryParams.LibraryFileUrl = libraryLinks[i].GetUrlWithoutQueryString();
                        GetLibraryDetailFromUrlResult result = queryHandle.Execute(queryParams);
                        // Only a successful result with at least one record populates the link;
                        // otherwise its details stay as they were.
                        if (result.IsSuccessful() && result.Records.Count > 0)
                        {
                            PopulateLibraryLinkDetailFromResultSet(libraryLinks[i], result.Records, parameters);
                        }
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex);
                    }
                }
            }
        }

        private static void PopulateLibraryLinkDetailFromResultSet(ContentDependencyLink link, List<GetLibraryDetailFromUrlEntity> entities, BasicSyncProfile parameters)
        {
            // Replaces any existing list, with capacity set to the entity count. For example,
            // three entities yield up to three LibraryDetail entries, each with that entity's
            // ContentId and the parent content's language.
            link.LibraryLinkDetails = new List<LibraryDetail>(entities.Count);
            for (int i = 0; i < entities.Count; ++i)
            {
                try
                {
                    LibraryDetail library = new LibraryDetail();
                    library.ContentId = entities[i].ContentId;
                    library.LanguageId = link.ParentContent.LanguageId;
                    library.PopulateSyncParameters(parameters);
                    link.LibraryLinkDetails.Add(library);
                }
                catch (Exception ex)
                {
                    // A failing entity is logged and omitted, so the list can end up shorter than
                    // the entity list.
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }
    }
}
