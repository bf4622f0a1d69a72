/*
 * Turns change notifications from the CMS into requests for search crawls, and leaves the crawl
 * itself to derived classes through the abstract StartIncrementalCrawl and StartFullCrawl
 * overloads. Each public handler logs the event and picks a route. Some handlers call the abstract
 * starters directly. Others go through protected Start…Crawl helpers, which check IsEnabled and
 * then a flag on the current settings' Filter before choosing a full or incremental crawl of a
 * CrawlType. Content-based routes look items up by id when only an id is given, and skip metadata
 * system folders, the built-in user and content that is neither live, pending nor a forum.
 * Settings are fetched again on every access, while the enabled state and request-info provider
 * are static and shared by every instance.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Search.Contracts;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Every event handler here is virtual, so a derived crawler can replace a route without
    /// touching the helpers. The helpers end in the abstract starters, whose overloads with a
    /// CrawlType are the only ones called with a crawl category.
    /// </summary>
    public abstract class CrawlerBase : ICrawler
    {
        /// <summary>
        /// Folder name that IsSystemFolder matches case-insensitively. Folder events and content
        /// crawls for items under it are skipped wherever IsSystemFolder or IsSystemContent is
        /// checked.
        /// </summary>
        private const string MetadataSystemFolder = "_meta_";
        /// <summary>
        /// Status value that IsActiveContent treats as published, alongside the literal M.
        /// </summary>
        private const string PublishedContentStatus = "A";
        /// <summary>
        /// Id that IsSystemUser compares against UserData.Id, so add and update events for that
        /// account start no crawl.
        /// </summary>
        private const long BuiltinUserId = EkConstants.BuiltIn;
        /// <summary>
        /// Setting names for which UpdateAliasSetting asks for a full crawl instead of an
        /// incremental one; the user and group entries are sent on to a full community member
        /// crawl. List.Contains matches exactly and case-sensitively. The strings repeat those in
        /// AliasingSettingNames as separate literals, so changing one set does not change the
        /// other.
        /// </summary>
        private static readonly List<string> _fullCrawlAliasingSettingNames = new List<string> { "IsAliasingEnabled", "IsManualAliasingEnabled", "IsFolderAliasingEnabled", "IsTaxonomyAliasingEnabled", "IsRegExAliasingEnabled", "IsGroupAliasingEnabled", "IsUserAliasingEnabled" };

        /// <summary>
        /// Assigned once, when the type is first initialised, and shared by every instance and
        /// subclass; later changes in the factory are not picked up by this field.
        /// </summary>
        private static IRequestInfoProvider _requestInfoProvider = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider();

        /// <summary>
        /// The parameterless overloads are called directly by many handlers below, so no IsEnabled
        /// or Filter check happens on those routes in this class. The CrawlType overloads are
        /// reached through the gated Start…Crawl helpers.
        /// </summary>
        public abstract void StartIncrementalCrawl();

        public abstract void StartIncrementalCrawl(bool isDelayed);

        public abstract void StartFullCrawl();

        public abstract void StartIncrementalCrawl(CrawlType crawlType);

        public abstract void StartIncrementalCrawl(bool isDelayed, CrawlType crawlType);

        public abstract void StartFullCrawl(CrawlType crawlType);

        public abstract void StartIncrementalCrawl(bool isDelayed, CrawlType crawlType, bool ignoreFlags);

        public abstract void StartFullCrawl(CrawlType crawlType, bool ignoreFlags);

        /// <summary>
        /// May be null if the current request does not reach RequestInfo.Initialize(),
        /// eg. in EkArg rendering handlers.
        /// </summary>
        protected static IRequestInfoProvider RequestInfo
        {
            get
            {
                return _requestInfoProvider;
            }
        }

        /// <summary>
        /// Asks the factory for the settings item on every access, with no caching. The helpers
        /// below copy it into a local once, so the Filter null check and the flag read use the same
        /// object and cost one provider call.
        /// </summary>
        protected SearchSettingsData Settings
        {
            get
            {
                return ObjectFactory.GetSearchSettings().GetItem();
            }
        }

        /// <summary>
        /// Static, so every CrawlerBase subclass and instance shares it. Once a value has been
        /// stored, the getter returns it for the life of the process without reading settings
        /// again.
        /// </summary>
        private static bool? _isEnabled;

        /// <summary>
        /// Gets whether the Crawler is enabled in the current environment, i.e. whether
        /// search settings are available.
        /// </summary>
        protected virtual bool IsEnabled
        {
            get
            {
                if (_isEnabled.HasValue == false)
                {
                    try
                    {
                        // Settings is read twice here and each read calls the settings provider
                        // again. An exception from the provider reports false for this call only;
                        // nothing is cached, so a later access asks the provider again.
                        _isEnabled = Settings != null && Settings != SearchSettingsData.Empty;
                    }
                    catch
                    {
                        return false;
                    }
                }

                // Only reached after a successful evaluation, so the nullable always has a value
                // here.
                return _isEnabled.Value;
            }
        }

        /// <summary>
        /// The bool from StartContentCrawl is discarded. Whether anything is crawled depends on the
        /// item's status, folder, path and type, as decided there.
        /// </summary>
        public virtual void AddContent(ContentData content)
        {
            Log.WriteInfo("ICrawler: Add - Content");
            StartContentCrawl(content);
        }

        public virtual void UpdateContent(ContentData content)
        {
            Log.WriteInfo("ICrawler: Update - Content");
            StartContentCrawl(content);
        }

        /// <summary>
        /// Only the id is available, so the item is looked up again. If the lookup yields null,
        /// StartContentCrawl falls back to a general HTML content crawl; otherwise the item's own
        /// status and type decide, as for an update.
        /// </summary>
        public virtual void DeleteContent(long contentId)
        {
            Log.WriteInfo("ICrawler: Delete - Content");
            StartContentCrawl(GetContent(contentId));
        }

        /// <summary>
        /// A null folder is not a system folder, so it passes this check, and StartFolderCrawl then
        /// returns without crawling.
        /// </summary>
        public virtual void AddFolder(FolderData folder)
        {
            if (IsSystemFolder(folder) == false)
            {
                Log.WriteInfo("ICrawler: Add - Folder");
                StartFolderCrawl(folder);
            }
        }

        public virtual void UpdateFolder(FolderData folder)
        {
            if (IsSystemFolder(folder) == false)
            {
                Log.WriteInfo("ICrawler: Update - Folder");
                StartFolderCrawl(folder);
            }
        }

        /// <summary>
        /// Unlike add and update, no system-folder check is made here. If the lookup returns null,
        /// StartFolderCrawl does nothing.
        /// </summary>
        public virtual void DeleteFolder(long folderId)
        {
            Log.WriteInfo("ICrawler: Delete - Folder");
            StartFolderCrawl(GetFolder(folderId));
        }

        /// <summary>
        /// sourceFolderId is not read. Whether anything is crawled depends only on the destination
        /// folder's FolderType, looked up fresh by id.
        /// </summary>
        public virtual void CopyFolder(long sourceFolderId, long destinationFolderId)
        {
            var destinationFolder = GetFolder(destinationFolderId);
            if (destinationFolder != null && IsSystemFolder(destinationFolder) == false)
            {
                Log.WriteInfo("ICrawler: Copy - Folder");
                StartFolderCrawl(destinationFolder);
            }
        }

        public virtual void MoveFolder(long folderId)
        {
            // The folder is read again by id, so the crawl is chosen from its current FolderType.
            var folder = GetFolder(folderId);
            if (folder != null && IsSystemFolder(folder) == false)
            {
                Log.WriteInfo("ICrawler: Move - Folder");
                StartFolderCrawl(folder);
            }
        }

        /// <summary>
        /// Metadata definitions, custom property definitions, the XML index and most alias changes
        /// all call the parameterless full crawl directly. No CrawlType is passed, so the derived
        /// class decides what a full crawl covers.
        /// </summary>
        public virtual void AddProperty(MetaTypeBaseData metaType)
        {
            Log.WriteInfo("ICrawler: Add - Metadata");
            StartFullCrawl();
        }

        public virtual void UpdateProperty(MetaTypeBaseData metaType)
        {
            Log.WriteInfo("ICrawler: Update - Metadata");
            StartFullCrawl();
        }

        public virtual void DeleteProperty(long propertyId)
        {
            Log.WriteInfo("ICrawler: Delete - Metadata");
            StartFullCrawl();
        }

        public virtual void AddCustomProperty(Common.CustomPropertyData data)
        {
            Log.WriteInfo("ICrawler: Add - Custom Property");
            StartFullCrawl();
        }

        public virtual void UpdateCustomProperty(Common.CustomPropertyData data)
        {
            Log.WriteInfo("ICrawler: Update - Custom Property");
            StartFullCrawl();
        }

        public virtual void DeleteCustomProperty(long propertyId, int languageId)
        {
            Log.WriteInfo("ICrawler: Delete - Custom Property");
            StartFullCrawl();
        }

        public virtual void AddCustomPropertyObject(Common.CustomPropertyObjectData data)
        {
            // Property assignments start an incremental User crawl, which StartUserCrawl gates on
            // Filter.IncludeCommunityMembers.
            Log.WriteInfo("ICrawler: Add - Custom Property Assignment");
            StartUserCrawl();
        }

        public virtual void UpdateCustomPropertyObject(Common.CustomPropertyObjectData data)
        {
            Log.WriteInfo("ICrawler: Update - Custom Property Assignment");
            StartUserCrawl();
        }

        public virtual void DeleteCustomPropertyObject(long objectId, int languageId, Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            Log.WriteInfo("ICrawler: Delete - Custom Property Assignment");
            StartUserCrawl();
        }

        // User Custom Properties Data.
        public virtual void AddUserProperty(UserCustomPropertyData data)
        {
            // Property definitions for users ask for a full User crawl, in contrast to the
            // incremental one used for property assignments above.
            Log.WriteInfo("ICrawler: Add - User Property");
            StartUserCrawl(true);
        }

        public virtual void UpdateUserProperty(UserCustomPropertyData data)
        {
            Log.WriteInfo("ICrawler: Update - User Property");
            StartUserCrawl(true);
        }

        public virtual void DeleteUserProperty(long propertyId)
        {
            Log.WriteInfo("ICrawler: Delete - User Property");
            StartUserCrawl(true);
        }

        public virtual void AddUser(UserData user)
        {
            // A null user does not match the built-in id, so it still leads to a crawl request.
            if (IsSystemUser(user) == false)
            {
                Log.WriteInfo("ICrawler: Add - User");
                StartUserCrawl();
            }
        }

        public virtual void UpdateUser(UserData user)
        {
            if (IsSystemUser(user) == false)
            {
                Log.WriteInfo("ICrawler: Update - User");
                StartUserCrawl();
            }
        }

        public virtual void DeleteUser(long userId)
        {
            // Only the id is known, so the built-in user is not filtered out here.
            Log.WriteInfo("ICrawler: Delete - User");
            StartUserCrawl();
        }

        public virtual void AddColleague(long userId, long userId2)
        {
            // Neither id is read; any colleague change starts an incremental User crawl.
            Log.WriteInfo("ICrawler: Add Colleague");
            StartUserCrawl();
        }

        public virtual void DeleteColleague(long userId, long userId2)
        {
            Log.WriteInfo("ICrawler: Delete Colleague");
            StartUserCrawl();
        }

        public virtual void AddGroup(CommunityGroupData Group)
        {
            Log.WriteInfo("ICrawler: Add - Group");
            // Group changes are gated on Filter.IncludeCommunityMembers, the same flag used for
            // members; no separate group flag is checked.
            StartCommunityGroupCrawl();
        }

        public virtual void UpdateGroup(CommunityGroupData Group)
        {
            Log.WriteInfo("ICrawler: Update - Group");
            StartCommunityGroupCrawl();
        }

        public virtual void DeleteGroup(long GroupId)
        {
            Log.WriteInfo("ICrawler: Delete - Group");
            StartCommunityGroupCrawl();
        }

        public virtual void AddLibraryItem(LibraryData data)
        {
            // Delegates to UpdateLibraryItem, which logs its own Update line as well, so an add
            // writes two log entries.
            Log.WriteInfo("ICrawler: Add - Library Item");
            UpdateLibraryItem(data);
        }

        // Unlike most search providers, we still need incremental on content as several document types
        // are stored in a table out of the search provider's control.
        public virtual void UpdateLibraryItem(LibraryData data)
        {
            // A null item, for example from a failed lookup in DeleteLibraryItem, returns without
            // logging or crawling.
            if (data != null)
            {
                Log.WriteInfo("ICrawler: Update - Library Item");
                // LibraryDataType holds strings, so these are case-sensitive string comparisons
                // against data.Type.
                if (data.Type == LibraryDataType.QuickLinks ||
                    data.Type == LibraryDataType.Forms)
                {
                    // Quick links and forms tied to content (sub type 0, positive ContentId) are
                    // crawled through the content route. The method returns even when the lookup
                    // finds nothing. For example, a "forms" item with ContentSubType 1 skips this
                    // block and ends in StartLibraryCrawl.
                    if (data.ContentSubType == 0 && data.ContentId > 0)
                    {
                        var content = GetContent(data);
                        if (content != null)
                        {
                            StartContentCrawl(content);
                        }
                        return;
                    }
                }
                // Hyperlink items never start a crawl.
                if (data.Type != LibraryDataType.Hyperlinks)
                {
                    if (data.Type == LibraryDataType.Images)
                    {
                        // A library image whose content row has the Images content type starts a
                        // document crawl gated by IncludeDocuments. If the content is missing or
                        // has another type, the item goes to the library crawl instead.
                        var content = GetContent(data);
                        if (content != null)
                        {
                            if (content.ContType == (int)ContentType.Images)
                            {
                                // Right now, IMAGES is the content type for EkML documents
                                // and we need to respond with a documents crawl
                                StartDocumentCrawl();
                                return;
                            }
                        }
                        // Not documents, so just crawl the library
                        StartLibraryCrawl(data);
                        return;
                    }
                    // Every other type, including files and quick links or forms that failed the
                    // test above, gets an ungated incremental Content crawl.
                    StartLibraryCrawl(data);
                }
            }
        }

        public virtual void DeleteLibraryItem(long id)
        {
            Log.WriteInfo("ICrawler: Delete - Library Item");
            // If the lookup returns null, UpdateLibraryItem does nothing beyond this log line.
            UpdateLibraryItem(GetLibraryItem(id));
        }

        public virtual void AddTaxonomyItem(TaxonomyBaseData data)
        {
            Log.WriteInfo("ICrawler: Add - Taxonomy");
            // Taxonomy and tag changes call the parameterless incremental crawl directly, with no
            // CrawlType and no gating in this class.
            StartIncrementalCrawl();
        }

        public virtual void UpdateTaxonomyItem(TaxonomyBaseData data)
        {
            Log.WriteInfo("ICrawler: Update - Taxonomy");
            StartIncrementalCrawl();
        }

        public virtual void DeleteTaxonomyItem(long id)
        {
            Log.WriteInfo("ICrawler: Delete - Taxonomy");
            StartIncrementalCrawl();
        }

        public virtual void AddXmlConfiguration(XmlConfigData data)
        {
            // Nothing to do: response occurs when we updated the XmlIndex.
        }

        public virtual void UpdateXmlConfiguration(XmlConfigData data)
        {
            // Nothing to do: response occurs when we updated the XmlIndex.
        }

        public virtual void DeleteXmlConfiguration(long id)
        {
            // Nothing to do: response occurs when we updated the XmlIndex.
        }

        public virtual void UpdateXmlIndex(XmlConfigData data)
        {
            Log.WriteInfo("ICrawler: UpdateXmlIndex - Smart Form");
            // Smart form index changes are answered with a full crawl, which is why the
            // XmlConfiguration handlers above do nothing.
            StartFullCrawl();
        }

        public virtual void TagObject(TagAssignmentData assignmentData)
        {
            Log.WriteInfo("ICrawler: Add - Tag Assignment");
            StartIncrementalCrawl();
        }

        public virtual void DeleteObjectTag(long tagId, long objectId, Common.EkEnumeration.CMSObjectTypes objectType, long userId)
        {
            Log.WriteInfo("ICrawler: Delete - Tag Assignment");
            StartIncrementalCrawl();
        }

        /// <summary>
        /// Handle a work request to add or update a Product in the search index.
        /// </summary>
        /// <remarks>
        /// This handles both add and update responses as the Catalog Server maintains an identifier for
        /// the pair, so responding to both operation requests with an "is stale" check can ensure that
        /// the item in question and any other items owned by the content are not stale in the search index.
        /// </remarks>
        /// <param name="id">
        /// The Catalog Entry identifier.
        /// </param>
        public virtual void PublishCatalogEntry(long id)
        {
            Log.WriteInfo("ICrawler: Add/Update - Catalog Entry");
            // The id is not read. Any published entry requests an incremental Content crawl gated
            // by Filter.IncludeProducts.
            StartProductCrawl();
        }

        /// <summary>
        /// Handle a work request to delete a Product from the search index.
        /// </summary>
        /// <param name="id">
        /// The Catalog Entry identifier.
        /// </param>
        public virtual void DeleteCatalogEntry(long id)
        {
            // Nothing to do: deletions are pruned after an update, as is the recorded date of the last full update.
        }

        public virtual void PublishWebEvent(Common.Calendar.WebEventData eventData)
        {
            Log.WriteInfo("ICrawler: Add/Update - Calendar Event");
            // Calendar events and blog comments start a general incremental Content crawl gated by
            // Filter.IncludeHtmlContent; the event data and ids are not read.
            StartContentCrawl();
        }

        public virtual void DeleteWebEvent(long id)
        {
            Log.WriteInfo("ICrawler: Delete - Calendar Event");
            StartContentCrawl();
        }

        public virtual void AddBlogComment(BlogComment comment)
        {
            Log.WriteInfo("ICrawler: Add - Blog Comment");
            StartContentCrawl();
        }

        public virtual void AddDiscussionTopic(DiscussionTopic topic)
        {
            Log.WriteInfo("ICrawler: Add - Discussion Topic");
            // Discussion topics and replies are gated by Filter.IncludeForums and run as
            // incremental Content crawls.
            StartForumCrawl();
        }

        public virtual void AddDiscussionReply(TaskData reply)
        {
            Log.WriteInfo("ICrawler: Add - Discussion Reply");
            StartForumCrawl();
        }

        public virtual void UpdateDiscussionTopic(DiscussionTopic topic)
        {
            Log.WriteInfo("ICrawler: Update - Discussion Topic");
            StartForumCrawl();
        }

        public virtual void AddAlias(AliasData data)
        {
            Log.WriteInfo("ICrawler: Add - Alias");
            // Every alias and alias-rule change asks for a parameterless full crawl, whatever data
            // is passed.
            StartFullCrawl();
        }

        public virtual void UpdateAlias(AliasData data)
        {
            Log.WriteInfo("ICrawler: Update - Alias");
            StartFullCrawl();
        }

        public virtual void DeleteAlias(AliasData data)
        {
            Log.WriteInfo("ICrawler: Delete - Alias");
            StartFullCrawl();
        }

        public virtual void DisableAlias(AliasData data)
        {
            Log.WriteInfo("ICrawler: Disable - Alias");
            StartFullCrawl();
        }

        public virtual void EnableAlias(AliasData data)
        {
            Log.WriteInfo("ICrawler: Enable - Alias");
            StartFullCrawl();
        }

        public virtual void AddAliasRule(AliasRuleData data)
        {
            Log.WriteInfo("ICrawler: Add - Alias");
            StartFullCrawl();
        }

        public virtual void UpdateAliasRule(AliasRuleData data)
        {
            Log.WriteInfo("ICrawler: Update - Alias");
            StartFullCrawl();
        }

        public virtual void DeleteAliasRule(AliasRuleData data)
        {
            Log.WriteInfo("ICrawler: Delete - Alias");
            StartFullCrawl();
        }

        public virtual void DisableAliasRule(AliasRuleData data)
        {
            Log.WriteInfo("ICrawler: Disable - Alias");
            StartFullCrawl();
        }

        public virtual void EnableAliasRule(AliasRuleData data)
        {
            Log.WriteInfo("ICrawler: Enable - Alias");
            StartFullCrawl();
        }

        public virtual void AddManualAlias(UrlAliasManualData data)
        {
            Log.WriteInfo("ICrawler: Add - Manual Alias");
            StartFullCrawl();
        }

        public virtual void AddAutoAlias(UrlAliasAutoData data)
        {
            Log.WriteInfo("ICrawler: Add - Auto Alias");
            StartFullCrawl();
        }

        public virtual void AddRegExAlias(UrlAliasRegExData data)
        {
            Log.WriteInfo("ICrawler: Add - RegEx Alias");
            StartFullCrawl();
        }

        public virtual void AddCommunityAlias(UrlAliasCommunityData data)
        {
            Log.WriteInfo("ICrawler: Add - Community Alias");
            // Community aliases ask for a full CommunityMembers crawl instead of a general full
            // crawl, gated by IncludeCommunityMembers.
            StartCommunityMemberCrawl(true);
        }

        public virtual void UpdateManualAlias(UrlAliasManualData data)
        {
            Log.WriteInfo("ICrawler: Update - Manual Alias");
            StartFullCrawl();
        }

        public virtual void UpdateAutoAlias(UrlAliasAutoData data)
        {
            Log.WriteInfo("ICrawler: Update - Auto Alias");
            StartFullCrawl();
        }

        public virtual void UpdateRegExAlias(UrlAliasRegExData data)
        {
            Log.WriteInfo("ICrawler: Update - RegEx Alias");
            StartFullCrawl();
        }

        public virtual void UpdateCommunityAlias(UrlAliasCommunityData data)
        {
            Log.WriteInfo("ICrawler: Update - Community Alias");
            StartCommunityMemberCrawl(true);
        }

        public virtual void DeleteManualAlias(long id)
        {
            Log.WriteInfo("ICrawler: Delete - Manual Alias");
            StartFullCrawl();
        }

        public virtual void DeleteAutoAlias(long id)
        {
            Log.WriteInfo("ICrawler: Delete - Auto Alias");
            StartFullCrawl();
        }

        public virtual void DeleteRegExAlias(long id)
        {
            Log.WriteInfo("ICrawler: Delete - RegEx Alias");
            StartFullCrawl();
        }

        public virtual void DeleteCommunityAlias(long id)
        {
            Log.WriteInfo("ICrawler: Delete - Community Alias");
            StartCommunityMemberCrawl(true);
        }

        public virtual void UpdateAliasSetting(string settingsName, object settingsValue)
        {
            Log.WriteInfo("ICrawler: Update - Alias Setting");
            // settingsValue is not read, so turning a setting on or off is handled the same way.
            // For example, "IsFolderAliasingEnabled" gives StartFullCrawl(),
            // "IsUserAliasingEnabled" gives a full CommunityMembers crawl, and
            // "isfolderaliasingenabled" (wrong case) or any other name gives a parameterless
            // incremental crawl.
            if (_fullCrawlAliasingSettingNames.Contains(settingsName))
            {
                if (settingsName == "IsUserAliasingEnabled" || settingsName == "IsGroupAliasingEnabled")
                {
                    StartCommunityMemberCrawl(true);
                }
                else
                {
                    StartFullCrawl();
                }
            }
            else
            {
                StartIncrementalCrawl();
            }
        }

        public virtual void AddTemplate(TemplateData data)
        {
            Log.WriteInfo("ICrawler: Add - Template");
            // Delegates to UpdateTemplate, so both log lines are written and the template type
            // chooses the crawl.
            UpdateTemplate(data);
        }

        public virtual void DeleteTemplate(long id)
        {
            Log.WriteInfo("ICrawler: Delete - Template");
            // Only the id is known, so the template type cannot be used and a parameterless
            // incremental crawl is requested.
            StartIncrementalCrawl();
        }

        public virtual void UpdateTemplate(TemplateData data)
        {
            Log.WriteInfo("ICrawler: Update - Template");
            switch (data.Type)
            {
                // Structured templates start an HTML-gated incremental Content crawl. Profile and
                // message templates start an incremental CommunityMembers crawl. Any other type
                // falls back to the parameterless incremental crawl.
                case Common.EkEnumeration.TemplateType.Structured:
                    StartContentCrawl();
                    break;
                case Common.EkEnumeration.TemplateType.Profile:
                case Common.EkEnumeration.TemplateType.Message:
                    StartCommunityMemberCrawl();
                    break;
                default:
                    StartIncrementalCrawl();
                    break;
            }
        }

        public virtual void AddPermission(PermissionData data)
        {
            Log.WriteInfo("ICrawler: Add - Permission");
            // All three permission events share StartPermissionCrawl, which only handles
            // UserPermissionData.
            StartPermissionCrawl(data);
        }

        public virtual void UpdatePermission(PermissionData data)
        {
            Log.WriteInfo("ICrawler: Update - Permission");
            StartPermissionCrawl(data);
        }

        public virtual void DeletePermission(PermissionData data)
        {
            Log.WriteInfo("ICrawler: Delete - Permission");
            StartPermissionCrawl(data);
        }

        public virtual void UpdateItemInheritance(long itemId, string requestType, bool enable)
        {
            // The type string is lowercased with the invariant culture, so "Folder" and "FOLDER"
            // match. enable is not read, and the item is looked up by id. A null lookup result
            // means no folder crawl, or the general HTML content crawl for content.
            switch (requestType.ToLowerInvariant())
            {
                case "folder":
                    StartFolderCrawl(GetFolder(itemId));
                    break;
                case "content":
                    StartContentCrawl(GetContent(itemId));
                    break;
                default:
                    StartIncrementalCrawl();
                    break;
            }
        }

        public virtual void UpdatePrivateSetting(long itemId, string requestType, bool enable)
        {
            // Routes the same way as UpdateItemInheritance; the enable flag does not affect the
            // choice.
            switch (requestType.ToLowerInvariant())
            {
                case "folder":
                    StartFolderCrawl(GetFolder(itemId));
                    break;
                case "content":
                    StartContentCrawl(GetContent(itemId));
                    break;
                default:
                    StartIncrementalCrawl();
                    break;
            }
        }

        /// <summary>
        /// Returns true only when a crawl was requested. The order of checks is IsEnabled, then a
        /// null item, then IsCrawlNeeded, then workspace path, then content type. For example, a
        /// published document with IncludeDocuments off returns false and requests nothing.
        /// </summary>
        protected bool StartContentCrawl(ContentData content)
        {
            bool result = false;

            if (IsEnabled)
            {
                if (content == null)
                {
                    // Cannot determine information: start an expensive crawl that contains all relevant information.
                    result = StartContentCrawl();
                }
                else if (IsCrawlNeeded(content))
                {
                    // Workspace content goes to the community content crawl without its ContType
                    // being examined.
                    if (IsWorkspaceContent(content))
                    {
                        result = StartCommunityContentCrawl();
                    }
                    else
                    {
                        switch (content.ContType)
                        {
                            // Folder-like and structural types cannot be narrowed, so they get the
                            // general HTML-gated content crawl.
                            case (int)ContentType.Folder:
                            case (int)ContentType.Calendar:
                            case (int)ContentType.MasterPage:
                            case (int)ContentType.SiteMap:
                            case (int)ContentType.Links:
                                result = StartContentCrawl();
                                break;

                            // File-based types, including Images, are gated by
                            // Filter.IncludeDocuments.
                            case (int)ContentType.Documents:
                            case (int)ContentType.Files:
                            case (int)ContentType.Forms:
                            case (int)ContentType.MultimediaMedia:
                            case (int)ContentType.MultimediaMediaAnyUpload:
                            case (int)ContentType.Images:
                                result = StartDocumentCrawl();
                                break;
                            case (int)ContentType.Forums:
                                result = StartForumCrawl();
                                break;
                            case (int)ContentType.Catalog:
                                result = StartProductCrawl();
                                break;

                            // Ordinary content is not checked against any Filter flag: the
                            // incremental Content crawl is always requested and true returned.
                            default: // regular content responses
                                StartIncrementalCrawl(CrawlType.Content);
                                result = true;
                                break;
                        }
                    }
                }
            }

            return result;
        }

        protected bool StartContentCrawl()
        {
            return StartContentCrawl(false);
        }

        /// <summary>
        /// Returns false when disabled, when Filter is null or when IncludeHtmlContent is false;
        /// otherwise the crawl is requested and true returned.
        /// </summary>
        protected bool StartContentCrawl(bool fullCrawl)
        {
            bool result = false;

            if (IsEnabled)
            {
                var settings = Settings;
                if (settings.Filter != null && settings.Filter.IncludeHtmlContent)
                {
                    if (fullCrawl)
                    {
                        StartFullCrawl(CrawlType.Content);
                    }
                    else
                    {
                        StartIncrementalCrawl(CrawlType.Content);
                    }
                    result = true;
                }
            }

            return result;
        }

        /// <summary>
        /// Returns false for a null folder and for any FolderType not listed below, and then
        /// nothing is crawled.
        /// </summary>
        protected bool StartFolderCrawl(FolderData folder)
        {
            bool result = false;

            if (IsEnabled && folder != null)
            {
                // FolderType is cast to the enumeration, so an unlisted numeric value simply
                // matches no case.
                switch ((Common.EkEnumeration.FolderType)folder.FolderType)
                {
                    case Common.EkEnumeration.FolderType.ContentForum:
                    case Common.EkEnumeration.FolderType.Article:
                    case Common.EkEnumeration.FolderType.Newsletter:
                    case Common.EkEnumeration.FolderType.StagedContentMhd:
                    case Common.EkEnumeration.FolderType.StagedContentDms:
                    case Common.EkEnumeration.FolderType.StagedContentContComment:
                    case Common.EkEnumeration.FolderType.Taxonomy:
                    case Common.EkEnumeration.FolderType.CustomType:
                        // The || short-circuits, so the document crawl is only tried when HTML
                        // content is not included. Both issue the same incremental Content crawl,
                        // so one request covers either case.
                        result = StartContentCrawl() || StartDocumentCrawl();
                        break;
                    case Common.EkEnumeration.FolderType.Catalog:
                        result = StartProductCrawl();
                        break;
                    case Common.EkEnumeration.FolderType.Discussion:
                    case Common.EkEnumeration.FolderType.DiscussionForum:
                        result = StartForumCrawl();
                        break;
                }
            }
            return result;
        }

        /// <summary>
        /// The argument is not read. An incremental Content crawl is requested without checking
        /// IsEnabled or the Filter, and true is always returned.
        /// </summary>
        protected bool StartLibraryCrawl(LibraryData libraryData)
        {
            StartIncrementalCrawl(CrawlType.Content);

            return true;
        }

        protected void StartPermissionCrawl(PermissionData permissionData)
        {
            // Any PermissionData that is not UserPermissionData, including null, leads to no
            // crawl.
            var UserPermissionData = permissionData as UserPermissionData;
            if (UserPermissionData != null)
            {
                // A folder id takes precedence: if both ids are -1 or more, only the folder is
                // crawled. Zero counts as set, so FolderId 0 triggers a lookup of folder 0. If
                // that lookup returns null, StartFolderCrawl does nothing.
                if (UserPermissionData.FolderId > -1)
                {
                    StartFolderCrawl(GetFolder(UserPermissionData.FolderId));
                }
                else if (UserPermissionData.ContentId > -1)
                {
                    StartContentCrawl(GetContent(UserPermissionData.ContentId));
                }
                else
                {
                    // Neither id is set, so the change cannot be narrowed and a general
                    // incremental Content crawl is requested without gating.
                    StartIncrementalCrawl(CrawlType.Content);
                }
            }
        }

        protected bool StartDocumentCrawl()
        {
            return StartDocumentCrawl(false);
        }

        /// <summary>
        /// Same pattern as the HTML content crawl, gated by Filter.IncludeDocuments. The crawl
        /// category is still Content, so documents and HTML are not separated at this level.
        /// </summary>
        protected bool StartDocumentCrawl(bool fullCrawl)
        {
            bool result = false;

            if (IsEnabled)
            {
                var settings = Settings;
                if (settings.Filter != null && settings.Filter.IncludeDocuments)
                {
                    if (fullCrawl)
                    {
                        StartFullCrawl(CrawlType.Content);
                    }
                    else
                    {
                        StartIncrementalCrawl(CrawlType.Content);
                    }
                    result = true;
                }
            }

            return result;
        }

        protected bool StartForumCrawl()
        {
            return StartForumCrawl(false);
        }

        /// <summary>
        /// Gated by Filter.IncludeForums, and issues a Content crawl like the other content-derived
        /// helpers.
        /// </summary>
        protected bool StartForumCrawl(bool fullCrawl)
        {
            bool result = false;

            if (IsEnabled)
            {
                var settings = Settings;
                if (settings.Filter != null && settings.Filter.IncludeForums)
                {
                    if (fullCrawl)
                    {
                        StartFullCrawl(CrawlType.Content);
                    }
                    else
                    {
                        StartIncrementalCrawl(CrawlType.Content);
                    }
                    result = true;
                }
            }

            return result;
        }

        protected bool StartProductCrawl()
        {
            return StartProductCrawl(false);
        }

        /// <summary>
        /// Gated by Filter.IncludeProducts; the product crawl is also expressed as a Content crawl.
        /// </summary>
        protected bool StartProductCrawl(bool fullCrawl)
        {
            bool result = false;

            if (IsEnabled)
            {
                var settings = Settings;
                if (settings.Filter != null && settings.Filter.IncludeProducts)
                {
                    if (fullCrawl)
                    {
                        StartFullCrawl(CrawlType.Content);
                    }
                    else
                    {
                        StartIncrementalCrawl(CrawlType.Content);
                    }

                    result = true;
                }
            }

            return result;
        }

        protected bool StartCommunityMemberCrawl()
        {
            return StartCommunityMemberCrawl(false);
        }

        /// <summary>
        /// Gated by Filter.IncludeCommunityMembers, and uses CrawlType.CommunityMembers.
        /// </summary>
        protected bool StartCommunityMemberCrawl(bool fullCrawl)
        {
            bool result = false;

            if (IsEnabled)
            {
                var settings = Settings;
                if (settings.Filter != null && settings.Filter.IncludeCommunityMembers)
                {
                    if (fullCrawl)
                    {
                        StartFullCrawl(CrawlType.CommunityMembers);
                    }
                    else
                    {
                        StartIncrementalCrawl(CrawlType.CommunityMembers);
                    }
                    result = true;
                }
            }

            return result;
        }

        /// <summary>
        /// Mostly orphaned user tags and favorites.
        /// </summary>
        /// <returns>
        /// True if the Start call occurred, otherwise false. A call is not warranted
        /// if the Crawler is not functioning or if communities are not indexable.
        /// </returns>
        protected bool StartUserCrawl()
        {
            return StartUserCrawl(false);
        }

        /// <summary>
        /// Mostly orphaned user tags and favorites.
        /// </summary>
        /// <returns>
        /// True if the Start call occurred, otherwise false. A call is not warranted
        /// if the Crawler is not functioning or if communities are not indexable.
        /// </returns>
        protected bool StartUserCrawl(bool fullCrawl)
        {
            // Uses CrawlType.User but shares the IncludeCommunityMembers flag with member and
            // group crawls, so turning that flag off stops all three.
            bool result = false;

            if (IsEnabled)
            {
                var settings = Settings;
                if (settings.Filter != null && settings.Filter.IncludeCommunityMembers)
                {
                    if (fullCrawl)
                    {
                        StartFullCrawl(CrawlType.User);
                    }
                    else
                    {
                        StartIncrementalCrawl(CrawlType.User);
                    }
                    result = true;
                }
            }

            return result;
        }

        protected bool StartCommunityGroupCrawl()
        {
            return StartCommunityGroupCrawl(false);
        }

        /// <summary>
        /// Gated by IncludeCommunityMembers, and issues CrawlType.CommunityGroups.
        /// </summary>
        protected bool StartCommunityGroupCrawl(bool fullCrawl)
        {
            bool result = false;

            if (IsEnabled)
            {
                var settings = Settings;
                if (settings.Filter != null && settings.Filter.IncludeCommunityMembers)
                {
                    if (fullCrawl)
                    {
                        StartFullCrawl(CrawlType.CommunityGroups);
                    }
                    else
                    {
                        StartIncrementalCrawl(CrawlType.CommunityGroups);
                    }
                    result = true;
                }
            }

            return result;
        }

        protected bool StartCommunityContentCrawl()
        {
            return StartCommunityContentCrawl(false);
        }

        /// <summary>
        /// Both IncludeCommunityMembers and IncludeCommunityContent have to be true. The crawl
        /// itself is a plain Content crawl.
        /// </summary>
        protected bool StartCommunityContentCrawl(bool fullCrawl)
        {
            bool result = false;

            if (IsEnabled)
            {
                var settings = Settings;
                if (settings.Filter != null && settings.Filter.IncludeCommunityMembers && settings.Filter.IncludeCommunityContent)
                {
                    if (fullCrawl)
                    {
                        StartFullCrawl(CrawlType.Content);
                    }
                    else
                    {
                        StartIncrementalCrawl(CrawlType.Content);
                    }
                    result = true;
                }
            }

            return result;
        }

        protected static bool IsSystemContent(ContentData content)
        {
            // Decides by the content's FolderName only, so content is treated as system content
            // only when its immediate folder name matches.
            return content != null && IsSystemFolder(content.FolderName);
        }

        protected static bool IsSystemFolder(FolderData folder)
        {
            // A null folder returns false, so callers that want to skip null folders have to test
            // for null separately, as CopyFolder and MoveFolder do.
            return folder != null && IsSystemFolder(folder.Name);
        }

        protected static bool IsSystemFolder(string folder)
        {
            // Lowercasing with the invariant culture makes the match case-insensitive, so "_META_"
            // and "_Meta_" both count. A null or empty name returns false.
            return string.IsNullOrEmpty(folder) == false && folder.ToLowerInvariant() == MetadataSystemFolder;
        }

        protected static bool IsSystemUser(UserData user)
        {
            // A null user returns false, so it is not treated as the built-in user.
            return user != null && user.Id == BuiltinUserId;
        }

        /// <summary>
        /// Values that UpdateLibraryItem compares with LibraryData.Type using case-sensitive ==.
        /// Files is not tested by name; file items reach StartLibraryCrawl through the
        /// fall-through.
        /// </summary>
        protected class LibraryDataType
        {
            public const string Files = "files";
            public const string Forms = "forms";
            public const string Hyperlinks = "hyperlinks";
            public const string Images = "images";
            public const string QuickLinks = "quicklinks";
        }

        /// <summary>
        /// Holds the same strings as the static name list used by UpdateAliasSetting.
        /// </summary>
        protected class AliasingSettingNames
        {
            public const string EnableAliasing = "IsAliasingEnabled";
            public const string EnableManualAlias = "IsManualAliasingEnabled";
            public const string EnableFolderAlias = "IsFolderAliasingEnabled";
            public const string EnableTaxonomyAlias = "IsTaxonomyAliasingEnabled";
            public const string EnableRegExAlias = "IsRegExAliasingEnabled";
            public const string EnableUserAlias = "IsUserAliasingEnabled";
            public const string EnableGroupAlias = "IsGroupAliasingEnabled";
        }

        /// <summary>
        /// A null item counts as needing a crawl. Otherwise system content is always excluded, and
        /// forums are included whatever their status. Other content needs an active status or a
        /// future go-live date. For example, a draft with no go-live date returns false.
        /// </summary>
        protected static bool IsCrawlNeeded(ContentData content)
        {
            var result = true;
            if (content != null)
            {
                result = false == IsSystemContent(content) &&
                    (content.ContType == (int)ContentType.Forums || IsActiveContent(content) || IsPendingContent(content));
            }
            return result;
        }

        protected static bool IsActiveContent(ContentData content)
        {
            // Active means Status equals PublishedContentStatus or the literal M; any other value,
            // including null, is not active.
            return content.Status == PublishedContentStatus || content.Status == "M";
        }

        protected static bool IsPendingContent(ContentData content)
        {
            DateTime goLiveDate;
            // The typed GoLiveDate wins over the GoLive string. The string is parsed with
            // DateTime.TryParse under the current culture, and a blank or unparsable value becomes
            // MinValue.
            if (content.GoLiveDate != null)
            {
                goLiveDate = content.GoLiveDate.Value;
            }
            else if (string.IsNullOrWhiteSpace(content.GoLive) == false)
            {
                if (DateTime.TryParse(content.GoLive, out goLiveDate) == false)
                {
                    goLiveDate = DateTime.MinValue;
                }
            }
            else
            {
                goLiveDate = DateTime.MinValue;
            }

            // Only a date strictly later than now counts as pending. DateTime comparison ignores
            // Kind, so a stored value is compared with UTC ticks as it stands. For example, a
            // GoLiveDate one hour after UtcNow returns true.
            return goLiveDate > DateTime.UtcNow;
        }


        protected static bool IsWorkspaceContent(ContentData content)
        {
            // Ordinal, case-sensitive substring tests anywhere in the path. For example,
            // "Workarea/_g/Team/" matches, while "Workarea/_G/Team/" and a null or empty path do
            // not.
            return content != null
                && string.IsNullOrEmpty(content.Path) == false
                && (content.Path.Contains("_u/") || content.Path.Contains("_g/"));
        }

        protected static bool IsCommunityFolder(long folderId)
        {
            // Used as a relay, not as this instance, which has a non-relevant lifetime, specifically a single request (the return of an Async is not guaranteed).
            return ObjectFactory.GetFolder().IsCommunityFolder(folderId);
        }

        protected static ContentData GetContent(LibraryData data)
        {
            ContentData content = null;

            // A ContentId of 0 or less returns null without calling the content provider. data
            // itself has to be non-null.
            if (data.ContentId > 0)
            {
                content = ObjectFactory.GetContent().GetItem(data.ContentId, false);
            }
            return content;
        }

        protected static ContentData GetContent(long id)
        {
            // No id check is made here, unlike the LibraryData overload, so the lookup is done for
            // any id and its null result is passed on to the caller.
            return ObjectFactory.GetContent().GetItem(id, false);
        }

        protected static FolderData GetFolder(long id)
        {
            // Callers treat a null result as "no crawl", as StartFolderCrawl returns false for a
            // null folder.
            return ObjectFactory.GetFolder().GetItem(id, false);
        }

        protected static UserPermissionData GetPermission(long id)
        {
            return ObjectFactory.GetPermissionManager().GetItem(id);
        }

        protected static LibraryData GetLibraryItem(long id)
        {
            // DeleteLibraryItem depends on this lookup; a null result makes UpdateLibraryItem
            // return without crawling.
            return ObjectFactory.GetLibraryManager().GetItem(id);
        }
    }
}
