/*
 * Collects dependency links from a content block's metadata values into a list the caller
 * supplies. ParseMetadata chooses where the metadata comes from by sync direction. ToLocal runs a
 * direct database query through the handler, ToRemote calls the remote site's communication
 * service, and TwoWay does both, in that order. Both sources hand their records to
 * UpdateLinksWithMetadataResults, which splits each value on semicolons and passes each piece to
 * ExtractLinksFromText. A numeric piece becomes a content-block link, and any other piece becomes
 * a lowercased URL link; each link carries its own clone of the master content as parent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.Sync.SyncServices;

namespace Jallavik.Sync.Communication
{
    using SiteCommunicationServiceReference;
    using Jallavik.Sync.SyncServices;
    using System.ServiceModel;

    internal static class ContentBlockMetadataParser
    {
        /// <summary>
        /// Appends to the given list rather than returning links. It returns without touching the
        /// list when the common data or the master content is null. A sync direction other than the
        /// three handled values runs no query and adds nothing.
        /// </summary>
        internal static void ParseMetadata(BasicSyncProfile parameters, List<ContentDependencyLink> links, ISiteDBCommonData
           siteDbCommonData, ContentDetail masterContentBlock)
        {
            if (siteDbCommonData == null)
            {
                DebugWriter.WriteLine("contentdp", "Cannot proceed further as siteDbCommonData is NULL.");
                return;
            }

            if (masterContentBlock == null)
            {
                // No master content passed in, so just return.
                return;
            }

            var siteConfigData = siteDbCommonData.SiteDbConfigList;

            List<ContentDependencyLink> extraLinks = new List<ContentDependencyLink>();

            GetContentDependentMetadataDetailHandler handler = new GetContentDependentMetadataDetailHandler();
            GetContentDependentMetadataDetailParameter parameter = new GetContentDependentMetadataDetailParameter();

            // The id and language filter is set once, before the branch, so the ToLocal and TwoWay
            // paths share the same parameter object.
            parameter.ContentIdFilter = masterContentBlock.ContentId;
            parameter.ContentLanguageId = masterContentBlock.LanguageId;



            if (parameters.SyncDirection == SyncDirection.ToLocal)
            {
                string connectionStringName = null;
                // The connection string name is resolved from the local connection info and site
                // path. If the lookup fails, the local query is skipped quietly and the local side
                // contributes no links.
                bool success = ConnStringHelper.GetConnStringName(siteDbCommonData, parameters.ConnectionInfo, parameters.SitePath, out connectionStringName);

                if (success)
                {
                    ExecuteDBQueryForMetadata(parameter, connectionStringName, handler, links, parameters, siteDbCommonData, masterContentBlock);
                }
            }
            else if (parameters.SyncDirection == SyncDirection.ToRemote)
            {
                ContentDetail newLocalMaster = masterContentBlock.Clone() as ContentDetail;

                GetDependentContentDetailForRemoteContentBlock(parameters, masterContentBlock, links, siteDbCommonData);

            }
            else if (parameters.SyncDirection == SyncDirection.TwoWay)
            {
                ContentDetail newLocalMaster = masterContentBlock.Clone() as ContentDetail;

                string connectionStringName = null;
                bool success = ConnStringHelper.GetConnStringName(siteDbCommonData, parameters.ConnectionInfo, parameters.SitePath, out connectionStringName);

                if (success)
                {
                    ExecuteDBQueryForMetadata(parameter, connectionStringName, handler, links, parameters, siteDbCommonData, masterContentBlock);
                }



                // In two-way mode the remote metadata is fetched after the local query, so local
                // links come first in the shared list. Links are not deduplicated here.
                GetDependentContentDetailForRemoteContentBlock(parameters, masterContentBlock, links, siteDbCommonData);
            }

            if (extraLinks.Count > 0)
            {
                DebugWriter.WriteLine("contentdp", string.Format("Found {0} extra links.", extraLinks.Count));
                links.AddRange(extraLinks);
            }
        }

        /// <summary>
        /// Fetches the master block's metadata records from the remote site and feeds them into the
        /// shared link parsing. ContentId and LanguageId are read with .Value, so both must have
        /// values before this is called.
        /// </summary>
        private static void GetDependentContentDetailForRemoteContentBlock(BasicSyncProfile parameters, ContentDetail masterContentBlock, List<ContentDependencyLink> links, ISiteDBCommonData siteDbCommonData)
        {
            ISiteCommunicationChannel channel = null;

            GetContentDependentMetadataDetailResult result = new GetContentDependentMetadataDetailResult();

            List<GetContentDependentMetadataDetailEntity> listToProcess = null;

            var siteCommunicationURI = ServerUrlParser.GetSiteCommServiceUrl(parameters.RemoteUrl);

            // When the service URL points back at this server, the service class is called
            // in-process instead of through a WCF channel.
            if (EnvironmentHelper.IsLocalServerCall(siteCommunicationURI))
            {
                SiteCommunicationService wsLocal = new SiteCommunicationService();

                listToProcess = wsLocal.GetContentDependentMetadataDetail(masterContentBlock.ContentId.Value, masterContentBlock.LanguageId.Value,
                    parameters.RemoteConnectionInfo, parameters.RemoteSitePath);
            }
            else
            {


                ChannelManager<ISiteCommunicationChannel> manager = new ChannelManager<ISiteCommunicationChannel>();
                GetContentDependentMetadataDetailEntity[] itemToProcess = null;
                try
                {

                    channel = manager.GetNonStreamedChannel(siteCommunicationURI);
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();



                    itemToProcess = channel.GetContentDependentMetadataDetail(masterContentBlock.ContentId.Value, masterContentBlock.LanguageId.Value,
                        parameters.RemoteConnectionInfo, parameters.RemoteSitePath);



                }
                finally
                {
                    // Closing in finally releases the channel even when the remote call throws.
                    // The exception still propagates out to ParseMetadata's caller.
                    manager.Close();
                }

                // A null or empty remote array leaves listToProcess null, so nothing is parsed. An
                // in-process call that returns an empty list still reaches the parser, but with no
                // records.
                if (itemToProcess != null && itemToProcess.Length > 0)
                {
                    listToProcess = new List<GetContentDependentMetadataDetailEntity>();
                    listToProcess.AddRange(itemToProcess);
                }
            }



            if (listToProcess != null)
            {
                // Records are copied into a fresh result object so the remote path hands the
                // parser the same result type that the database handler produces.
                result.Records = new List<GetContentDependentMetadataDetailEntity>();
                result.Records.AddRange(listToProcess);

                UpdateLinksWithMetadataResults(links, parameters, siteDbCommonData, result, masterContentBlock);
            }
        }

        private static void ExecuteDBQueryForMetadata(GetContentDependentMetadataDetailParameter parameter, string connectionStringName,
            GetContentDependentMetadataDetailHandler handler, List<ContentDependencyLink> links, BasicSyncProfile parameters,
            ISiteDBCommonData siteDbCommonData, ContentDetail masterContentBlock)
        {
            parameter.ConnectionStringName = connectionStringName;

            // The handler's result is passed on whether or not it succeeded;
            // UpdateLinksWithMetadataResults makes that check.
            Jallavik.FileSync.Common.GetContentDependentMetadataDetailResult result = handler.Execute(parameter);

            UpdateLinksWithMetadataResults(links, parameters, siteDbCommonData, result, masterContentBlock);
        }

        private static void UpdateLinksWithMetadataResults(List<ContentDependencyLink> links, BasicSyncProfile parameters, ISiteDBCommonData siteDbCommonData,
            Jallavik.FileSync.Common.GetContentDependentMetadataDetailResult result, ContentDetail masterContentBlock)
        {
            // A failed result is logged together with its operation summary and produces no links.
            if (result.IsSuccessful() == false)
            {
                DebugWriter.WriteLine("contentdp", "Cannot proceed further as DB operations failed.");
                DebugWriter.WriteLine("contentdp", result.GetOperationSummary());
                return;
            }

            for (int i = 0; i < result.Records.Count; i++)
            {
                // Each record is parsed inside its own try block. An exception on one record, for
                // example a null MetaValue, is written to the console and the loop moves on to the
                // next record.
                try
                {
                    // Example: a MetaValue of "12;about.htm" splits into "12" and "about.htm",
                    // giving one content-block link and one URL link. A value with no semicolon is
                    // parsed whole.
                    if (result.Records[i].MetaValue.IndexOf(";") > -1)
                    {
                        string[] valueCollection = result.Records[i].MetaValue.Split(';');

                        if (valueCollection == null || valueCollection.Length == 0)
                        {
                            continue;
                        }

                        for (int k = 0; k < valueCollection.Length; k++)
                        {
                            ExtractLinksFromText(links, valueCollection[k], masterContentBlock);
                        }
                    }
                    else
                    {
                        ExtractLinksFromText(links, result.Records[i].MetaValue, masterContentBlock);
                    }



                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }
            }
        }

        /// <summary>
        /// Turns one metadata piece into exactly one link and appends it to the list.
        /// </summary>
        private static void ExtractLinksFromText(List<ContentDependencyLink> links, string text, ContentDetail masterContentBlock)
        {
            long contentId = -1;

            // A piece that parses as a long is treated as a content id. For example, "12" gives
            // FullLinkUrl "/cmslogin.aspx?id=12", marked as a relative content-block link.
            if (long.TryParse(text, out contentId) == true)
            {
                ContentDependencyLink link = new ContentDependencyLink();
                link.IsContentBlock = true;
                link.IsRelativePath = true;
                link.FullLinkUrl = string.Format("/CMSlogin.aspx?id={0}", contentId).ToLower();

                // Each link gets the result of its own Clone() call on the master, rather than a
                // shared reference to it.
                link.ParentContent = masterContentBlock.Clone() as ContentDetail;

                links.Add(link);
            }
            else
            {
                ContentDependencyLink link = new ContentDependencyLink();
                // The check is case-sensitive. Text that starts with neither "http" nor "/" is
                // made root-relative, so "Docs/A.pdf" becomes "/docs/a.pdf", while "/Docs/A.pdf"
                // is only lowercased.
                if (!text.StartsWith("http") && !text.StartsWith("/"))
                {
                    link.FullLinkUrl = "/" + text.ToLower();
                }
                else
                {
                    link.FullLinkUrl = text.ToLower();
                }

                link.IsContentBlock = false;

                link.ParentContent = masterContentBlock.Clone() as ContentDetail;

                links.Add(link);
            }
        }
    }
}
