namespace Jallavik.Cms.Search
{
    using Jallavik.Cms.Common.Calendar;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Search.Contracts;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

    /// <summary>
    /// Use this interface to submit events that require a Full or Incremental crawl.
    /// </summary>
    public interface ICrawler
    {
        #region Content

        /// <summary>
        /// Crawls the given content
        /// </summary>
        /// <param name="content">Content data to be crawled</param>
        void AddContent(ContentData content);

        /// <summary>
        /// Crawls the given content
        /// </summary>
        /// <param name="content">Content data to be crawled</param>
        void UpdateContent(ContentData content);

        /// <summary>
        /// Removes the given content from the crawler
        /// </summary>
        /// <param name="contentId">ID of the content to be removed</param>
        void DeleteContent(long contentId);

        #endregion

        #region Folders

        /// <summary>
        /// Crawls the given folder
        /// </summary>
        /// <param name="folder">Folder data to be crawled</param>
        void AddFolder(FolderData folder);

        /// <summary>
        /// Crawls the given folder
        /// </summary>
        /// <param name="folder">Folder data to be crawled</param>
        void UpdateFolder(FolderData folder);

        /// <summary>
        /// Removes the given folder
        /// </summary>
        /// <param name="folderId">ID of the folder to be removed</param>
        void DeleteFolder(long folderId);

        /// <summary>
        /// Copies a folder
        /// </summary>
        /// <param name="sourceFolderId">ID of the folder to be copied</param>
        /// <param name="destinationFolderId">Destination folder ID</param>
        void CopyFolder(long sourceFolderId, long destinationFolderId);

        /// <summary>
        /// Moves a folder
        /// </summary>
        /// <param name="folderID">ID of the folder to be moved</param>
        void MoveFolder(long folderID);

        #endregion

        #region MetaData

        /// <summary>
        /// Adds the metaData to the crawler.
        /// </summary>
        /// <param name="metaType">metaData to be added</param>
        void AddProperty(MetaTypeBaseData metaType);

        /// <summary>
        /// Updates the metaData in the crawler.
        /// </summary>
        /// <param name="metaType">metaData to be updated</param>
        void UpdateProperty(MetaTypeBaseData metaType);

        /// <summary>
        /// Removes the metaData from the crawler.
        /// </summary>
        /// <param name="propertyId">ID of the metaData to be removed</param>
        void DeleteProperty(long propertyId);

        #endregion

        #region UserProperty

        /// <summary>
        /// Adds a user property to the crawler.
        /// </summary>
        /// <param name="data">UserProperty to be added</param>
        void AddUserProperty(UserCustomPropertyData data);

        /// <summary>
        /// Updates the given user property in the crawler.
        /// </summary>
        /// <param name="data">UserProperty to be updated</param>
        void UpdateUserProperty(UserCustomPropertyData data);

        /// <summary>
        /// Removes the given user property from the crawler.
        /// </summary>
        /// <param name="id">ID of the user property to be removed</param>
        void DeleteUserProperty(long id);

        #endregion

        #region Custom Property

        /// <summary>
        /// Adds a Custom Property to the crawler.
        /// </summary>
        /// <param name="data">Custom Property to be added</param>
        void AddCustomProperty(CustomPropertyData data);

        /// <summary>
        /// Updates the given Custom Property in the crawler.
        /// </summary>
        /// <param name="data">Custom Property to be updated</param>
        void UpdateCustomProperty(CustomPropertyData data);

        /// <summary>
        /// Removes the given Custom Property from the crawler.
        /// </summary>
        /// <param name="propertyId">ID of the Custom Property to be removed</param>
        /// <param name="languageId">Language of the Custom Property</param>
        void DeleteCustomProperty(long propertyId, int languageId);

        /// <summary>
        /// Adds a Custom property value to the crawler.
        /// </summary>
        /// <param name="data">Custom property value to be added</param>
        void AddCustomPropertyObject(CustomPropertyObjectData data);

        /// <summary>
        /// Updates the given Custom property value to be added
        /// </summary>
        /// <param name="data">Custom property value to be updated</param>
        void UpdateCustomPropertyObject(CustomPropertyObjectData data);

        /// <summary>
        /// Removes the given Custom property value from the crawler
        /// </summary>
        /// <param name="objectId">ID of the object</param>
        /// <param name="languageId">Language of the object</param>
        /// <param name="cmsObjectType">Type of the object</param>
        /// <param name="propertyId">Custom Property ID of the property to be removed</param>
        void DeleteCustomPropertyObject(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId);

        #endregion

        #region User

        /// <summary>
        /// Adds the User data to the crawler.
        /// </summary>
        /// <param name="user">User data to be added</param>
        void AddUser(UserData user);

        /// <summary>
        /// Updates the User data in the crawler.
        /// </summary>
        /// <param name="user">User data to be updated</param>
        void UpdateUser(UserData user);

        /// <summary>
        /// Deleetes the User data from the crawler.
        /// </summary>
        /// <param name="userId">ID of the user to be deleted</param>
        void DeleteUser(long userId);

        /// <summary>
        /// Add relationship between users to the crawler.
        /// </summary>
        /// <param name="userId">ID of the user</param>
        /// <param name="userId2">ID of the User</param>
        void AddColleague(long userId, long userId2);

        /// <summary>
        /// Remove relationship between users to the crawler.
        /// </summary>
        /// <param name="userId">ID of the user</param>
        /// <param name="userId2">ID of the User</param>
        void DeleteColleague(long userId, long userId2);

        #endregion

        #region Group

        /// <summary>
        /// Adds the User data to the crawler.
        /// </summary>
        /// <param name="Group">User data to be added</param>
        void AddGroup(CommunityGroupData Group);

        /// <summary>
        /// Updates the User data in the crawler.
        /// </summary>
        /// <param name="Group">User data to be updated</param>
        void UpdateGroup(CommunityGroupData Group);

        /// <summary>
        /// Deleetes the User data from the crawler.
        /// </summary>
        /// <param name="GroupId">ID of the group to be deleted</param>
        void DeleteGroup(long GroupId);

        #endregion

        #region Library Item

        /// <summary>
        /// Adds the library data to the crawler.
        /// </summary>
        /// <param name="libraryData">library data to be added</param>
        void AddLibraryItem(LibraryData libraryData);

        /// <summary>
        /// Updates the library data in the crawler.
        /// </summary>
        /// <param name="libraryData">library data to be updated</param>
        void UpdateLibraryItem(LibraryData libraryData);

        /// <summary>
        /// Deleetes the library data from the crawler.
        /// </summary>
        /// <param name="id">Id of library data to be deleted</param>
        void DeleteLibraryItem(long id);

        #endregion

        #region Taxonomy

        /// <summary>
        /// Adds the given taxonomy item to the crawler
        /// </summary>
        /// <param name="data">Taxonomy data to be added</param>
        void AddTaxonomyItem(TaxonomyBaseData data);

        /// <summary>
        /// Updates the given taxonomy item to the crawler
        /// </summary>
        /// <param name="data">Taxonomy data to be updated</param>
        void UpdateTaxonomyItem(TaxonomyBaseData data);

        /// <summary>
        /// Removes the given taxonomy item from the crawler
        /// </summary>
        /// <param name="id">Id of the taxonomy item</param>
        void DeleteTaxonomyItem(long id);

        #endregion

        #region Tagging

        /// <summary>
        /// Adds the given asset to a taxonomy within the crawler
        /// </summary>
        /// <param name="assignmentData">The object containing the object and taxonomy ids</param>
        void TagObject(TagAssignmentData assignmentData);

        /// <summary>
        /// Removes the given asset from the taxonomy within the crawler
        /// </summary>
        /// <param name="tagId">ID of the tag</param>
        void DeleteObjectTag(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId);

        #endregion

        #region Xml Configuration

        /// <summary>
        /// Adds the xml configuration to the crawler
        /// </summary>
        /// <param name="data">XML data to be added</param>
        void AddXmlConfiguration(XmlConfigData data);

        /// <summary>
        /// Updates the xml configuration to the crawler
        /// </summary>
        /// <param name="data">XML data to be updated</param>
        void UpdateXmlConfiguration(XmlConfigData data);

        /// <summary>
        /// Deletes the XML configuration from the crawler
        /// </summary>
        /// <param name="id">ID of the XML item to be removed</param>
        void DeleteXmlConfiguration(long id);

        /// <summary>
        /// Updates the Xml IndeX in the crawler
        /// </summary>
        /// <param name="data">Configurations for the XML data to be indexed</param>
        void UpdateXmlIndex(XmlConfigData data);

        #endregion

        #region Catalog Entry

        /// <summary>
        /// Adds the given catalog entry to be crawled
        /// </summary>
        /// <param name="id">ID of the catalog entry to be crawled</param>
        void PublishCatalogEntry(long id);

        /// <summary>
        /// Removes the given catalog entry from the crawler
        /// </summary>
        /// <param name="id">ID of the catalog entry to be removed</param>
        void DeleteCatalogEntry(long id);

        #endregion

        #region CalendarWeb Event

        /// <summary>
        /// Adds the given web event to be crawled
        /// </summary>
        /// <param name="eventData">The web event to be crawled</param>
        void PublishWebEvent(WebEventData eventData);

        /// <summary>
        /// Removes the given web event from the crawler
        /// </summary>
        /// <param name="id">ID of the web event to be removed</param>
        void DeleteWebEvent(long id);

        #endregion

        #region Community

        /// <summary>
        /// Adds the blog comment to be crawled
        /// </summary>
        /// <param name="comment">Blog comment to be crawled</param>
        void AddBlogComment(BlogComment comment);

        /// <summary>
        /// Adds the forum topic to be crawled
        /// </summary>
        /// <param name="topic">Forum topic to be crawled</param>
        void AddDiscussionTopic(DiscussionTopic topic);

        /// <summary>
        /// Adds the forum reply to the crawler
        /// </summary>
        /// <param name="reply">Forum reply to be added</param>
        void AddDiscussionReply(TaskData reply);

        /// <summary>
        /// Updates the forum topic to the crawler
        /// </summary>
        /// <param name="topic">Forum topic to be updated</param>
        void UpdateDiscussionTopic(DiscussionTopic topic);

        #endregion

        #region Alias

        /// <summary>
        /// Adds the Alias to be crawled
        /// </summary>
        /// <param name="data">Alias to be crawled</param>
        void AddAlias(AliasData data);

        /// <summary>
        /// Updates the Alias to the crawler
        /// </summary>
        /// <param name="data">Alias to be updated</param>
        void UpdateAlias(AliasData data);

        /// <summary>
        /// Removes the Alias from the crawler
        /// </summary>
        /// <param name="data">Alias to be removed</param>
        void DeleteAlias(AliasData data);

        /// <summary>
        /// Disbales the Alias to the crawler
        /// </summary>
        /// <param name="data">Alias to be removed</param>
        void DisableAlias(AliasData data);

        /// <summary>
        /// Enables the Alias to the crawler
        /// </summary>
        /// <param name="data">Alias to be added</param>
        void EnableAlias(AliasData data);

        /// <summary>
        /// Adds the Alias rule to be crawled
        /// </summary>
        /// <param name="data">Alias rule to be crawled</param>
        void AddAliasRule(AliasRuleData data);

        /// <summary>
        /// Updates the Alias rule to the crawler
        /// </summary>
        /// <param name="data">Alias rule to be updated</param>
        void UpdateAliasRule(AliasRuleData data);

        /// <summary>
        /// Deletes the Alias rule to the crawler
        /// </summary>
        /// <param name="data">Alias rule to be deleted</param>
        void DeleteAliasRule(AliasRuleData data);

        /// <summary>
        /// Disables the Alias rule to the crawler
        /// </summary>
        /// <param name="data">Alias rule to be disabled</param>
        void DisableAliasRule(AliasRuleData data);

        /// <summary>
        /// Enables the Alias rule to the crawler
        /// </summary>
        /// <param name="data">Alias rule to be enabled</param>
        void EnableAliasRule(AliasRuleData data);

        /// <summary>
        /// Adds manual alias
        /// </summary>
        /// <param name="data">Data to be crawled</param>
        void AddManualAlias(UrlAliasManualData data);

        /// <summary>
        /// Adds automatic alias
        /// </summary>
        /// <param name="data">Data to be crawled</param>
        void AddAutoAlias(UrlAliasAutoData data);

        /// <summary>
        /// Adds Regular Expression alias to crawl
        /// </summary>
        /// <param name="data">Data to be crawled</param>
        void AddRegExAlias(UrlAliasRegExData data);

        /// <summary>
        /// Adds Community alias to crawl
        /// </summary>
        /// <param name="data">Data to be crawled</param>
        void AddCommunityAlias(UrlAliasCommunityData data);

        /// <summary>
        /// Updates the manual alias to crawl
        /// </summary>
        /// <param name="data">Data to be updated</param>
        void UpdateManualAlias(UrlAliasManualData data);

        /// <summary>
        /// Updates the automatic alias to crawl
        /// </summary>
        /// <param name="data">Data to be updated</param>
        void UpdateAutoAlias(UrlAliasAutoData data);

        /// <summary>
        /// Updates the Regular Expression alias to crawl
        /// </summary>
        /// <param name="data">Data to be updated</param>
        void UpdateRegExAlias(UrlAliasRegExData data);

        /// <summary>
        /// Updates the Community alias to crawl
        /// </summary>
        /// <param name="data">Data to be updated</param>
        void UpdateCommunityAlias(UrlAliasCommunityData data);

        /// <summary>
        /// Deletes the manual Alias to crawl
        /// </summary>
        /// <param name="id">Alias data to be deleted</param>
        void DeleteManualAlias(long id);

        /// <summary>
        /// Deletes the automatic Alias to crawl
        /// </summary>
        /// <param name="id">Alias data to be deleted</param>
        void DeleteAutoAlias(long id);

        /// <summary>
        /// Deletes the Regular Expression Alias to crawl
        /// </summary>
        /// <param name="id">Alias data to be deleted</param>
        void DeleteRegExAlias(long id);

        /// <summary>
        /// Deletes the Community Alias to crawl
        /// </summary>
        /// <param name="id">Alias data to be deleted</param>
        void DeleteCommunityAlias(long id);

        #endregion

        #region Alias Setting

        /// <summary>
        /// Updates the Alias Setting to crawl
        /// </summary>
        /// <param name="settingsName">Setting name</param>
        /// <param name="settingsValue">Setting Value</param>
        void UpdateAliasSetting(string settingsName, object settingsValue);

        #endregion

        #region Template

        /// <summary>
        /// Adds the given template to crawl
        /// </summary>
        /// <param name="data">Template to be added</param>
        void AddTemplate(TemplateData data);

        /// <summary>
        /// Updates the given template to crawl
        /// </summary>
        /// <param name="data">Template to be updated</param>
        void UpdateTemplate(TemplateData data);

        /// <summary>
        /// Removes the given template from the crawler
        /// </summary>
        /// <param name="id">ID of the template to be removed</param>
        void DeleteTemplate(long id);

        #endregion

        /// <summary>
        /// Adds the given permission to crawl
        /// </summary>
        /// <param name="data">Permission to be added</param>
        void AddPermission(PermissionData data);

        /// <summary>
        /// Updates the given permission to crawl
        /// </summary>
        /// <param name="data">Permission to be updated</param>
        void UpdatePermission(PermissionData data);

        /// <summary>
        /// Deletes the given permission from the crawler
        /// </summary>
        /// <param name="data">Permission to be deleted</param>
        void DeletePermission(PermissionData data);

        /// <summary>
        /// Updates the given inheritance setting to crawl
        /// </summary>
        void UpdateItemInheritance(long itemId, string requestType, bool enable);

        /// <summary>
        /// Updates the given private setting to crawl
        /// </summary>
        void UpdatePrivateSetting(long itemId, string requestType, bool enable);

        /// <summary>
        /// Initiates an incremental crawl.
        /// </summary>
        void StartIncrementalCrawl();

        /// <summary>
        /// Initiates an incremental crawl.
        /// </summary>
        /// <param name="isDelayed">if true will be delayed for configured amount of seconds</param>
        void StartIncrementalCrawl(bool isDelayed);

        /// <summary>
        /// Initiates a full crawl.
        /// </summary>
        void StartFullCrawl();

        /// <summary>
        /// Initiates an incremental crawl.
        /// </summary>
        /// <param name="crawlType">Type of crawl to be fired. This will be automatically set by the WorkareaCall. This is ONLY used for internal purposes.</param>
        void StartIncrementalCrawl(CrawlType crawlType);

        /// <summary>
        /// Initiates an incremental crawl.
        /// </summary>
        /// <param name="isDelayed">if true will be delayed for configured amount of seconds</param>
        /// <param name="crawlType">Type of crawl to be fired. This will be automatically set by the WorkareaCall. This is ONLY used for internal purposes.</param>
        void StartIncrementalCrawl(bool isDelayed, CrawlType crawlType);

        /// <summary>
        /// Initiates a full crawl.
        /// </summary>
        /// <param name="crawlType">Type of crawl to be fired. This will be automatically set by the WorkareaCall. This is ONLY used for internal purposes.</param>
        void StartFullCrawl(CrawlType crawlType);

        /// <summary>
        /// Initiates an incremental crawl.
        /// </summary>
        /// <param name="isDelayed">if true will be delayed for configured amount of seconds</param>
        /// <param name="crawlType">Type of crawl to be fired. This will be automatically set by the WorkareaCall. This is ONLY used for internal purposes.</param>
        /// <param name="ignoreFlags">When set to true, will ignore all flags that should cause an index to be skipped.</param>
        void StartIncrementalCrawl(bool isDelayed, CrawlType crawlType, bool ignoreFlags);

        /// <summary>
        /// Initiates a full crawl.
        /// </summary>
        /// <param name="crawlType">Type of crawl to be fired. This will be automatically set by the WorkareaCall. This is ONLY used for internal purposes.</param>
        /// <param name="ignoreFlags">When set to true, will ignore all flags that should cause an index to be skipped.</param>
        void StartFullCrawl(CrawlType crawlType, bool ignoreFlags);
    }
}
