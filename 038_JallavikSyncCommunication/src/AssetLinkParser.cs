/*
 * Fills in asset details for the dependency links found in content, so that each referenced asset
 * can be synced along with the content. Links are handled in three passes by their special folder
 * type: links typed as the assets folder, links typed as the private assets folder, and links of
 * unknown folder that are resolved either by an "id" query string value or by their file name.
 * Each pass looks the asset up in the local database, on the remote site communication service, or
 * both, chosen by the profile's sync direction; for bi-directional sync the local lookup always
 * runs first. Results are written onto the link objects themselves, and the unknown-folder pass
 * may append cloned links to the caller's list.
 */
namespace Jallavik.Sync.Communication
{
    using System;
    using System.Linq;
    using System.Collections.Generic;

    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Common.DataConfiguration;
    using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
    using Jallavik.Sync.SyncServices;

    /// <summary>
    /// Handles parsing operation for embedded asset links
    /// </summary>
    internal static class AssetLinkParser
    {
        /// <summary>
        /// Entry point; it changes the passed links in place and returns nothing. Any exception
        /// raised by a pass is caught here and logged with all arguments, so a failure in an
        /// earlier pass stops the later passes for this call.
        /// </summary>
        internal static void ParseEmbeddedAssetLinks(
            BasicSyncProfile parameters,
            List<ContentDependencyLink> links,
            ISiteDBCommonData siteDbCommonData)
        {
            try
            {
                // Every pass reads its configuration from siteDbCommonData, so a null value ends
                // the call after a debug message and leaves the links untouched.
                if (siteDbCommonData == null)
                {
                    DebugWriter.WriteLine(
                        WriterCategories.Content, "Cannot proceed further as siteDbCommonData is NULL.", 1);
                    return;
                }

                // The direct passes run before the unknown-folder pass. Links that the third pass
                // appends to the list are added last, so the direct passes never see them in this
                // call.
                HandleDirectAssetLinks(parameters, links, siteDbCommonData);
                HandleDirectPrivateAssetLinks(parameters, links, siteDbCommonData);
                HandleGenericUrlBasedAssetLinks(parameters, links, siteDbCommonData);
            }
            catch (Exception exception)
            {
                ConsoleWriter.WriteLine(exception, parameters, links, siteDbCommonData);
            }
        }

        #region direct asset link handling

        /// <summary>
        /// Handles asset links that directly point to Assets folder.
        /// That is Assets folder name is present in link itself.
        /// </summary>
        private static void HandleDirectAssetLinks(
            BasicSyncProfile parameters,
            List<ContentDependencyLink> links,
            ISiteDBCommonData siteDbCommonData)
        {
            // Keeps only links typed as Assets whose URL, compared in lower case, does not contain
            // the download handler path. Links with no special folder type are dropped.
            var assetLinks = links.Where(
                p =>
                (p.FullLinkUrl.ToLower().IndexOf("workarea/downloadasset.aspx") == -1)
                && p.SpecialFolderType.HasValue
                && (p.SpecialFolderType.Value == FolderToSync.Assets)).ToList();

            // When no link matches, nothing is queried locally or remotely.
            if (assetLinks == null || assetLinks.Count == 0)
            {
                DebugWriter.WriteLine(WriterCategories.JallavikSync, "No direct asset links were found.", 1);
                return;
            }

            PopulateAssetLinkDetails(parameters, assetLinks, siteDbCommonData);
        }

        /// <summary>
        /// Picks the lookup source from the sync direction: upload reads the local database,
        /// download reads the remote service, and bi-directional does both. Any other direction
        /// value leaves the links unchanged. In the bi-directional case the remote lookup skips any
        /// link whose AssetLinkDetail already has a SyncDetail, so only links still unresolved
        /// after the local pass are sent to the remote service.
        /// </summary>
        private static void PopulateAssetLinkDetails(
            BasicSyncProfile parameters, List<ContentDependencyLink> assetLinks, ISiteDBCommonData siteDbCommonData)
        {
            // Neither lookup uses this list for the query itself; it is only passed on as context
            // for the exception log.
            SiteDbConfigurationList siteDbSetList = siteDbCommonData.SiteDbConfigList;

            if (parameters.SyncDirection == SyncDirection.Upload)
            {
                GetAssetDetailsFromLocalDB(
                    parameters, assetLinks, siteDbCommonData, siteDbSetList);
            }
            else if (parameters.SyncDirection == SyncDirection.Download)
            {
                GetAssetDetailsFromRemoteDB(
                    parameters, assetLinks, siteDbCommonData, siteDbSetList);
            }
            else if (parameters.SyncDirection == SyncDirection.BiDirectional)
            {
                GetAssetDetailsFromLocalDB(
                    parameters, assetLinks, siteDbCommonData, siteDbSetList);
                GetAssetDetailsFromRemoteDB(
                    parameters, assetLinks, siteDbCommonData, siteDbSetList);
            }
        }

        /// <summary>
        /// Asks the remote site for asset details, one call per link, keyed by the parent content's
        /// language id and the link's file name without its extension. The service URL is derived
        /// once, before the loop. Each link has its own try/catch, so a failed call is logged and
        /// the loop moves on to the next link. A link is left without detail when the call returns
        /// null.
        /// </summary>
        private static void GetAssetDetailsFromRemoteDB(
            BasicSyncProfile parameters,
            List<ContentDependencyLink> assetLinks,
            ISiteDBCommonData siteDbCommonData,
            SiteDbConfigurationList siteDbSetList)
        {
            DebugWriter.WriteLine(WriterCategories.Content, "Entered", 1);

            ISiteCommunicationChannel siteCommChannel = null;
            GetAssetDetailFromUrlResult result = new GetAssetDetailFromUrlResult();
            GetAssetDetailFromUrlEntity entity = null;

            string remoteUrl = ServerUrlParser.GetSiteCommServiceUrl(parameters.RemoteUrl);

            for (int assetCounter = 0; assetCounter < assetLinks.Count; assetCounter++)
            {
                try
                {
                    // A link that already has a SyncDetail was resolved earlier, for example by
                    // the local pass in bi-directional sync, and is not queried again.
                    if ((assetLinks[assetCounter].AssetLinkDetail != null)
                        && (assetLinks[assetCounter].AssetLinkDetail.SyncDetail != null))
                    {
                        continue;
                    }

                    DebugWriter.WriteLine(WriterCategories.Content,
                        string.Format("Executing GetAssetDetailFromUrl() on URL: {0}", remoteUrl), 1);

                    // When the remote URL points to this same server, a service instance is called
                    // in process. This path opens no channel and does not increment the remote
                    // call counter.
                    if (EnvironmentHelper.IsLocalServerCall(remoteUrl))
                    {
                        var service = new SiteCommunicationService();
                        // The extension is removed by replacing its text with an empty string; for
                        // example "logo.png" is sent as "logo".
                        entity = service.GetAssetDetailFromUrl(
                            assetLinks[assetCounter].ParentContent.LanguageId.ToString(),
                            assetLinks[assetCounter].GetFileName().Replace(
                                System.IO.Path.GetExtension(assetLinks[assetCounter].GetFileName()), ""),
                                parameters.RemoteConnectionInfo,
                                parameters.RemoteSitePath);
                    }
                    else
                    {
                        // A new channel manager is created for each link, so every remote call
                        // opens and closes its own channel.
                        var channelManager
                            = new
                                ChannelManager<ISiteCommunicationChannel>();

                        try
                        {
                            siteCommChannel = channelManager.GetNonStreamedChannel(remoteUrl);
                            // The counter is incremented once the channel is open and before the
                            // call, so it also counts calls that throw afterwards.
                            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                            entity = siteCommChannel.GetAssetDetailFromUrl(
                                    assetLinks[assetCounter].ParentContent.LanguageId.ToString(),
                                    assetLinks[assetCounter].GetFileName().Replace(
                                        System.IO.Path.GetExtension(assetLinks[assetCounter].GetFileName()), ""),
                                        parameters.RemoteConnectionInfo,
                                        parameters.RemoteSitePath);
                        }
                        finally
                        {
                            // Closing in finally releases the channel even when the call throws.
                            // The exception still reaches the per-link catch below.
                            channelManager.Close();
                        }
                    }

                    if (entity != null)
                    {
                        DebugWriter.WriteLine(WriterCategories.Content, string.Format("Retrieved entity: {0}", StateExtractor.GetPropertyValues(
                            entity, PropertyValuesWidth.Quarter, PropertyValuesHeight.Half)), 2);

                        PopulateAssetLinkDetailFromResultSet(assetLinks[assetCounter], entity, parameters);
                    }
                    else
                    {
                        DebugWriter.WriteLine(WriterCategories.Content, "entity was NULL.", 1);
                    }
                }
                catch (Exception exception)
                {
                    ConsoleWriter.WriteLine(exception, parameters, assetLinks, siteDbCommonData, siteDbSetList);
                }
            }
        }

        /// <summary>
        /// Resolves a connection string name from the profile's local connection info and site
        /// path. If none is found, the method returns without touching any link. One handler and
        /// one parameter object serve the whole loop.
        /// </summary>
        private static void GetAssetDetailsFromLocalDB(
            BasicSyncProfile parameters,
            List<ContentDependencyLink> assetLinks,
            ISiteDBCommonData siteDbCommonData,
            SiteDbConfigurationList siteDbSetList)
        {
            string connectionStringName;

            bool connFound = ConnStringHelper.GetConnStringName(
                siteDbCommonData,
                parameters.ConnectionInfo,
                parameters.SitePath,
                out connectionStringName);

            if (connFound)
            {
                var handler = new GetAssetDetailFromUrlHandler();
                var parameter = new GetAssetDetailFromUrlParameter();
                parameter.ConnectionStringName = connectionStringName;

                for (int assetCounter = 0; assetCounter < assetLinks.Count; assetCounter++)
                {
                    try
                    {
                        // Links that already carry a SyncDetail are skipped, the same rule the
                        // remote lookup uses.
                        if ((assetLinks[assetCounter].AssetLinkDetail != null)
                            && (assetLinks[assetCounter].AssetLinkDetail.SyncDetail != null))
                        {
                            continue;
                        }

                        // The shared parameter object is overwritten on every pass of the loop, so
                        // each query carries only the current link's language and file name.
                        parameter.AssetLanguage = assetLinks[assetCounter].ParentContent.LanguageId.ToString();
                        parameter.FileNameWithoutExtension = assetLinks[assetCounter].GetFileName().Replace(
                            System.IO.Path.GetExtension(assetLinks[assetCounter].GetFileName()), "");
                    
                        GetAssetDetailFromUrlResult result
                          = handler.Execute(parameter);

                        // Only the first record is used; any further records are ignored. A failed
                        // query or an empty result leaves the link without detail.
                        if (result.IsSuccessful() && (result.Records.Count > 0))
                        {
                            PopulateAssetLinkDetailFromResultSet(assetLinks[assetCounter], result.Records[0], parameters);
                        }
                    }
                    catch (Exception exception)
                    {
                        ConsoleWriter.WriteLine(exception, parameters, assetLinks, siteDbCommonData, siteDbSetList);
                    }
                }
            }
        }

        /// <summary>
        /// Replaces any existing AssetLinkDetail on the link with a new one built from the entity.
        /// The language id comes from the link's parent content, not from the entity. The sync
        /// parameters are then filled in from the profile.
        /// </summary>
        private static void PopulateAssetLinkDetailFromResultSet(
            ContentDependencyLink link,
            GetAssetDetailFromUrlEntity entity,
            BasicSyncProfile parameters)
        {
            link.AssetLinkDetail = new AssetDetail();
            link.AssetLinkDetail.AssetId = entity.AssetId;
            link.AssetLinkDetail.AssetVersion = entity.AssetVersion;
            link.AssetLinkDetail.ContentId = entity.ContentId;
            link.AssetLinkDetail.FolderPath = entity.FolderPath;
            link.AssetLinkDetail.LanguageId = link.ParentContent.LanguageId;

            link.AssetLinkDetail.PopulateSyncParameters(parameters);
        }
        #endregion


        #region direct private asset link handling

        /// <summary>
        /// Handles asset links that directly point to PrivateAssets folder.
        /// That is PrivateAssets folder name is present in link itself.
        /// </summary>
        private static void HandleDirectPrivateAssetLinks(
            BasicSyncProfile parameters,
            List<ContentDependencyLink> links,
            ISiteDBCommonData siteDbCommonData)
        {
            // Same filter as the direct asset pass, but it keeps links typed as PrivateAsset.
            var assetLinks = links.Where(
                p =>
                (p.FullLinkUrl.ToLower().IndexOf("workarea/downloadasset.aspx") == -1)
                && p.SpecialFolderType.HasValue
                && (p.SpecialFolderType.Value == FolderToSync.PrivateAsset)).ToList();

            // When no private asset link matches, the method returns before any lookup.
            if (assetLinks == null || assetLinks.Count == 0)
            {
                DebugWriter.WriteLine(WriterCategories.JallavikSync, "No direct private asset links were found.", 1);
                return;
            }

            PopulateAssetLinkDetails(parameters, assetLinks, siteDbCommonData);
        }
        #endregion

        #region generic URL based asset handling

        /// <summary>
        /// Handles asset links that need to be derived from content Url.
        /// This would be for links that come from SiteGallery images.
        /// </summary>
        private static void HandleGenericUrlBasedAssetLinks(
            BasicSyncProfile parameters,
            List<ContentDependencyLink> links,
            ISiteDBCommonData siteDbCommonData)
        {
            // Takes links of unknown folder type that have no AssetLinkDetail yet. Unlike the
            // direct passes, this filter does not exclude URLs containing the download handler
            // path. Because AssetLinkDetail is null on every selected link, any clone made from
            // one of them starts without detail.
            var assetLinks = links.Where(
                p =>
                (p.SpecialFolderType.HasValue)
                && (p.SpecialFolderType.Value == FolderToSync.FolderUnknown)
                && (p.AssetLinkDetail == null)).ToList();

            // The count is logged before the empty check, so an empty pass still writes a line.
            DebugWriter.WriteLine(WriterCategories.Content, string.Format("Found {0} asset links in the HTML.", assetLinks.Count), 1);

            if (assetLinks == null || assetLinks.Count == 0)
            {
                return;
            }

            SiteDbConfigurationList siteDbSetList = siteDbCommonData.SiteDbConfigList;

            // Cloned links made during bi-directional resolution are collected here and appended
            // to the caller's list once, after the loop.
            List<ContentDependencyLink> extraAssetLinks
                = new List<ContentDependencyLink>();

            for (int assetCounter = 0; assetCounter < assetLinks.Count; assetCounter++)
            {
                // A link with no query string values cannot be resolved either by id or by asset
                // id here, so it is logged and skipped.
                var parsedResult
                   = assetLinks[assetCounter].GetQueryStringLookUp();

                if (parsedResult == null || parsedResult.Count == 0)
                {
                    DebugWriter.WriteLine(
                        WriterCategories.Join(new string[] { WriterCategories.Content, WriterCategories.JallavikSync, WriterCategories.Warning }),
                        string.Format("Skipping parsing of asset as content id not found: {0}.",
                        StateExtractor.GetPropertyValues(assetLinks[assetCounter], PropertyValuesWidth.Quarter, PropertyValuesHeight.None)), 1);
                    continue;
                }

                // A query string that has values but no usable "id" (for example "?w=100") is
                // resolved by treating the file name as the asset id.
                if (!parsedResult.AllKeys.Contains("id")
                    || string.IsNullOrEmpty(parsedResult["id"]))
                {
                    //GetContentRelUrlByAssetId
                    HandleUrlsWithoutContentIdInQueryString(
                        parameters, siteDbCommonData, assetLinks[assetCounter], extraAssetLinks);
                    continue;
                }

                // A non-numeric id, such as "id=abc", fails to parse and the link is skipped with
                // a warning.
                long contentId = 0;
                if (!long.TryParse(parsedResult["id"], out contentId))
                {
                    DebugWriter.WriteLine(
                        WriterCategories.Join(new string[] { WriterCategories.Content, WriterCategories.JallavikSync, WriterCategories.Warning }),
                        string.Format("Skipping parsing of asset as content id not found: {0}.",
                        StateExtractor.GetPropertyValues(assetLinks[assetCounter], PropertyValuesWidth.Quarter, PropertyValuesHeight.None)), 1);
                    continue;
                }

                // Ids of zero or below, such as "id=0", are rejected. Only positive content ids
                // reach the lookup.
                if (contentId < 1)
                {
                    DebugWriter.WriteLine(
                        WriterCategories.Join(new string[] { WriterCategories.Content, WriterCategories.JallavikSync, WriterCategories.Warning }),
                        string.Format("Skipping parsing of asset with content id={0}.", contentId), 1);
                    continue;
                }

                //get relative url and asset details for the link
                HandleUrlsWithContentIdInQueryString(
                    parameters, siteDbCommonData, assetLinks[assetCounter], extraAssetLinks, contentId);
            }

            // Appending the clones to the caller's list is the only way this pass adds links.
            if (extraAssetLinks.Count > 0)
            {
                DebugWriter.WriteLine(WriterCategories.Content,
                string.Format("Found {0} extra links.", extraAssetLinks.Count), 1);
                links.AddRange(extraAssetLinks);
            }
        }

        /// <summary>
        /// Resolves a link that has no content id by using its file name as the asset id filter.
        /// The parent content's id and language are sent as well. Upload updates the link from the
        /// local database only. Download updates it from the remote service only and adds no link.
        /// Bi-directional updates the link from the local database and then from the remote
        /// service, and it also adds a clone resolved only from the remote record.
        /// </summary>
        private static void HandleUrlsWithoutContentIdInQueryString(
            BasicSyncProfile parameters,
            ISiteDBCommonData siteDbCommonData,
            ContentDependencyLink assetLink,
            List<ContentDependencyLink> extraAssetLinks)
        {
            var handler = new GetContentRelUrlByAssetIdHandler();
            var parameter = new GetContentRelUrlByAssetIdParameter();
            parameter.AssetIdFilter = assetLink.GetFileName();

            //parent content info - required for proper relative path generation
            parameter.ParentContentId = assetLink.ParentContent.ContentId;
            parameter.ParentContentLanguageId = assetLink.ParentContent.LanguageId;

            if (parameters.SyncDirection == SyncDirection.Upload)
            {
                DebugWriter.WriteLine(WriterCategories.Content, "Handling upload direction.", 1);
                string connectionStringName;

                bool connFound = ConnStringHelper.GetConnStringName(
                    siteDbCommonData,
                    parameters.ConnectionInfo,
                    parameters.SitePath,
                    out connectionStringName);

                if (connFound)
                {
                    ExecuteDBQueryForGetContentRelUrlByAssetIdHandler(
                        parameter, connectionStringName, handler, assetLink, parameters);
                }
            }
            else if (parameters.SyncDirection == SyncDirection.Download)
            {
                DebugWriter.WriteLine(WriterCategories.Content, "Handling download direction.", 1);
                // The clone is taken before any update, so the added link starts from the
                // unresolved state rather than from the local result.
                ContentDependencyLink originalLink = assetLink.Clone() as ContentDependencyLink;
                // Passing false means download sync changes this link in place and adds no extra
                // link.
                HandleURLRetrievalForRemoteAssetLinkWithoutContentIdAvailable(
                    originalLink, parameters, assetLink, extraAssetLinks, false);
            }
            else if (parameters.SyncDirection == SyncDirection.BiDirectional)
            {
                DebugWriter.WriteLine(WriterCategories.Content, "Handling bi-directional direction.", 1);
                // The clone is taken before the local query changes assetLink, so the remote
                // result is applied to an untouched copy.
                ContentDependencyLink originalLink = assetLink.Clone() as ContentDependencyLink;
                string connectionStringName;

                bool connFound = ConnStringHelper.GetConnStringName(
                    siteDbCommonData,
                    parameters.ConnectionInfo,
                    parameters.SitePath,
                    out connectionStringName);

                if (connFound)
                {
                    ExecuteDBQueryForGetContentRelUrlByAssetIdHandler(
                        parameter, connectionStringName, handler, assetLink, parameters);
                }

                // After the local query the link already has a detail, so this remote update keeps
                // the local asset identity. It still resets the folder type, folder name and URL
                // from the remote record.
                HandleURLRetrievalForRemoteAssetLinkWithoutContentIdAvailable(
                    originalLink, parameters, assetLink, extraAssetLinks, true);
            }
        }

        /// <summary>
        /// Runs the local asset-id query. It passes -1 as the content id, so the update takes the
        /// content id from the returned record, and it uses the parent content's language.
        /// </summary>
        private static void ExecuteDBQueryForGetContentRelUrlByAssetIdHandler(
            GetContentRelUrlByAssetIdParameter parameter,
            string connectionStringName,
            GetContentRelUrlByAssetIdHandler handler,
            ContentDependencyLink assetLink,
            BasicSyncProfile parameters)
        {
            DebugWriter.WriteLine(WriterCategories.Content, "Entered", 1);

            parameter.ConnectionStringName = connectionStringName;

            GetContentRelUrlResult result = handler.Execute(parameter);

            UpdateAssetLinkUrlWithProperRelativePath(
                assetLink, parameters, result, -1, parameter.ParentContentLanguageId.Value);
        }

        /// <summary>
        /// Calls the remote GetContentRelUrlByAssetId function through the shared helper, passing
        /// file name, parent content id, parent language id, remote connection info and remote site
        /// path in that order. A non-null entity is put into a new result so that the same update
        /// method can process it. When addNewLink is set, the untouched clone is updated from the
        /// same record and queued for addition to the caller's list.
        /// </summary>
        private static void HandleURLRetrievalForRemoteAssetLinkWithoutContentIdAvailable(
            ContentDependencyLink originalLink,
            BasicSyncProfile parameters,
            ContentDependencyLink assetLink,
            List<ContentDependencyLink> extraAssetLinks,
            bool addNewLink)
        {
            DebugWriter.WriteLine(WriterCategories.Content, "Entered", 1);

            ContentDependencyLink linkToAdd = originalLink;
            GetContentRelUrlResult result = new GetContentRelUrlResult();
            GetContentRelUrlEntity entity = null;

            string remoteUrl = ServerUrlParser.GetSiteCommServiceUrl(parameters.RemoteUrl);

            DebugWriter.WriteLine(WriterCategories.Content,
                string.Format("Executing GetRelativeUrlForContentId() on URL: {0}", remoteUrl), 1);

            entity = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetContentRelUrlEntity>(
                RemoteCallFunctions.GetContentRelUrlByAssetId,
                new object[] { 
                    assetLink.GetFileName(), assetLink.ParentContent.ContentId, assetLink.ParentContent.LanguageId
                        , parameters.RemoteConnectionInfo, parameters.RemoteSitePath },
                remoteUrl);

            if (entity != null)
            {
                DebugWriter.WriteLine(WriterCategories.Content, string.Format("Retrieved entity: {0}", StateExtractor.GetPropertyValues(
                    entity, PropertyValuesWidth.Quarter, PropertyValuesHeight.Half)), 2);
                result.Records = new List<GetContentRelUrlEntity>();
                result.Records.Add(entity);

                // The original link is updated first. If it already had a detail from the local
                // pass, only its folder type, folder name and URL change.
                UpdateAssetLinkUrlWithProperRelativePath(
                    assetLink, parameters, result, -1, assetLink.ParentContent.LanguageId.Value);

                if (addNewLink)
                {
                    // The clone has no AssetLinkDetail, so this call builds a new one from the
                    // remote record.
                    UpdateAssetLinkUrlWithProperRelativePath(
                        linkToAdd, parameters, result, -1, assetLink.ParentContent.LanguageId.Value);

                    DebugWriter.WriteLine(WriterCategories.Content, string.Format("Adding new dependency link: {0}", StateExtractor.GetPropertyValues(
                        linkToAdd, PropertyValuesWidth.Quarter, PropertyValuesHeight.Half)), 2);

                    extraAssetLinks.Add(linkToAdd);
                }
            }
            else
            {
                DebugWriter.WriteLine(WriterCategories.Content, "entity was NULL.", 1);
            }
        }

        /// <summary>
        /// Resolves a link by the content id from its query string, with the same direction rules
        /// as the asset-id path. Upload uses the local database, download uses the remote service
        /// only, and bi-directional uses both and adds a clone from the remote record.
        /// </summary>
        private static void HandleUrlsWithContentIdInQueryString(
            BasicSyncProfile parameters,
            ISiteDBCommonData siteDbCommonData,
            ContentDependencyLink assetLink,
            List<ContentDependencyLink> extraAssetLinks,
            long contentId)
        {
            var handler = new GetContentRelUrlHandler();
            var parameter = new GetContentRelUrlParameter();
            parameter.ContentIdFilter = contentId;

            //parent content info - required for proper relative path generation
            parameter.ParentContentId = assetLink.ParentContent.ContentId;
            parameter.ParentContentLanguageId = assetLink.ParentContent.LanguageId;

            if (parameters.SyncDirection == SyncDirection.Upload)
            {
                DebugWriter.WriteLine(WriterCategories.Content, "Handling upload direction.", 1);
                string connectionStringName;

                bool connFound = ConnStringHelper.GetConnStringName(
                    siteDbCommonData,
                    parameters.ConnectionInfo,
                    parameters.SitePath,
                    out connectionStringName);

                if (connFound)
                {
                    ExecuteDBQueryForGetContentRelUrlHandler(
                        parameter, connectionStringName, handler, assetLink, parameters);
                }
            }
            else if (parameters.SyncDirection == SyncDirection.Download)
            {
                DebugWriter.WriteLine(WriterCategories.Content, "Handling download direction.", 1);
                // Cloned before the remote update; the clone is discarded because download adds no
                // link.
                ContentDependencyLink originalLink = assetLink.Clone() as ContentDependencyLink;
                HandleURLRetrievalForRemoteAssetLinkWithContentIdAvailable(
                    originalLink, parameters, assetLink, contentId, extraAssetLinks, false);
            }
            else if (parameters.SyncDirection == SyncDirection.BiDirectional)
            {
                DebugWriter.WriteLine(WriterCategories.Content, "Handling bi-directional direction.", 1);
                // The clone is taken before the local query so it still has no detail when the
                // remote record is applied to it.
                ContentDependencyLink originalLink = assetLink.Clone() as ContentDependencyLink;
                string connectionStringName;

                bool connFound = ConnStringHelper.GetConnStringName(
                    siteDbCommonData,
                    parameters.ConnectionInfo,
                    parameters.SitePath,
                    out connectionStringName);

                if (connFound)
                {
                    ExecuteDBQueryForGetContentRelUrlHandler(
                        parameter, connectionStringName, handler, assetLink, parameters);
                }

                HandleURLRetrievalForRemoteAssetLinkWithContentIdAvailable(
                    originalLink, parameters, assetLink, contentId, extraAssetLinks, true);
            }
        }

        /// <summary>
        /// Fetches the content's relative URL from the remote site, either in process when the URL
        /// points to this server or over a new channel. The parent content object is passed whole,
        /// not as separate ids. The known content id is passed to the update, so the detail's
        /// ContentId is the query string id rather than the record's.
        /// </summary>
        private static void HandleURLRetrievalForRemoteAssetLinkWithContentIdAvailable(
            ContentDependencyLink originalLink,
            BasicSyncProfile parameters,
            ContentDependencyLink assetLink,
            long contentId,
            List<ContentDependencyLink> extraAssetLinks,
            bool addNewLink)
        {
            DebugWriter.WriteLine(WriterCategories.Content, "Entered", 1);

            ContentDependencyLink linkToAdd = originalLink;
            ISiteCommunicationChannel siteCommChannel = null;
            GetContentRelUrlResult result = new GetContentRelUrlResult();
            GetContentRelUrlEntity entity = null;

            string remoteUrl = ServerUrlParser.GetSiteCommServiceUrl(parameters.RemoteUrl);

            DebugWriter.WriteLine(WriterCategories.Content,
                string.Format("Executing GetRelativeUrlForContentId() on URL: {0}", remoteUrl), 1);

            if (EnvironmentHelper.IsLocalServerCall(remoteUrl))
            {
                var service = new SiteCommunicationService();
                entity = service.GetRelativeUrlForContentId(
                    contentId, assetLink.ParentContent, parameters.RemoteConnectionInfo, parameters.RemoteSitePath);
            }
            else
            {
                var channelManager
                    = new
                        ChannelManager<ISiteCommunicationChannel>();

                try
                {
                    // The counter is incremented before the remote call, as in the asset lookup
                    // above.
                    siteCommChannel = channelManager.GetNonStreamedChannel(remoteUrl);
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    entity = siteCommChannel.GetRelativeUrlForContentId(
                        contentId, assetLink.ParentContent, parameters.RemoteConnectionInfo, parameters.RemoteSitePath);
                }
                finally
                {
                    // Closing in finally releases the channel even when the call throws. Unlike
                    // the asset loop, this method has no catch of its own, so the exception goes
                    // up to the top-level handler and ends the remaining passes.
                    channelManager.Close();
                }
            }

            if (entity != null)
            {
                DebugWriter.WriteLine(WriterCategories.Content, string.Format("Retrieved entity: {0}", StateExtractor.GetPropertyValues(
                    entity, PropertyValuesWidth.Quarter, PropertyValuesHeight.Half)), 2);
                result.Records = new List<GetContentRelUrlEntity>();
                result.Records.Add(entity);

                // For example, with "id=42" in the link, AssetLinkDetail.ContentId becomes 42
                // whatever ContentId the record holds.
                UpdateAssetLinkUrlWithProperRelativePath(
                    assetLink, parameters, result, contentId, assetLink.ParentContent.LanguageId.Value);

                // The clone is only updated and added for bi-directional sync.
                if (addNewLink)
                {
                    UpdateAssetLinkUrlWithProperRelativePath(
                        linkToAdd, parameters, result, contentId, assetLink.ParentContent.LanguageId.Value);

                    DebugWriter.WriteLine(WriterCategories.Content, string.Format("Adding new dependency link: {0}", StateExtractor.GetPropertyValues(
                        linkToAdd, PropertyValuesWidth.Quarter, PropertyValuesHeight.Half)), 2);

                    extraAssetLinks.Add(linkToAdd);
                }
            }
            else
            {
                DebugWriter.WriteLine(WriterCategories.Content, "entity was NULL.", 1);
            }
        }

        /// <summary>
        /// Runs the local content-id query and passes the filter's content id on, so a new detail
        /// keeps the id taken from the query string.
        /// </summary>
        private static void ExecuteDBQueryForGetContentRelUrlHandler(
            GetContentRelUrlParameter parameter,
            string connectionStringName,
            GetContentRelUrlHandler handler,
            ContentDependencyLink assetLink,
            BasicSyncProfile parameters)
        {
            DebugWriter.WriteLine(WriterCategories.Content, "Entered", 1);

            parameter.ConnectionStringName = connectionStringName;
            GetContentRelUrlResult result = handler.Execute(parameter);

            UpdateAssetLinkUrlWithProperRelativePath(
                assetLink, parameters, result, parameter.ContentIdFilter.Value, parameter.ParentContentLanguageId.Value);
        }
    
        /// <summary>
        /// Sets the link's asset identity, folder, type and URL from the first record.
        /// AssetLinkDetail is only built when the link has none, so an entry set by an earlier pass
        /// is kept and only re-synced. A failed result leaves the link untouched. A successful
        /// result with no records also leaves the link untouched.
        /// </summary>
        private static void UpdateAssetLinkUrlWithProperRelativePath(
            ContentDependencyLink assetLink,
            BasicSyncProfile parameters,
            GetContentRelUrlResult result,
            long contentId,
            int languageId)
        {
            DebugWriter.WriteLine(WriterCategories.Content, "Entered", 1);

            // Checking Records.Count also protects the Records[0] reads that follow. The same
            // message is logged whether the data came from the database or from the remote
            // service.
            if (!result.IsSuccessful() || result.Records.Count == 0)
            {
                DebugWriter.WriteLine(WriterCategories.Content, "Cannot proceed further as DB operations failed.", 1);
                return;
            }

            string folderPath;
            if (assetLink.AssetLinkDetail == null)
            {
                assetLink.AssetLinkDetail = new AssetDetail();
                assetLink.AssetLinkDetail.AssetId = result.Records[0].AssetId;
                assetLink.AssetLinkDetail.AssetVersion = result.Records[0].AssetVersion;
                // -1 marks the asset-id path, where the record's content id is used. Any other
                // value is the content id already known from the query string.
                assetLink.AssetLinkDetail.ContentId = (contentId == -1) ? result.Records[0].ContentId : contentId;
                assetLink.AssetLinkDetail.LanguageId = languageId;

                // Cuts "/" plus the file name from the relative URL to get the folder. For
                // example, "/images/news/photo.jpg" gives "/images/news", which then has
                // Slashes.Forward replaced by Slashes.BackwardForPath.
                folderPath
                    = result.Records[0].RelativeUrl.Replace(
                    "/" + System.IO.Path.GetFileName(result.Records[0].RelativeUrl), "");

                folderPath = folderPath.Replace(Slashes.Forward, Slashes.BackwardForPath);
                assetLink.AssetLinkDetail.FolderPath = folderPath;
            }

            // This runs for a new detail and for one kept from an earlier pass, so the sync
            // parameters always reflect the current profile.
            assetLink.AssetLinkDetail.PopulateSyncParameters(parameters);

            // A null or false IsPrivate value is treated as a regular asset.
            if ((result.Records[0].IsPrivate != null) && (result.Records[0].IsPrivate.Value == true))
            {
                DebugWriter.WriteLine(WriterCategories.Content, "A private asset dependency was found.", 1);

                assetLink.SpecialFolderType = FolderToSync.PrivateAsset;
                // Upload and bi-directional use the local private assets path, and download uses
                // the remote one. Only the last path segment is kept, in lower case; for example,
                // a path ending in "PrivateAssets" gives "privateassets".
                if ((parameters.SyncDirection == SyncDirection.Upload)
                    || (parameters.SyncDirection == SyncDirection.BiDirectional))
                {
                    assetLink.FolderName = System.IO.Path.GetFileName(parameters.PrivateAssetsPath).ToLower();
                }
                else
                {
                    assetLink.FolderName = System.IO.Path.GetFileName(parameters.RemotePrivateAssetsPath).ToLower();
                }
                // The folder name is prefixed to the record's relative URL and the whole URL is
                // lowercased. For example, "privateassets" and "/news/photo.jpg" give
                // "/privateassets/news/photo.jpg".
                assetLink.FullLinkUrl
                    = ("/" + assetLink.FolderName + result.Records[0].RelativeUrl).ToLower();
            }
            else
            {
                DebugWriter.WriteLine(WriterCategories.Content, "An Asset dependency was found.", 1);

                // The same naming rules apply to regular assets, using the assets paths instead of
                // the private ones.
                assetLink.SpecialFolderType = FolderToSync.Assets;
                if ((parameters.SyncDirection == SyncDirection.Upload)
                    || (parameters.SyncDirection == SyncDirection.BiDirectional))
                {
                    assetLink.FolderName = System.IO.Path.GetFileName(parameters.AssetsPath).ToLower();
                }
                else
                {
                    assetLink.FolderName = System.IO.Path.GetFileName(parameters.RemoteAssetsPath).ToLower();
                }
                // The URL is built the same way as for private assets; for example, "assets" and
                // "/news/photo.jpg" give "/assets/news/photo.jpg".
                assetLink.FullLinkUrl
                    = ("/" + assetLink.FolderName + result.Records[0].RelativeUrl).ToLower();
            }

            // Logs the whole link after the update, showing the final folder type, folder name and
            // URL.
            DebugWriter.WriteLine(WriterCategories.Content, string.Format("The asset link detail is: {0}",
                StateExtractor.GetPropertyValues(assetLink, PropertyValuesWidth.Full, PropertyValuesHeight.Half)), 2);
        }
        #endregion
    }
}
