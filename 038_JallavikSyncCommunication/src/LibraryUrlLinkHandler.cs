/*
 * Classifies dependency links by looking up what kind of entity each URL points to, then records
 * the result on the link as a special folder type and a content block flag.
 * GetEntityTypeDetailsForUnknownLinks walks every link and chooses a source by sync direction: the
 * local database, the remote site communication service through a serialized peer action, or both
 * in that order. The local path retries with progressively trimmed URLs and remembers each URL it
 * has tried, so none is queried twice; after that it falls back to URL prefix rules. Every lookup
 * hit goes through UpdateLinkWithEntityType, which will not overwrite a link already typed as one
 * of the folders in _skippedSpecialFolders.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.Sync.SyncServices;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Jallavik.FileSync.Common;
using DataConfiguration = Jallavik.FileSync.Common.DataConfiguration;

namespace Jallavik.Sync.Communication
{
    internal static class LibraryUrlLinkHandler
    {
        /// <summary>
        /// Folder types treated as already decided: a link carrying one of these keeps its type
        /// when UpdateLinkWithEntityType runs. ImageLibrary, IdentifiedLibrary and ContentDesigner
        /// are not in the set, so a later lookup, such as the remote pass after the local one, can
        /// overwrite them.
        /// </summary>
        private static List<FolderToSync> _skippedSpecialFolders;

        static LibraryUrlLinkHandler()
        {
            _skippedSpecialFolders = new List<FolderToSync>();
            _skippedSpecialFolders.Add(FolderToSync.None);
            _skippedSpecialFolders.Add(FolderToSync.Workarea);
            _skippedSpecialFolders.Add(FolderToSync.Templates);
            _skippedSpecialFolders.Add(FolderToSync.Library);
            _skippedSpecialFolders.Add(FolderToSync.DocumentLibrary);
        }

        /// <summary>
        /// Every link in the list is processed, whatever its current type. Links whose type is in
        /// the skipped set keep that type even when a lookup hits.
        /// </summary>
        internal static void GetEntityTypeDetailsForUnknownLinks(
            BasicSyncProfile parameters,
            List<ContentDependencyLink> links,
            ISiteDBCommonData siteDbCommonData)
        {
            try
            {
                if (siteDbCommonData == null)
                {
                    DebugWriter.WriteLine("contentdp", "Cannot proceed further as siteDbCommonData is NULL.");
                    return;
                }

                DataConfiguration.SiteDbConfigurationList siteDbSetList = siteDbCommonData.SiteDbConfigList;
                // Each link has its own try block, so an exception while classifying one link is
                // logged and the loop continues. The outer catch covers failures such as a null
                // links list.
                for (int i = 0; i < links.Count; ++i)
                {
                    try
                    {
                        // Direction choice matches the library parser: local, remote, or local
                        // then remote. Other values leave the link untouched.
                        if (parameters.SyncDirection == SyncDirection.LocalToRemote)
                        {
                            GetEntityTypeDetailsFromLocalDB(parameters, siteDbCommonData, links[i], siteDbSetList);
                        }
                        else if (parameters.SyncDirection == SyncDirection.RemoteToLocal)
                        {
                            GetEntityTypeDetailsFromRemoteDB(parameters, siteDbCommonData, links[i], siteDbSetList);
                        }
                        else if (parameters.SyncDirection == SyncDirection.BiDirectional)
                        {
                            GetEntityTypeDetailsFromLocalDB(parameters, siteDbCommonData, links[i], siteDbSetList);
                            GetEntityTypeDetailsFromRemoteDB(parameters, siteDbCommonData, links[i], siteDbSetList);
                        }
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex);
                    }
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        private static void GetEntityTypeDetailsFromRemoteDB(BasicSyncProfile syncParams, 
            ISiteDBCommonData siteDbCommonData, ContentDependencyLink link,
            DataConfiguration.SiteDbConfigurationList siteDbSetList)
        {
            DebugWriter.WriteLine("contentdp", "Entered");
            ISiteCommunicationChannel channel = null;
            byte[] entities = null;
            // The peer action receives its arguments as one serialized object array, in this
            // order: full link URL, remote connection info, remote site path.
            object[] args = new object[] { link.FullLinkUrl, syncParams.RemoteConnectionInfo, syncParams.RemoteSitePath };
            GetUrlEntityTypeEntity entity = null;
            string syncCommunicationUrl = ServerUrlParser.GetSiteCommServiceUrl(syncParams.RemoteUrl);
            DebugWriter.WriteLine("contentdp", String.Format("Executing ExecuteActionOnPeerService() on URL: {0}", syncCommunicationUrl));
            if (EnvironmentHelper.IsLocalServerCall(syncCommunicationUrl))
            {
                // Call a local method, without incurring WCF overhead.
                // Note: this local method also does not decompress results.
                SiteCommunicationService localCommunicationChannel = new SiteCommunicationService();
                // The action name string tells the peer service which handler to run, and the
                // result comes back as serialized bytes.
                entities = localCommunicationChannel.ExecuteActionOnPeerService("GetUrlEntityTypeHandler", BinaryObjectSerializer<Object>.Serialize(args));
            }
            else
            {
                ChannelManager<ISiteCommunicationChannel> remoteChannel = new ChannelManager<ISiteCommunicationChannel>();
                try
                {
                    channel = remoteChannel.GetNonStreamedChannel(syncCommunicationUrl);
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    entities = channel.ExecuteActionOnPeerService("GetUrlEntityTypeHandler", BinaryObjectSerializer<Object>.Serialize(args));
                }
                finally
                {
                    // Close runs even when the call throws; the exception then reaches the
                    // caller's per-link catch.
                    remoteChannel.Close();
                }
            }
            if (entities != null)
            {
                // A null byte array or a null deserialized entity leaves the link unchanged.
                entity = BinaryObjectSerializer<GetUrlEntityTypeEntity>.Deserialize(entities);
                if (entity != null)
                {
                    UpdateLinkWithEntityType(link, entity);
                }
            }
            DebugWriter.WriteLine("contentdp", "entity was NULL.");
        }

        private static void GetEntityTypeDetailsFromLocalDB(BasicSyncProfile syncParams,
            ISiteDBCommonData siteDbCommonData, ContentDependencyLink link,
            DataConfiguration.SiteDbConfigurationList siteDbSetList)
        {
            string connectionName = null;
            // Without a connection string name for the local site, nothing is queried and the link
            // keeps its state.
            if (siteDbCommonData.GetConnStringName(syncParams.ConnectionInfo, syncParams.SitePath, out connectionName))
            {
                // Records every URL value sent to the query, so each candidate is tried at most
                // once per link.
                List<string> processList = new List<string>();
                GetUrlEntityTypeHandler queryHandle = new GetUrlEntityTypeHandler();
                GetUrlEntityTypeParameter queryParams = new GetUrlEntityTypeParameter();
                // The connection name is set once; only LinkUrl changes between attempts.
                queryParams.ConnectionStringName = connectionName;
                queryParams.LinkUrl = link.FullLinkUrl;
                // The first attempt uses the full link URL as it is. A hit with at least one
                // record applies the first record and stops.
                GetUrlEntityTypeResult result = queryHandle.Execute(queryParams);
                processList.Add(queryParams.LinkUrl);
                // PRIMARY QUERY ATTEMPT QUERY:
                // ("......") http://[/folder_path]<file_path>
                if (result.IsSuccessful() && result.Records.Count > 0)
                {
                    UpdateLinkWithEntityType(link, result.Records[0]);
                    return;
                }

                // All retries and prefix rules below apply only to URLs starting with "/". Other
                // URLs stop after the first attempt.
                if(link.FullLinkUrl.StartsWith("/"))
                {
                    DebugWriter.WriteLine("contentdp", String.Format("Could not find library row match for: {0}", queryParams.LinkUrl));
                    try
                    {
                        if (link.FullLinkUrl.Length > 0)
                        {
                            // Drops the leading slash, so "/uploadedfiles/a.pdf" becomes
                            // "uploadedfiles/a.pdf". A URL of just "/" becomes an empty string,
                            // which is still queried because it was not tried before.
                            queryParams.LinkUrl = link.FullLinkUrl.Substring(1, link.FullLinkUrl.Length - 1);
                        }
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex);
                    }
                    if (processList.Contains(queryParams.LinkUrl))
                    {
                        return;
                    }
                    result = queryHandle.Execute(queryParams);
                    processList.Add(queryParams.LinkUrl);
                    // SECONDARY QUERY ATTEMPT QUERY:
                    // "......" <file_path>
                    if (result.IsSuccessful() && result.Records.Count > 0)
                    {
                        UpdateLinkWithEntityType(link, result.Records[0]);
                        return;
                    }

                    DebugWriter.WriteLine("contentdp", String.Format("Could not find library row match for: {0}", queryParams.LinkUrl));
                    // The next attempt uses the link's file name with its query string. If there
                    // is no file name, the method stops here without applying the prefix rules.
                    string fileName = link.GetFileNameWithQueryString();
                    if (String.IsNullOrEmpty(fileName))
                    {
                        return;
                    }
                    // Drops the first character of the file name whatever it is; for example,
                    // "/a.png?v=2" becomes "a.png?v=2".
                    queryParams.LinkUrl = fileName.Substring(1, fileName.Length - 1);
                    if (processList.Contains(queryParams.LinkUrl))
                    {
                        return;
                    }
                    result = queryHandle.Execute(queryParams);
                    processList.Add(queryParams.LinkUrl);
                    // TERTIARY QUERY ATTEMPT QUERY:
                    // ("......") <file_path>
                    if (result.IsSuccessful() && result.Records.Count > 0)
                    {
                        UpdateLinkWithEntityType(link, result.Records[0]);
                        return;
                    }
                    DebugWriter.WriteLine("contentdp", String.Format("Could not find library row match for: {0}", queryParams.LinkUrl));
                    if (String.IsNullOrEmpty(link.GetFileNameWithQueryString()))
                    {
                        DebugWriter.WriteLine("contentdp", "Cannot process null or empty file name.");
                        return;
                    }
                    // This attempt runs only when the file name starts with "/" and its form
                    // without the slash has not been queried yet.
                    if (link.GetFileNameWithQueryString().StartsWith("/") &&
                        !processList.Contains(link.GetFileNameWithQueryString().Substring(1)))
                    {
                        queryParams.LinkUrl = link.GetFileNameWithQueryString().Substring(1,
                            link.GetFileNameWithQueryString().Length - 1);
                        if (processList.Contains(queryParams.LinkUrl))
                        {
                            return;
                        }
                        result = queryHandle.Execute(queryParams);
                        processList.Add(queryParams.LinkUrl);
                        // QUADRENARY QUERY ATTEMPT QUERY:
                        // "......" <file_path>
                        if (result.IsSuccessful() && result.Records.Count > 0)
                        {
                            UpdateLinkWithEntityType(link, result.Records[0]);
                            return;
                        }
                    }

                    // We need to identify links that are handled via special DMS based logic - so we can ignore circular
                    // content links later on, for example - if an XML points to a user image by its URL, we do not want to
                    // identify this as a circular content reference - but rather a legitimate library link.
                    if (link.SpecialFolderType == null)
                    {
                        // Each prefix rule runs only while the type is still null, so the first
                        // matching rule wins, and ToLower makes the match case-insensitive. The
                        // downloadasset page anywhere in the URL, or a /assets/0/ or
                        // /privateassets/0/ prefix, gives ImageLibrary. A /uploadedfiles/ or
                        // /uploadedimages/ prefix gives ContentDesigner. Every rule clears the
                        // content block flag. For example, "/UploadedImages/logo.png" lowercases
                        // to match "/uploadedimages/" and becomes ContentDesigner.
                        if (link.FullLinkUrl.ToLower().IndexOf("/workarea/downloadasset.aspx") > -1)
                        {
                            link.SpecialFolderType = FolderToSync.ImageLibrary;
                            link.IsContentBlock = false;
                        }
                    }

                    if (link.SpecialFolderType == null)
                    {
                        if (link.FullLinkUrl.ToLower().StartsWith("/assets/0/"))
                        {
                            link.SpecialFolderType = FolderToSync.ImageLibrary;
                            link.IsContentBlock = false;
                        }
                    }

                    if (link.SpecialFolderType == null)
                    {
                        if (link.FullLinkUrl.ToLower().StartsWith("/privateassets/0/"))
                        {
                            link.SpecialFolderType = FolderToSync.ImageLibrary;
                            link.IsContentBlock = false;
                        }
                    }

                    if (link.SpecialFolderType == null)
                    {
                        if (link.FullLinkUrl.ToLower().StartsWith("/uploadedfiles/"))
                        {
                            link.SpecialFolderType = FolderToSync.ContentDesigner;
                            link.IsContentBlock = false;
                        }
                    }

                    if (link.SpecialFolderType == null)
                    {
                        if (link.FullLinkUrl.ToLower().StartsWith("/uploadedimages/"))
                        {
                            link.SpecialFolderType = FolderToSync.ContentDesigner;
                            link.IsContentBlock = false;
                        }
                    }
                }
            }
        }

        private static void UpdateLinkWithEntityType(ContentDependencyLink link, GetUrlEntityTypeEntity entity)
        {
            DebugWriter.WriteLine("contentdp", "Entered");
            // A type from the skipped set wins over the lookup result; Library and DocumentLibrary
            // links, for instance, keep their type.
            if (link.SpecialFolderType != null)
            {
                if(_skippedSpecialFolders.Contains((FolderToSync)link.SpecialFolderType))
                {
                    DebugWriter.WriteLine("contentdp", "Returning as the entity type has already been determined and set.");
                    return;
                }
            }
            // A null or Unknown entity type is ignored and the link is left unchanged.
            if (entity.EntityTypeValue == null || entity.EntityTypeValue == GetUrlEntityTypeEntity.EntityType.Unknown)
            {
                DebugWriter.WriteLine("contentdp", "Returning as the entity type value was unknown.");
                return;
            }
            // AssetData maps to ImageLibrary, ContentBlock to IdentifiedLibrary with the content
            // block flag set, and ContentDesigner to ContentDesigner. The flag is cleared for the
            // two non-block types, and any other entity type leaves the link unchanged.
            switch ((GetUrlEntityTypeEntity.EntityType)entity.EntityTypeValue)
            {
                case GetUrlEntityTypeEntity.EntityType.AssetData:
                    // This is an image asset with a url similar to: http://[asset_path]
                    link.SpecialFolderType = FolderToSync.ImageLibrary;
                    link.IsContentBlock = false;
                    break;
                case GetUrlEntityTypeEntity.EntityType.ContentBlock:
                    link.SpecialFolderType = FolderToSync.IdentifiedLibrary;
                    link.IsContentBlock = true;
                    break;
                case GetUrlEntityTypeEntity.EntityType.ContentDesigner:
                    link.SpecialFolderType = FolderToSync.ContentDesigner;
                    link.IsContentBlock = false;
                    break;
            }
            DebugWriter.WriteLine("contentdp", String.Format("The updated link detail is: {0}", StateExtractor.GetPropertyValues(link, 300, TraceLevel.MethodLevel)), TraceLevel.MethodLevel);
        }
    }
}
