/*
 * Fills in sync details for content-block dependency links that do not yet have any.
 * ParseEmbeddedContentBlocks selects those links and passes each one to HandleContentBlockLink.
 * That method reads the block's content id from the link's query string. Depending on the
 * profile's sync direction, it then looks the content up in a local database through a handler, on
 * the remote site through the site communication service, or both. Both kinds of lookup end in
 * UpdateContentLinkWithContentSyncParameters, which attaches a sync profile and criteria to a
 * link. Extra links collected along the way are appended to the caller's list only after every
 * selected link has been handled.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;

using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;

using Jallavik.Sync.Communication.SiteCommunicationServiceReference;

namespace Jallavik.Sync.Communication
{
    internal static class EmbeddedContentBlockParser
    {
        internal static void ParseEmbeddedContentBlocks(BasicSyncProfile parameters,
            List<ContentDependencyLink> links, ISiteDBCommonData siteDbCommonData)
        {
            // Any exception, including one from a remote call, is logged together with the inputs
            // and stops processing of the remaining links. Links handled before it keep their
            // details, but the collected extras are not appended.
            try
            {
                if (siteDbCommonData == null)
                {
                    DebugWriter.WriteLine("contentdp", "Cannot proceed further as siteDbCommonData is NULL.");
                    return;
                }

                // Only links flagged as content blocks whose detail is still null are selected, so
                // links that already have a detail are left untouched.
                var contentBlockLinks = links.Where(p => (p.IsContentBlock != null) && (p.IsContentBlock.Value == true) && (p.ContentLinkDetail == null)).ToList();

                DebugWriter.WriteLine("contentdp", string.Format("Found {0} content block dependencies", contentBlockLinks.Count));

                if ((contentBlockLinks == null) || (contentBlockLinks.Count == 0))
                    return;

                var extraContentBlockLinks = new List<ContentDependencyLink>();

                // The loop runs over the separate filtered list, and extras go into their own
                // list, so the caller's list is never changed while it is being processed.
                for (int index = 0; index < contentBlockLinks.Count; index++)
                {
                    HandleContentBlockLink(contentBlockLinks[index], parameters, siteDbCommonData, extraContentBlockLinks);
                }

                if (extraContentBlockLinks.Count > 0)
                {
                    DebugWriter.WriteLine("contentdp", string.Format("Found {0} extra content block links.", extraContentBlockLinks.Count));
                    // Extras are appended only here, after the loop, so they are never themselves
                    // handled in this pass.
                    links.AddRange(extraContentBlockLinks);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, parameters, links, siteDbCommonData);
            }
        }

        internal static void HandleContentBlockLink(ContentDependencyLink contentBlockLink, BasicSyncProfile parameters, ISiteDBCommonData siteDbCommonData, List<ContentDependencyLink> extraContentBlockLinks)
        {
            if (LogLevel.Allowed(LogLevels.Detailed))
            {
                DebugWriter.WriteLine("contentdp", string.Format("Entered for dependency link: {0}", StateExtractor.GetPropertyValues(contentBlockLink, 200, 2)), LogLevels.Detailed);
            }

            var siteDbConfigList = siteDbCommonData.SiteDbConfigList;

            // The detail is created before the id checks below. Because of that, even a link that
            // is skipped no longer has a null detail, and the filter in ParseEmbeddedContentBlocks
            // will not pick it again.
            contentBlockLink.IsContentBlock = true;
            contentBlockLink.ContentLinkDetail = new ContentDetail();
            contentBlockLink.ContentLinkDetail.LanguageId = contentBlockLink.ParentContent.LanguageId;

            NameValueCollection nameValueColl = contentBlockLink.GetQueryStringLookUp();

            // The id must be present and non-empty. For example, "?id=42" gives 42, while
            // "?id=abc" fails to parse and "?id=0" fails the check below. Each of these failures
            // leaves the link with only a language id in its detail.
            if ((nameValueColl == null) || (nameValueColl.Count == 0) ||
                !nameValueColl.AllKeys.Contains("id") ||
                string.IsNullOrEmpty(nameValueColl["id"]))
            {
                DebugWriter.WriteLine("contentdp", string.Format("Skipping parsing of content block as content id NOT found."));
                return;
            }

            long contentBlockContentId = 0L;

            if (!long.TryParse(nameValueColl["id"], out contentBlockContentId))
            {
                DebugWriter.WriteLine("contentdp", string.Format("Skipping parsing of content block as content id could NOT be parsed."));
                return;
            }

            if (contentBlockContentId < 1)
            {
                DebugWriter.WriteLine("contentdp", string.Format("Skipping parsing of content block as content id < 1."));
                return;
            }

            var handler = new GetDependentContentDetailHandler();

            // The filter carries the block's content id together with the parent content's
            // language and id. It is used only by the local database lookups.
            var param = new GetDependentContentDetailParameter();
            param.ContentIdFilter = contentBlockContentId;
            param.ContentLanguageId = contentBlockLink.ParentContent.LanguageId;
            param.ParentContentId = contentBlockLink.ParentContent.ContentId;

            if (parameters.SyncDirection == SyncDirection.Upload)
            {
                DebugWriter.WriteLine("contentdp", string.Format("Handling upload direction."));

                string connectionStringName = null;

                // If no connection string name can be resolved, the upload path does nothing
                // further, and the link keeps its empty detail.
                if (ConnStringHelper.GetConnStringName(siteDbCommonData, parameters.ConnectionInfo, parameters.SitePath, out connectionStringName))
                {
                    ExecuteDBQueryForContentLink(param, connectionStringName, handler, contentBlockLink, parameters);
                }
            }
            else if (parameters.SyncDirection == SyncDirection.Download)
            {
                DebugWriter.WriteLine("contentdp", string.Format("Handling download direction."));

                // For download the clone is passed but not used: because addNewLink is false, the
                // remote detail is written onto the original link itself.
                var remoteContentBlockLink = contentBlockLink.Clone() as ContentDependencyLink;

                GetDependentContentDetailForRemoteContentBlock(remoteContentBlockLink, parameters, contentBlockLink, contentBlockContentId, extraContentBlockLinks, false);
            }
            else if (parameters.SyncDirection == SyncDirection.Bidirectional)
            {
                DebugWriter.WriteLine("contentdp", string.Format("Handling bi-directional direction."));

                // The clone is taken after the empty detail was attached and before the local
                // query writes into the original link.
                var remoteContentBlockLink = contentBlockLink.Clone() as ContentDependencyLink;

                string connectionStringName = null;

                // The local result goes onto the original link, and the remote result goes onto
                // the clone, which then becomes an extra link.
                if (ConnStringHelper.GetConnStringName(siteDbCommonData, parameters.ConnectionInfo, parameters.SitePath, out connectionStringName))
                {
                    ExecuteDBQueryForContentLink(param, connectionStringName, handler, contentBlockLink, parameters);
                }

                // In both directions the remote result is written only to the clone, which becomes
                // an extra link, so a content block ends up with one link for the local side and
                // one for the remote side.
                GetDependentContentDetailForRemoteContentBlock(remoteContentBlockLink, parameters, contentBlockLink, contentBlockContentId, extraContentBlockLinks, addNewLink: true);
            }
        }

        /// <summary>
        /// Gets the content detail from the remote site and writes it into contentBlockLink; when
        /// addNewLink is set, it instead writes it into originalLink and adds that link to
        /// extraContentBlockLinks.
        /// </summary>
        private static void GetDependentContentDetailForRemoteContentBlock(ContentDependencyLink originalLink, BasicSyncProfile parameters, ContentDependencyLink contentBlockLink, long contentId, List<ContentDependencyLink> extraContentBlockLinks, bool addNewLink)
        {
            var origLink = originalLink;

            ISiteCommunicationChannel channel = null;
            GetDependentContentDetailResult result = new GetDependentContentDetailResult();
            GetDependentContentDetailEntity entity = null;

            var siteCommSvcUrl = ServerUrlParser.GetSiteCommServiceUrl(parameters.RemoteUrl);

            DebugWriter.WriteLine("contentdp", string.Format("Executing GetDependentContentDetail() on URL: {0}", siteCommSvcUrl));

            // When the service address refers to this server, the service class is called in
            // process instead of through a channel.
            if (EnvironmentHelper.IsLocalServerCall(siteCommSvcUrl))
            {
                var siteCommSvcUsingDbSync = new Jallavik.Sync.SyncServices.SiteCommunicationService();
                
                // The nullable parent language and content ids are read with .Value, which throws
                // InvalidOperationException if either one is null.
                entity = siteCommSvcUsingDbSync.GetDependentContentDetail(contentId,
                            contentBlockLink.ParentContent.LanguageId.Value,
                            contentBlockLink.ParentContent.ContentId.Value,
                            parameters.RemoteConnectionInfo,
                            parameters.RemoteSitePath);
            }
            else
            {
                ChannelManager<ISiteCommunicationChannel> scChannelMgr = new ChannelManager<ISiteCommunicationChannel>();

                try
                {
                    // The channel manager is closed in the finally block even if the call throws.
                    // The exception still rises to the catch in ParseEmbeddedContentBlocks.
                    channel = scChannelMgr.GetNonStreamedChannel(siteCommSvcUrl);

                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                    entity = channel.GetDependentContentDetail(contentId,
                                contentBlockLink.ParentContent.LanguageId.Value,
                                contentBlockLink.ParentContent.ContentId.Value,
                                parameters.RemoteConnectionInfo,
                                parameters.RemoteSitePath);
                }
                finally
                {
                    scChannelMgr.Close();
                }
            }

            if (entity != null)
            {
                // The single entity is wrapped in a result, so the remote path can share the
                // update method with the local database path.
                result.Records = new List<GetDependentContentDetailEntity>();
                result.Records.Add(entity);

                DebugWriter.WriteLine("contentdp", string.Format("Retrieved entity: {0}", StateExtractor.GetPropertyValues(entity, logLevel: 2)), LogLevels.Detailed);

                if (!addNewLink)
                {
                    UpdateContentLinkWithContentSyncParameters(contentBlockLink, parameters, result);
                }
                else
                {
                    UpdateContentLinkWithContentSyncParameters(origLink, parameters, result);

                    DebugWriter.WriteLine("contentdp", string.Format("Adding new dependency link: {0}", StateExtractor.GetPropertyValues(origLink, logLevel: 2)), LogLevels.Detailed);

                    extraContentBlockLinks.Add(origLink);
                }
            }
            else
            {
                // A null entity leaves the target link unchanged, and in bidirectional mode no
                // extra link is added.
                DebugWriter.WriteLine("contentdp", string.Format("entity was NULL."));
            }
        }

        /// <summary>
        /// This sets the connection string name on the shared filter object and runs the handler
        /// against that database. It then writes the result onto the given link.
        /// </summary>
        private static void ExecuteDBQueryForContentLink(GetDependentContentDetailParameter parameter, string connectionStringName, GetDependentContentDetailHandler handler, ContentDependencyLink contentBlockLink, BasicSyncProfile parameters)
        {
            parameter.ConnectionStringName = connectionStringName;

            var result = handler.Execute(parameter);

            UpdateContentLinkWithContentSyncParameters(contentBlockLink, parameters, result);
        }

        private static void UpdateContentLinkWithContentSyncParameters(ContentDependencyLink contentBlockLink, BasicSyncProfile parameters, GetDependentContentDetailResult result)
        {
            DebugWriter.WriteLine("contentdp", string.Format("Entered"));

            // A failed result, or one with no records, leaves the link with an empty detail and no
            // sync criteria.
            if (!result.IsSuccessful() || result.Records.Count == 0)
            {
                DebugWriter.WriteLine("contentdp", string.Format("Cannot proceed further as DB operations failed."));
                return;
            }

            // These guards matter for the remote clone, whose detail depends on what Clone
            // produced. Links coming from HandleContentBlockLink already have a detail.
            if (contentBlockLink.ContentLinkDetail == null) contentBlockLink.ContentLinkDetail = new ContentDetail();
            if (contentBlockLink.ContentLinkDetail.SyncDetail == null) contentBlockLink.ContentLinkDetail.SyncDetail = new ContentSyncEnvelope();

            // Each link receives its own SyncProfileActions, built from parameters.Clone using the
            // profile's request state.
            contentBlockLink.ContentLinkDetail.SyncDetail.SyncProfile = new SyncProfileActions(parameters.Clone(parameters.RequestState) as BasicSyncProfile);

            // Only the first record is used. The content id, language, physical folder path and
            // asset fields come from that record, and the folder id, parent folder ids, file
            // folder type and file relative URL are left null.
            contentBlockLink.ContentLinkDetail.SyncDetail.AddCriteria(contentId: result.Records[0].ContentId, contentLanguage: result.Records[0].LanguageId, folderId: null, folderPath: result.Records[0].PhysicalRelativeFolderPath,
                                                                        isAsset: result.Records[0].IsAsset, assetID: result.Records[0].AssetId, assetVersion: result.Records[0].AssetVersion, parentFolderIds: null, fileFolderType: null, fileRelativeUrl: null);

            DebugWriter.WriteLine("contentdp", string.Format("The ContentBlockDetail.SyncParameters is: {0}", StateExtractor.GetPropertyValues(contentBlockLink.ContentLinkDetail.SyncDetail, 300, 2)), LogLevels.Detailed);
        }
    }
}
