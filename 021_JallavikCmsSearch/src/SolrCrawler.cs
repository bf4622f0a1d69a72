/*
 * Turns CMS change events (metadata, custom properties, tags, templates, catalog entries and URL
 * aliases) into crawl requests for a Solr-backed search admin service. The shorter Start overloads
 * fill in defaults and funnel into the three-argument StartIncrementalCrawl or the two-argument
 * StartFullCrawl. Those may filter the crawl type before calling FireIncrementalCrawl or
 * FireFullCrawl. A delayed incremental crawl only records its type in CrawlFlags. All other
 * requests are uploaded through SolrAdminConnector with the admin credentials from Settings. Every
 * request needs a non-blank core id from the cached SolrSettingsData, and errors are logged rather
 * than thrown.
 */
using System;
using System.Linq;

using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Search
{
    using Jallavik.Cms.Search.Solr;
    using Jallavik.Cms.Search.Solr.Proxies;

    public class SolrCrawler : CrawlerBase
    {
        private Solr.SolrSettingsData solrSettingsData;
        private Contracts.CrawlFlags crawlFlags;

        public SolrCrawler()
        {
            EkRequestInformation requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            // Built once per crawler from the current request's connection string; delayed
            // incremental crawls record their crawl type here instead of contacting the server.
            this.crawlFlags = Contracts.CrawlFlags.Create(requestInfo.ConnectionString);
        }

        private Solr.SolrSettingsData SolrSettingsData
        {
            get
            {
                // Built from Settings on first access and kept in the field for the life of this
                // crawler; every request reads its CoreId.
                if (solrSettingsData == null)
                {
                    solrSettingsData = Solr.SolrSettingsData.Create(this.Settings);
                }

                return solrSettingsData;
            }
        }

        private string ServiceEndpoint
        {
            get
            {
                // Returns AdminService unchanged, unlike the other crawler, which rebuilds a URL
                // from the host alone.
                return this.Settings.AdminService;
            }
        }

        private string CoreName
        {
            get
            {
                return SolrSettingsData.CoreId;
            }
        }

        /// <summary>
        /// Returns null when the core id is blank, when the connector returns nothing, or when any
        /// step throws, for example on a null Settings.Provider. The exception is only logged.
        /// </summary>
        public Contracts.Solr.SolrClusterState GetState()
        {
            Contracts.Solr.SolrClusterState state = null;

            try
            {
                Contracts.Solr.SolClusterStateRequest stateRequest = new Contracts.Solr.SolClusterStateRequest();
                stateRequest.CoreName = this.SolrSettingsData.CoreId;

                // A blank core id is logged, and no request is sent.
                if (string.IsNullOrWhiteSpace(stateRequest.CoreName))
                {
                    Log.WriteError("Failed to issue a GetState request to your search server due to a null or empty core name retrieved from the CMS database.");
                }
                else
                {
                    Contracts.Solr.SolrAdminConnectorRequest request = new Contracts.Solr.SolrAdminConnectorRequest();
                    request.Endpoint = this.Settings.AdminService;
                    request.User = this.Settings.Provider.AdminCredentials.Username;
                    request.Password = this.Settings.Provider.AdminCredentials.Password;
                    request.Domain = this.Settings.Provider.AdminCredentials.Domain;

                    // The query part of the URL is whatever the ToString of stateRequest produces,
                    // appended after the status path.
                    string url = "/solr/status?" + stateRequest;

                    Contracts.Solr.SolrClusterState data = SolrAdminConnector.Instance(request).GetObject<Contracts.Solr.SolrClusterState>(url);

                    if (data != null)
                    {
                        state = data;
                    }
                }
            }
            catch (Exception ex)
            {
                Log.WriteError(ex);
            }

            return state;
        }

        public override void StartIncrementalCrawl()
        {
            // The defaults chain from StartIncrementalCrawl() to (true), then to (true,
            // ContentData), then to (true, ContentData, true). That reaches
            // FireIncrementalCrawl(true, ContentData), which only sets the ContentData flag.
            this.StartIncrementalCrawl(true);
        }

        public override void StartIncrementalCrawl(bool isDelayed)
        {
            this.StartIncrementalCrawl(isDelayed, Contracts.CrawlType.ContentData);
        }
        
        public override void StartFullCrawl()
        {
            // StartFullCrawl() resolves to StartFullCrawl(ContentData, true) and so to
            // FireFullCrawl(ContentData).
            this.StartFullCrawl(Contracts.CrawlType.ContentData);
        }

        public override void StartIncrementalCrawl(Contracts.CrawlType crawlType)
        {
            this.StartIncrementalCrawl(true, crawlType);
        }

        public override void StartIncrementalCrawl(bool isDelayed, Contracts.CrawlType crawlType)
        {
            // Passing ignoreFlags as true means none of the shorter overloads reach the
            // community-member filter; only callers who pass false to the three-argument form get
            // it.
            this.StartIncrementalCrawl(isDelayed, crawlType, true);
        }

        public override void StartFullCrawl(Contracts.CrawlType crawlType)
        {
            this.StartFullCrawl(crawlType, true);
        }
        

        public override void StartIncrementalCrawl(bool isDelayed, Contracts.CrawlType crawlType, bool ignoreFlags)
        {
            // When ignoreFlags is true the filter is skipped and the crawl type passes through
            // unchanged.
            if (ignoreFlags)
            {
                this.FireIncrementalCrawl(isDelayed, crawlType);
            }
            else
            {
                // When community members are excluded, Metadata and Tags requests are dropped,
                // ContentData is narrowed to Content, and any other type passes as it is. For
                // example, (false, ContentData, false) with IncludeCommunityMembers false fires an
                // immediate Content crawl. A null Settings or Filter skips the filter.
                if (this.Settings != null && this.Settings.Filter != null && !this.Settings.Filter.IncludeCommunityMembers)
                {
                    if (crawlType == Contracts.CrawlType.Metadata || crawlType == Contracts.CrawlType.Tags)
                    {
                        return;
                    }

                    if (crawlType == Contracts.CrawlType.ContentData)
                    {
                        crawlType = Contracts.CrawlType.Content;
                    }
                }

                this.FireIncrementalCrawl(isDelayed, crawlType);
            }
        }

        public override void StartFullCrawl(Contracts.CrawlType crawlType, bool ignoreFlags)
        {
            if (ignoreFlags)
            {
                this.FireFullCrawl(crawlType);
            }
            else
            {
                // Same filtering as the incremental form. For example, StartFullCrawl(Tags, false)
                // with community members excluded sends nothing.
                if (this.Settings != null && this.Settings.Filter != null && !this.Settings.Filter.IncludeCommunityMembers)
                {
                    if (crawlType == Contracts.CrawlType.Metadata || crawlType == Contracts.CrawlType.Tags)
                    {
                        return;
                    }

                    if (crawlType == Contracts.CrawlType.ContentData)
                    {
                        crawlType = Contracts.CrawlType.Content;
                    }
                }

                this.FireFullCrawl(crawlType);
            }
        }

        private void FireIncrementalCrawl(bool isDelayed, Contracts.CrawlType crawlType)
        {
            // A disabled crawler does nothing at all, not even logging.
            if (this.IsEnabled)
            {
                Log.WriteInfo(string.Format("SolrCrawler: REQUESTING INCREMENTAL CRAWL ({0})", crawlType.ToString()));

                if (isDelayed)
                {
                    // Delayed requests record the type in crawlFlags and return without checking
                    // the core id or contacting the server.
                    this.crawlFlags.Set(crawlType);
                }
                else
                {
                    try
                    {
                        // A blank core id is logged, and the request is dropped.
                        if (!string.IsNullOrWhiteSpace(SolrSettingsData.CoreId))
                        {
                            Contracts.Solr.SolrIncrementalCrawlRequest request = new Contracts.Solr.SolrIncrementalCrawlRequest();
                            request.CoreName = SolrSettingsData.CoreId;
                            request.CrawlType = crawlType;

                            Contracts.Solr.SolrAdminConnectorRequest adminRequest = new Contracts.Solr.SolrAdminConnectorRequest()
                            { 
                                Endpoint = this.Settings.AdminService, 
                                User = this.Settings.Provider.AdminCredentials.Username, 
                                Password = this.Settings.Provider.AdminCredentials.Password, 
                                Domain = this.Settings.Provider.AdminCredentials.Domain
                            };
                            // The returned SolrCrawlResponse is not inspected; only an exception
                            // marks failure, and it is logged.
                            SolrAdminConnector.Instance(adminRequest).UploadObject<Contracts.Solr.SolrIncrementalCrawlRequest, Contracts.Solr.SolrCrawlResponse>(request, "/solr/admin/StartIncrementalCrawl");
                        }
                        else
                        {
                            Log.WriteError("Failed to issue an incremental crawl request to your search server due to a null or empty core name retrieved from the CMS database.");
                        }
                    }
                    catch (Exception ex)
                    {
                        Log.WriteError(ex);
                    }
                }
            }
        }

        private void FireFullCrawl(Contracts.CrawlType crawlType)
        {
            if (this.IsEnabled)
            {
                // Full crawls have no delayed path, so an enabled crawler always tries to send the
                // request at once.
                Log.WriteInfo("SolrCrawler: REQUESTING FULL CRAWL");

                try
                {
                    if (!string.IsNullOrWhiteSpace(SolrSettingsData.CoreId))
                    {
                        Contracts.Solr.SolrFullCrawlRequest request = new Contracts.Solr.SolrFullCrawlRequest();
                        request.CoreName = SolrSettingsData.CoreId;
                        request.CrawlType = crawlType;

                        Contracts.Solr.SolrAdminConnectorRequest adminRequest = new Contracts.Solr.SolrAdminConnectorRequest()
                        {
                            Endpoint = this.Settings.AdminService,
                            User = this.Settings.Provider.AdminCredentials.Username,
                            Password = this.Settings.Provider.AdminCredentials.Password,
                            Domain = this.Settings.Provider.AdminCredentials.Domain
                        };
                        SolrAdminConnector.Instance(adminRequest).UploadObject<Contracts.Solr.SolrFullCrawlRequest, Contracts.Solr.SolrCrawlResponse>(request, "/solr/admin/StartFullCrawl");
                    }
                    else
                    {
                        Log.WriteError("Failed to issue a full crawl request due to a null or empty core name retrieved from the CMS database.");
                    }
                }
                catch (Exception ex)
                {
                    Log.WriteError(ex);
                }
            }
        }

        public override void AddProperty(MetaTypeBaseData metaType)
        {
            // Adding metadata only logs; no crawl is started.
            Log.WriteInfo("SolrCrawler: Add - Metadata");
        }

        public override void UpdateProperty(MetaTypeBaseData metaType)
        {
            Log.WriteInfo("SolrCrawler: Update - Metadata");

            // Started ContentCrawl because ContentCrawl already does everything because metadata affects what content is included in the ContentData index
            this.StartContentCrawl(true);
        }

        public override void DeleteProperty(long propertyId)
        {
            Log.WriteInfo("SolrCrawler: Delete - Metadata");

            // Started ContentCrawl because ContentCrawl already does everything because metadata affects what content is included in the ContentData index
            this.StartContentCrawl(true);
        }

        public override void AddCustomProperty(CustomPropertyData data)
        {
            Log.WriteInfo("SearchServerCrawler: Add - Custom Property");

            // Do nothing because adding a custom property does not affect search (Content/UserData)
        }

        public override void UpdateCustomProperty(CustomPropertyData data)
        {
            Log.WriteInfo("SearchServerCrawler: Update - Custom Property");

            // Edits and deletions of a custom property definition start only the user crawl.
            this.StartUserCrawl(true);
        }

        public override void DeleteCustomProperty(long propertyId, int languageId)
        {
            Log.WriteInfo("SearchServerCrawler: Delete - Custom Property");

            this.StartUserCrawl(true);
        }

        public override void AddCustomPropertyObject(CustomPropertyObjectData data)
        {
            Log.WriteInfo("ICrawler: Add - Custom Property Assignment");

            // Assignment changes call the user crawl without arguments, unlike the definition
            // changes above.
            this.StartUserCrawl();
        }

        public override void UpdateCustomPropertyObject(CustomPropertyObjectData data)
        {
            Log.WriteInfo("ICrawler: Update - Custom Property Assignment");

            this.StartUserCrawl();
        }

        public override void DeleteCustomPropertyObject(long objectId, int languageId, Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            Log.WriteInfo("ICrawler: Delete - Custom Property Assignment");

            this.StartUserCrawl();
        }

        public override void TagObject(TagAssignmentData assignmentData)
        {
            Log.WriteInfo("ICrawler: Add - Tag Assignment");

            // User objects start the user crawl and community groups start the community-group
            // crawl. Every other object type, including any new enum value, starts the content
            // crawl. A null assignmentData throws here, and the exception is not caught.
            switch (assignmentData.ObjectType)
            {
                case Common.EkEnumeration.CMSObjectTypes.User:
                    this.StartUserCrawl();
                    break;

                case Common.EkEnumeration.CMSObjectTypes.CommunityGroup:
                    this.StartCommunityGroupCrawl();
                    break;

                default:
                    this.StartContentCrawl();
                    break;
            }
        }

        public override void DeleteObjectTag(long tagId, long objectId, Common.EkEnumeration.CMSObjectTypes objectType, long userId)
        {
            Log.WriteInfo("ICrawler: Delete - Tag Assignment");

            switch (objectType)
            {
                case Common.EkEnumeration.CMSObjectTypes.User:
                    this.StartUserCrawl();
                    break;

                case Common.EkEnumeration.CMSObjectTypes.CommunityGroup:
                    this.StartCommunityGroupCrawl();
                    break;

                default:
                    this.StartContentCrawl();
                    break;
            }
        }

        public override void AddTemplate(TemplateData data)
        {
            Log.WriteInfo("ICrawler: Add - Template");

            // Uses the same mapping by template type: User, then CommunityGroup, otherwise
            // content.
            switch (data.Type)
            {
                case Common.EkEnumeration.TemplateType.User:
                    this.StartUserCrawl();
                    break;

                case Common.EkEnumeration.TemplateType.CommunityGroup:
                    this.StartCommunityGroupCrawl();
                    break;

                default:
                    this.StartContentCrawl();
                    break;
            }
        }

        public override void DeleteTemplate(long id)
        {
            Log.WriteInfo("ICrawler: Delete - Template");

            // Only an id is known, so the template type cannot be chosen. The default incremental
            // crawl runs instead, which resolves to a delayed ContentData crawl.
            this.StartIncrementalCrawl();
        }

        public override void UpdateTemplate(TemplateData data)
        {
            Log.WriteInfo("ICrawler: Update - Template");

            switch (data.Type)
            {
                case Common.EkEnumeration.TemplateType.User:
                    this.StartUserCrawl();
                    break;

                case Common.EkEnumeration.TemplateType.CommunityGroup:
                    this.StartCommunityGroupCrawl();
                    break;

                default:
                    this.StartContentCrawl();
                    break;
            }
        }

        /// <summary>
        /// Changes to the XML index and its configuration start no crawl.
        /// </summary>
        public override void UpdateXmlIndex(XmlConfigData data)
        {
        }

        public override void DeleteXmlConfiguration(long id)
        {
        }

        public override void PublishCatalogEntry(long id)
        {
            // Publishing or deleting a catalog entry starts the product crawl, whatever the id.
            this.StartProductCrawl();
        }

        public override void DeleteCatalogEntry(long id)
        {
            this.StartProductCrawl();
        }

        public override void AddAlias(Settings.UrlAliasing.DataObjects.AliasData data)
        {
            // CommunityGroup and User aliases start their own crawls, and Taxonomy starts an
            // immediate full ContentData crawl. All other types start the content crawl. The rule,
            // enable, disable and delete handlers below use the same mapping.
            switch (data.Type)
            {
                case Common.EkEnumeration.AliasRuleType.CommunityGroup:
                    this.StartCommunityGroupCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.User:
                    this.StartUserCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.Taxonomy:
                    this.StartFullCrawl();
                    break;
                default:
                    this.StartContentCrawl(true);
                    break;
            }
        }

        public override void AddAliasRule(Settings.UrlAliasing.DataObjects.AliasRuleData data)
        {
            switch (data.Type)
            {
                case Common.EkEnumeration.AliasRuleType.CommunityGroup:
                    this.StartCommunityGroupCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.User:
                    this.StartUserCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.Taxonomy:
                    this.StartFullCrawl();
                    break;
                default:
                    this.StartContentCrawl(true);
                    break;
            }
        }

        public override void AddAutoAlias(UrlAliasAutoData data)
        {
            // Folder auto-aliases start the content crawl; every other auto-alias type starts a
            // full crawl.
            if (data.AutoAliasType == Common.EkEnumeration.AutoAliasType.Folder)
            {
                this.StartContentCrawl(true);
            }
            else
            {
                this.StartFullCrawl();
            }
        }

        public override void AddCommunityAlias(UrlAliasCommunityData data)
        {
            // CommunityGroup aliases start the group crawl; any other community alias type is
            // handled like a user alias.
            if (data.CommunityAliasType == Common.EkEnumeration.CommunityAliasType.CommunityGroup)
            {
                this.StartCommunityGroupCrawl(true);
            }
            else
            {
                this.StartUserCrawl(true);
            }
        }

        public override void AddManualAlias(UrlAliasManualData data)
        {
            // Manual aliases always start the content crawl, with no check on the data.
            this.StartContentCrawl(true);
        }

        public override void AddRegExAlias(UrlAliasRegExData data)
        {
            this.StartContentCrawl(true);
        }

        public override void DeleteAlias(Settings.UrlAliasing.DataObjects.AliasData data)
        {
            switch (data.Type)
            {
                case Common.EkEnumeration.AliasRuleType.CommunityGroup:
                    this.StartCommunityGroupCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.User:
                    this.StartUserCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.Taxonomy:
                    this.StartFullCrawl();
                    break;
                default:
                    this.StartContentCrawl(true);
                    break;
            }
        }

        public override void DeleteAliasRule(Settings.UrlAliasing.DataObjects.AliasRuleData data)
        {
            switch (data.Type)
            {
                case Common.EkEnumeration.AliasRuleType.CommunityGroup:
                    this.StartCommunityGroupCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.User:
                    this.StartUserCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.Taxonomy:
                    this.StartFullCrawl();
                    break;
                default:
                    this.StartContentCrawl(true);
                    break;
            }
        }

        public override void DeleteAutoAlias(long id)
        {
            // Only an id is known, so the alias type cannot be checked, and a full crawl runs
            // instead.
            this.StartFullCrawl();
        }

        public override void DeleteCommunityAlias(long id)
        {
            // The type of the deleted community alias is unknown here, so the community-member
            // crawl is used instead of choosing between the group and user crawls.
            this.StartCommunityMemberCrawl(true);
        }

        public override void DeleteManualAlias(long id)
        {
            this.StartContentCrawl(true);
        }

        public override void DeleteRegExAlias(long id)
        {
            this.StartContentCrawl(true);
        }

        public override void DisableAlias(Settings.UrlAliasing.DataObjects.AliasData data)
        {
            switch (data.Type)
            {
                case Common.EkEnumeration.AliasRuleType.CommunityGroup:
                    this.StartCommunityGroupCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.User:
                    this.StartUserCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.Taxonomy:
                    this.StartFullCrawl();
                    break;
                default:
                    this.StartContentCrawl(true);
                    break;
            }
        }

        public override void DisableAliasRule(Settings.UrlAliasing.DataObjects.AliasRuleData data)
        {
            switch (data.Type)
            {
                case Common.EkEnumeration.AliasRuleType.CommunityGroup:
                    this.StartCommunityGroupCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.User:
                    this.StartUserCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.Taxonomy:
                    this.StartFullCrawl();
                    break;
                default:
                    this.StartContentCrawl(true);
                    break;
            }
        }

        public override void EnableAlias(Settings.UrlAliasing.DataObjects.AliasData data)
        {
            switch (data.Type)
            {
                case Common.EkEnumeration.AliasRuleType.CommunityGroup:
                    this.StartCommunityGroupCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.User:
                    this.StartUserCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.Taxonomy:
                    this.StartFullCrawl();
                    break;
                default:
                    this.StartContentCrawl(true);
                    break;
            }
        }

        public override void EnableAliasRule(Settings.UrlAliasing.DataObjects.AliasRuleData data)
        {
            switch (data.Type)
            {
                case Common.EkEnumeration.AliasRuleType.CommunityGroup:
                    this.StartCommunityGroupCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.User:
                    this.StartUserCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.Taxonomy:
                    this.StartFullCrawl();
                    break;
                default:
                    this.StartContentCrawl(true);
                    break;
            }
        }

        public override void UpdateAlias(Settings.UrlAliasing.DataObjects.AliasData data)
        {
            switch (data.Type)
            {
                case Common.EkEnumeration.AliasRuleType.CommunityGroup:
                    this.StartCommunityGroupCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.User:
                    this.StartUserCrawl(true);
                    break;
                // Unlike the other alias handlers, a Taxonomy alias update starts a delayed
                // incremental ContentData crawl instead of a full crawl.
                case Common.EkEnumeration.AliasRuleType.Taxonomy:
                    this.StartIncrementalCrawl(true);
                    break;
                default:
                    this.StartContentCrawl(true);
                    break;
            }
        }

        public override void UpdateManualAlias(UrlAliasManualData data)
        {
            this.StartContentCrawl(true);
        }

        public override void UpdateAliasRule(Settings.UrlAliasing.DataObjects.AliasRuleData data)
        {
            switch (data.Type)
            {
                case Common.EkEnumeration.AliasRuleType.CommunityGroup:
                    this.StartCommunityGroupCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.User:
                    this.StartUserCrawl(true);
                    break;
                case Common.EkEnumeration.AliasRuleType.Taxonomy:
                    this.StartFullCrawl();
                    break;
                default:
                    this.StartContentCrawl(true);
                    break;
            }
        }

        public override void UpdateAliasSetting(string settingsName, object settingsValue)
        {
            // Names are compared exactly and case-sensitively. settingsValue is never read, so the
            // crawl runs whether a setting was turned on or off. Global and taxonomy aliasing
            // start a full crawl, user and group aliasing start their own crawls, and any other
            // name starts the content crawl.
            if (settingsName == "IsAliasingEnabled")
            {
                this.StartFullCrawl();
            }
            else if (settingsName == "IsUserAliasingEnabled")
            {
                this.StartUserCrawl(true);
            }
            else if (settingsName == "IsGroupAliasingEnabled")
            {
                this.StartCommunityGroupCrawl(true);
            }
            else if (settingsName == "IsTaxonomyAliasingEnabled")
            {
                this.StartFullCrawl();
            }
            else
            {
                this.StartContentCrawl(true);
            }
        }

        public override void UpdateAutoAlias(UrlAliasAutoData data)
        {
            // Same split as in AddAutoAlias: Folder starts the content crawl, and anything else
            // starts a full crawl.
            if (data.AutoAliasType == Common.EkEnumeration.AutoAliasType.Folder)
            {
                this.StartContentCrawl(true);
            }
            else
            {
                this.StartFullCrawl();
            }
        }

        public override void UpdateCommunityAlias(UrlAliasCommunityData data)
        {
            if (data.CommunityAliasType == Common.EkEnumeration.CommunityAliasType.CommunityGroup)
            {
                this.StartCommunityGroupCrawl(true);
            }
            else
            {
                this.StartUserCrawl(true);
            }
        }

        public override void UpdateRegExAlias(UrlAliasRegExData data)
        {
            // Edits to regular-expression aliases, like edits to manual ones, always start the
            // content crawl.
            this.StartContentCrawl(true);
        }
    }
}
