/*
 * Resolves alias targets for dependency links that are not known content blocks, rewriting each
 * link's URL and attaching alias metadata. ExtractAliasTargetUrls filters the links and, for each
 * one, picks a local lookup, a remote lookup or local-then-remote, depending on the profile's sync
 * direction. The local path runs a query handler against a connection string resolved from the
 * profile. The remote path serializes a parameter array for the peer's site communication service,
 * calling it in-process when the URL is this server and over a channel otherwise. Both paths end
 * in ParseDBValuesIntoLink, which updates the link in place.
 */
using Jallavik.FileSync.Common;
using DataConfiguration = Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.Sync.SyncServices;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// AliasTargetUrlExtractor exposes API to extract target alias urls for that site only.
    /// </summary> 
    internal static class AliasTargetUrlExtractor
    {
        internal static void ExtractAliasTargetUrls(BasicSyncProfile syncParams, List<ContentDependencyLink> links, ISiteDBCommonData siteDbCommonData)
        {
            // The outer catch logs any failure, such as a null links list or profile, and returns
            // without rethrowing, so callers never see an exception from here.
            try
            {
                if (siteDbCommonData == null)
                {
                    DebugWriter.WriteLine("contentdp", "Cannot proceed further as siteDbCommonData is NULL.");
                    return;
                }

                DataConfiguration.SiteDbConfigurationList siteDbSetList = siteDbCommonData.SiteDbConfigList;

                // A link qualifies when SpecialFolderType or IsContentBlock is null, or when
                // IsContentBlock is false; a link with both values set and IsContentBlock true is
                // skipped. ToList takes a snapshot so the loop can index it while links are
                // updated.
                List<ContentDependencyLink> unknownLinks = links.Where(p => p.SpecialFolderType == null || p.IsContentBlock == null || p.IsContentBlock == false).ToList();
                // An empty filter result ends the method here, before any lookup.
                if (unknownLinks == null || unknownLinks.Count == 0)
                {
                    DebugWriter.WriteLine("contentdp", "Cannot proceed further as siteDbCommonData is NULL.");
                    return;
                }

                DebugWriter.WriteLine("contentdp", String.Format("Found {0} unknown links.", unknownLinks.Count));

                // This part assumes that both the sites are aware of how are they connected. ConnectionInfo is maintained perfect and RemotePath is properly setup.
                for (int idx = 0; idx < unknownLinks.Count; idx++)
                {
                    // A per-link try means one failed lookup is logged with that link's URL and
                    // the loop moves on to the next link.
                    try
                    {
                        // Process local connection first. This will give us the AliasTargetUrls from Local Database. The carries the advantage of extracting the
                        // AliasDetails from local DB if possible.
                        if (syncParams.SyncDirection == SyncDirection.Local2Remote)
                        {
                            ExtractAliasTargetFromLocalDB(syncParams, siteDbCommonData, unknownLinks[idx], siteDbSetList);
                        }
                        else if (syncParams.SyncDirection == SyncDirection.Remote2Local)
                        {
                            ExtractAliasTargetFromRemoteDB(syncParams, siteDbCommonData, unknownLinks[idx], siteDbSetList);
                        }
                        else if (syncParams.SyncDirection == SyncDirection.Bidirectional)
                        {
                            // In bidirectional mode the local database is tried first and the
                            // remote site is queried only if the local lookup found nothing. A
                            // sync direction outside these three values leaves the link untouched.
                            ExtractAliasTargetFromLocalDB(syncParams, siteDbCommonData, unknownLinks[idx], siteDbSetList);

                            // A non-null AliasLinkDetail marks a successful lookup, because
                            // ParseDBValuesIntoLink always assigns a new one when it runs.
                            if (unknownLinks[idx].AliasLinkDetail != null)
                            {
                                continue;
                            }

                            ExtractAliasTargetFromRemoteDB(syncParams, siteDbCommonData, unknownLinks[idx], siteDbSetList);
                        }
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex);
                        DebugWriter.WriteLine("contentdp", String.Format("Problem extracting target alias for link {0}", unknownLinks[idx].FullLinkUrl));
                    }
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        #region target alias extractors.

        /// <summary>
        /// ExtractAliasTargetFromRemoteDB while talking to remote site using WCF. Please note, that we are using proxy to query remote database.
        /// 
        /// That means, we are not touching the file and then extracting the target alias. Query is done against remote database using WCF request.
        /// 
        /// This gives us advantage of extracting AliasDetails in a single shot.
        /// </summary>
        private static void ExtractAliasTargetFromRemoteDB(BasicSyncProfile syncParams, ISiteDBCommonData siteDbCommonData, ContentDependencyLink unknownLink, DataConfiguration.SiteDbConfigurationList siteDbSetList)
        {
            DebugWriter.WriteLine("contentdp", "Entered");
            // The remote lookup is keyed by the link's file name, while the local lookup uses the
            // whole link URL.
            if (String.IsNullOrEmpty(unknownLink.GetFileName()))
            {
                DebugWriter.WriteLine("contentdp", "FileName is NULL.");
                return;
            }

            ISiteCommunicationChannel channel = null;

            GetAliasTargetDetailsResult result = new GetAliasTargetDetailsResult();
            GetAliasTargetDetailsEntity entity = null;

            byte[] data = null;

            // The array is serialized as-is, so element order and types carry meaning. A missing
            // language id is sent as -1 (int) and a missing site id as -1L (long).
            object[] parameters = 
            {
                unknownLink.GetFileName(),
                (unknownLink.ParentContent.LanguageId.HasValue) ? unknownLink.ParentContent.LanguageId.Value : -1,
                (unknownLink.ParentContent.SiteId.HasValue) ? unknownLink.ParentContent.SiteId.Value : -1L,
                syncParams.RemoteConnectionInfo,
                syncParams.RemoteSitePath
            };
            String serviceUrl = ServerUrlParser.GetSiteCommServiceUrl(syncParams.RemoteUrl);
            DebugWriter.WriteLine("contentdp", String.Format("Executing GetAliasTargetDetails() on URL: {0}", serviceUrl));

            // When the service URL resolves to this server, the service class is created directly,
            // with no channel and no remote-call counter increment.
            if (EnvironmentHelper.IsLocalServerCall(serviceUrl))
            {
                SiteCommunicationService service = new SiteCommunicationService();
                data = service.ExecuteActionOnPeerService("GetAliasTargetDetails", BinaryObjectSerializer<object>.Serialize(parameters));
            }
            else
            {
                ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();

                // The finally block closes the channel manager even when the call throws. The
                // exception still propagates to the per-link catch in the caller.
                try
                {
                    channel = channelManager.GetNonStreamedChannel(serviceUrl);
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    data = channel.ExecuteActionOnPeerService("GetAliasTargetDetails", BinaryObjectSerializer<object>.Serialize(parameters));
                }
                finally
                {
                    channelManager.Close();
                }
            }

            // A null response, or a payload that deserializes to null, leaves the link unchanged.
            if (data != null)
            {
                entity = BinaryObjectSerializer<GetAliasTargetDetailsEntity>.Deserialize(data);
                if (entity != null)
                {
                    ParseDBValuesIntoLink(entity, unknownLink);
                }
            }
            DebugWriter.WriteLine("contentdp", "entity was NULL.");
        }

        /// <summary>
        /// ExtractAliasTargetFromLocalDB while talking to database directly.
        /// </summary>
        private static void ExtractAliasTargetFromLocalDB(BasicSyncProfile syncParams, ISiteDBCommonData siteDbCommonData, ContentDependencyLink unknownLink, DataConfiguration.SiteDbConfigurationList siteDbSetList)
        {
            string connStringName = null;
            // If no connection string name can be resolved from the profile, the link is left
            // unchanged.
            if (ConnStringHelper.GetConnStringName(siteDbCommonData, syncParams.ConnectionInfo, syncParams.SitePath, out connStringName))
            {
                GetAliasTargetDetailsHandler qhand = new GetAliasTargetDetailsHandler();
                GetAliasTargetDetailsParameter qParams = new GetAliasTargetDetailsParameter();
                qParams.ConnectionStringName = connStringName;
                // Leading slashes are removed from the alias before querying, e.g. "/products/a"
                // becomes "products/a".
                qParams.AliasName = unknownLink.FullLinkUrl.TrimStart('/');
                qParams.LanguageId = unknownLink.ParentContent.LanguageId;
                qParams.SiteId = unknownLink.ParentContent.SiteId;
                GetAliasTargetDetailsResult retVal = qhand.Execute(qParams);
                // Only the first returned record is applied; any further matches are ignored.
                if (retVal.IsSuccessful() && retVal.Records.Count > 0)
                {
                    ParseDBValuesIntoLink(retVal.Records[0], unknownLink);
                }
            }
        }

        #endregion target alias extractors.


        #region helpers

        /// <summary>
        /// ParseDBValuesIntoLink parses the resulting entity into ContentDependencyLink object.
        /// </summary>
        private static void ParseDBValuesIntoLink(GetAliasTargetDetailsEntity entity, ContentDependencyLink unknownLink)
        {
            // FullLinkUrl is overwritten with the target URL, so the alias URL is no longer held
            // on the link afterwards. Any existing AliasLinkDetail is replaced with a new object.
            unknownLink.FullLinkUrl = entity.AliasTargetUrl;

            unknownLink.AliasLinkDetail = new AliasDetail();
            unknownLink.AliasLinkDetail.AliasTargetUrl = entity.AliasTargetUrl;
            unknownLink.AliasLinkDetail.AliasTypeId = entity.AliasTypeId;
            unknownLink.AliasLinkDetail.Enabled = entity.Enabled;
            unknownLink.AliasLinkDetail.QueryString = entity.QueryString;
            unknownLink.AliasLinkDetail.QueryStringAction = entity.QueryStringAction;
        }
        #endregion
    }
}
