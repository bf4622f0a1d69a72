namespace Jallavik.Cms.Content
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;

    /// <summary>
    /// Defines the ContentManager contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ContentCollectionCriteria))]
    [ServiceKnownType(typeof(ContentData))]
    [ServiceKnownType(typeof(ContentData))]
    [ServiceKnownType(typeof(ContentMetadataCriteria))]
    [ServiceKnownType(typeof(ContentMetadataFilter))]
    [ServiceKnownType(typeof(ContentMetadataFilterGroup))]
    [ServiceKnownType(typeof(ContentMetadataProperty))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(List<string>))]
    public interface IContentManager : ICmsObject
    {
        /// <summary>
        /// Adds the specified content.
        /// </summary>
        /// <param name="contentData">Contains content data</param>
        /// <returns>ContentData</returns>
        [OperationContract(Action = "Add")]
        ContentData Add(ContentData contentData);

        /// <summary>
        /// Updates the specified content
        /// </summary>
        /// <param name="contentData">Contains content data</param>
        /// <returns>ContentData</returns>
        [OperationContract(Action = "Update")]
        ContentData Update(ContentData contentData);

        /// <summary>
        /// Save the specified content as new version
        /// </summary>
        /// <param name="contentData">Contains content data</param>
        /// <returns>ContentData</returns>
        [OperationContract(Action = "Save")]
        ContentData Save(ContentData contentData);

        /// <summary>
        /// Deletes the specified content
        /// </summary>
        /// <param name="contentId">The content ID</param>
        [OperationContract(Action = "Delete")]
        void Delete(long contentId);

        /// <summary>
        /// Checkout the specified content
        /// </summary>
        /// <param name="contentId">The content ID</param>
        [OperationContract(Action = "Checkout")]
        void Checkout(long contentId);

        /// <summary>
        /// CheckIn the specified content
        /// </summary>
        /// <param name="contentId">The content ID</param>
        [OperationContract(Action = "CheckIn")]
        void CheckIn(long contentId);

        /// <summary>
        /// Submits the specified content
        /// </summary>
        /// <param name="contentId">The content ID</param>
        [OperationContract(Action = "Submit")]
        void Submit(long contentId);

        /// <summary>
        /// Approves the specified content
        /// </summary>
        /// <param name="contentId">The content ID</param>
        [OperationContract(Action = "Approve")]
        void Approve(long contentId);

        /// <summary>
        /// Declines the specified content
        /// </summary>
        /// <param name="contentId">The content ID</param>
        /// <param name="reason">The decline reason</param>
        [OperationContract(Action = "Decline")]
        void Decline(long contentId, string reason);

        /// <summary>
        /// Cancels the specified content
        /// </summary>
        /// <param name="contentId">The content ID</param>
        [OperationContract(Action = "Cancel")]
        void Cancel(long contentId);

        /// <summary>
        /// Retrieves the content for the specified identifier.
        /// </summary>
        /// <param name="contentId">The content ID</param>
        /// <returns>ContentData</returns>
        [OperationContract(Action = "GetItem")]
        ContentData GetItem(long contentId, bool returnMetadata = false);

        /// <summary>
        /// Retrieves a generic list of content based on supplied criteria.
        /// </summary>
        /// <returns>List<ContentData></returns>
        [OperationContract(Action = "GetList", Name = "GetList")]
        List<ContentData> GetList(ContentCriteria criteria);

        /// <summary>
        /// Retrieves a generic list of content based on supplied criteria.
        /// </summary>
        [OperationContract(Action = "GetListOld", Name = "GetListOld")]
        List<ContentData> GetList(Criteria<ContentProperty> criteria);

        /// <summary>
        /// Retrieves a generic list of content based on supplied criteria.
        /// </summary>
        /// <returns>List<ContentData></returns>
        [OperationContract(Action = "GetListByMetadata", Name = "GetListByMetadata")]
        List<ContentData> GetList(ContentMetadataCriteria criteria);

        /// <summary>
        /// Retrieves a generic list of content based on supplied criteria.
        /// </summary>
        /// <returns>List<ContentData></returns>
        [OperationContract(Action = "GetListByTaxonomy", Name = "GetListByTaxonomy")]
        List<ContentData> GetList(ContentTaxonomyCriteria criteria);

        /// <summary>
        /// Retrieves a generic list of content based on supplied criteria.
        /// </summary>
        /// <returns>List<ContentData></returns>
        [OperationContract(Action = "GetListByContentCollection", Name = "GetListByContentCollection")]
        List<ContentData> GetList(ContentCollectionCriteria criteria);

        /// <summary>
        /// Retrieves a generic list of content based on supplied criteria.
        /// </summary>
        /// <param name="criteria">The criteria for search filtering and sorting.</param>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<ContentData> GetListRef(ref ContentCriteria criteria);

        /// <summary>
        /// Assigns a taxonomy based upon the supplied content and taxonomy ID.
        /// </summary>
        /// <param name="contentId">The content ID</param>
        /// <param name="categoryId">The taxonomy ID</param>
        [OperationContract(Action = "AssignTaxonomy")]
        void AssignTaxonomy(long contentId, long categoryId);

        /// <summary>
        /// removes a taxonomy based upon the supplied content and taxonomy ID.
        /// </summary>
        /// <param name="contentId">The content ID</param>
        /// <param name="categoryId">The taxonomy ID</param>
        [OperationContract(Action = "RemoveTaxonomy")]
        void RemoveTaxonomy(long contentId, long categoryId);

        /// <summary>
        /// Moves content items from their origin folders to the supplied folder ID
        /// </summary>
        /// <param name="contentIds">The ID(s) (minimum one) of the content</param>
        /// <param name="folderId">The ID of the folder to move content</param>
        [OperationContract(Action = "MoveContent", Name = "MoveContent")]
        void MoveContent(List<long> contentIds, long folderId);

        /// <summary>
        /// Copies a content item to a supplied folder ID
        /// </summary>
        /// <param name="contentId">The ID (minimum one) of the content</param>
        /// <param name="folderId">The ID of the folder to move content</param>
        /// <param name="languageId">The language ID for the copy</param>
        /// <param name="isPublish">Publish the content on copy?</param>
        /// <returns>The ID of the newly copied content</returns>
        [OperationContract(Action = "CopyContent", Name = "CopyContent")]
        long CopyContent(long contentId, long folderId, long languageId, bool isPublish);

        /// <summary>
        /// Gets the HTML differences between strings
        /// </summary>
        /// <param name="oldHtml">Orgin HTML</param>
        /// <param name="newHtml">New HTML</param>
        /// <returns>The HTML difference</returns>
        [OperationContract(Action = "GetDiff", Name = "GetDiff")]
        string GetHtmlDifference(string oldHtml, string newHtml);

        /// <summary>
        /// Retrieves the content for the specified history identifier.
        /// </summary>
        /// <param name="historyId">History ID</param>
        /// <returns>ContentData</returns>
        [OperationContract(Action = "GetContentByHistoryId", Name = "GetContentByHistoryId")]
        ContentData GetContentByHistoryId(long historyId);

        /// <summary>
        /// Retrieves a list of all content history for the content id specified
        /// </summary>
        /// <param name="contentId">The content ID</param>
        /// <returns>List of ContentHistoryData</returns>
        [OperationContract(Action = "GetContentHistoryListByContentId", Name = "GetContentHistoryListByContentId")]
        List<ContentHistoryData> GetHistoryList(long contentId);

        /// <summary>
        /// Gets a list of causal revision history based on the supplied criteria
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>List of causal content revisions</returns>
        [OperationContract(Action = "GetContentRevisionList", Name = "GetContentRevisionList")]
        List<ContentRevisionData> GetContentRevisionList(ContentRevisionCriteria criteria);
        
        /// <summary>
        /// Gets the given content's assigned taxonomy (Categories in Jallavik)
        /// </summary>
        /// <param name="contentId">The ID of the content item</param>
        /// <param name="languageId">Language to filter by</param>
        /// <returns>List of assigned taxonomy</returns>
        [OperationContract(Action = "GetAssignedTaxonomyList", Name = "GetAssignedTaxonomyList")]
        List<TaxonomyData> GetAssignedTaxonomyList(long contentId, int languageId);

        /// <summary>
        /// Update the content metaddta by meta id.
        /// </summary>
        /// <param name="contentId">The content id</param>
        /// <param name="metadataId">The meta data id</param>
        /// <param name="metaValue">The meta value</param>
        [OperationContract(Action = "UpdateMetadata", Name = "UpdateMetadata")]
        void UpdateContentMetadata(long contentId, long metadataId, string metaValue);

        /// <summary>
        /// Check whether private content exist
        /// </summary>
        /// <param name="criteria">The criteria for search filtering</param>
        [OperationContract(Action = "DoesPrivateContentExist")]
        bool DoesPrivateContentExist(Criteria<ContentProperty> criteria);
    }
}
