using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Content
{
    /// <summary>
    /// Content is a generic term in Jallavik environment that covers Content (basic HTML content), Assets, Media Libraries, Forms.
    /// Contains all the methods needed to perform CRUD actions on Content
    /// </summary>
    public class ContentManager : CmsApi<ContentManager>
    {
        #region Properties
        /// <summary>
        /// Null until ContentService is first read, then reused.
        /// </summary>
        private IContentManager _contentService = null;

        /// <summary>
        /// Manages basic content CRUD tasks : includes basic Add, Update, Delete, GetItem.
        /// </summary>
        protected IContentManager ContentService
        {
            get
            {
                if (_contentService == null)
                {
                    // Created once from RequestInformation at first access.
                    _contentService = ObjectFactory.GetContent(RequestInformation);
                }
                return _contentService;
            }
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor for the ContentManager Class
        /// </summary>
        public ContentManager()
            : base()
        {
        }
        /// <summary>
        /// Alternative constructor for the ContentManager Class. Allows for setting the access mode to Administrator
        /// </summary>
        /// <param name="mode"></param>
        public ContentManager(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region CRUD

        #region Add, Update, Delete, Save
        /// <summary>
        /// Adds new content
        /// Permissions - Logged in user
        /// </summary>
        /// <param name="contentData">A ContentData object with the information needed for the creation of a new Item</param>
        /// <returns>Value of type ContentData containing information for the new Item</returns>
        public ContentData Add(ContentData contentData)
        {
            try
            {
                // Returns the content created by the service, which carries the new key.
                return ContentService.Add(contentData);
            }
            catch (Exception ex)
            {
                // Logged first, so the failure is recorded even if the caller swallows it.
                EkException.LogException(ex);
                // A bare throw keeps the original stack trace.
                throw;
            }
        }
        
        /// <summary>
        /// Updates an existing Item
        /// Permissions - Logged in user
        /// </summary>
        /// <param name="contentData">A ContentData object with the information needed for the update of the Item</param>
        /// <returns>ContentData object value</returns>
        public ContentData Update(ContentData contentData)
        {
            try
            {
                return ContentService.Update(contentData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// If the object is new, it will call the Add Method and return a new object with the correct primary key.
        /// If the object already exists in the system, it will call the Update method and return the updated object.
        /// Permissions - Logged in user
        /// </summary>
        /// <param name="contentData">A ContentData object with the information needed for the creation of a new Item</param>
        /// <returns>Value of type ContentData containing information for the new Item</returns>
        public ContentData Save(ContentData contentData)
        {
            try
            {
                // Per the summary, the service decides whether to add or update; this layer does
                // not inspect the object.
                return ContentService.Save(contentData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes an existing Content item
        /// Permissions - Need permissions
        /// </summary>
        /// <param name="contentId">a Long data type that is the Id of the Item to delete</param>
        public void Delete(long contentId)
        {
            try
            {
                // Delete takes only the content id; failures are logged and rethrown.
                ContentService.Delete(contentId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Use this to determine whether private/third user has permission on one or more items. It saves database access over looking up the permission of
        /// individual content item. It returns true on the first availability, otherwise returns false based on the criteria. 
        /// Permissions - Need permissions
        /// </summary>
        /// <param name="criteria">a ContentCriteria object that contains the sorting and filtering for the query; MUST contain filter on Folder and  "With Item in Sub Folder"</param>
        /// <returns>Returns a bool object with the information populated of either true or false.</returns>
        public bool DoesPrivateContentExist(ContentCriteria criteria)
        {
            try
            {
                // Per the summary, the service returns true at the first matching item, and the
                // criteria must include a folder filter and the with-sub-folder filter.
                return ContentService.DoesPrivateContentExist(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion

        #region GetList, GetItem

        /// <summary>
        /// Gets an existing Item
        /// </summary>
        /// <param name="id">a Long data type that is the Id of the Item needed</param>
        /// <returns>Returns a ContentData object with the information populated within</returns>
        public ContentData GetItem(long id, bool returnMetadata = false)
        {
            try
            {
                // returnMetadata defaults to false, so metadata is left out unless asked for.
                return ContentService.GetItem(id, returnMetadata);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of Item objects based on a set of sorting and filter criteria
        /// </summary>
        /// <param name="criteria">a ContentCriteria criteria object that contains the sorting and filtering
        /// for the query to retrieve a list of ContentData objects</param>
        /// <returns>A list(of ContentData) objects with the array of returned ContentData</returns>
        public List<ContentData> GetList(ContentCriteria criteria)
        {
            try
            {
                // One of four GetList overloads; the compiler picks one by the type of criteria,
                // so passing null needs a cast.
                return ContentService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets the list of the assigned Taxonomies of a single Item.
        /// </summary>
        /// <param name="contentId">a Long data type hat is the Id of the content item needed.</param>
        /// <param name="languageId">a int data type for the language Id of the content item.</param>
        /// <returns>List of TaxonomyData</returns>
        public List<TaxonomyData> GetAssignedTaxonomyList(long contentId, int languageId)
        {
            try
            {
                // languageId is passed through without a check.
                return ContentService.GetAssignedTaxonomyList(contentId, languageId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Retrieves list of content based on metadata and folder
        /// </summary>
        /// <param name="criteria">ContentMetadataCriteria object</param>
        /// <returns>list of ContentData</returns>
        public List<ContentData> GetList(ContentMetadataCriteria criteria)
        {
            try
            {
                return ContentService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// get list of content based on content type
        /// </summary>
        /// <param name="criteria">ContentCollectionCriteria object</param>
        /// <returns>List of content of the specified content type</returns>
        public List<ContentData> GetList(ContentCollectionCriteria criteria)
        {
            try
            {
                return ContentService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get List of language content by TaxonomyId
        /// </summary>
        /// <param name="criteria">ContentTaxonomyCriteria object containing TaxonomyIds information</param>
        /// <returns>list of ContentData</returns>
        public List<ContentData> GetList(ContentTaxonomyCriteria criteria)
        {
            try
            {
                return ContentService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get a content item from the content history by its historyId. 
        /// Permissions - Logged in User
        /// </summary>
        /// <param name="historyId">History Id</param>
        /// <returns>ContentData for the specified historyId. Returns null if nothing found. </returns>
        public ContentData GetContentByHistoryId(long historyId)
        {
            try
            {
                // Per its summary, this may return null when nothing is found, so callers must
                // check for it.
                return ContentService.GetContentByHistoryId(historyId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get a list of content history for the specificed content.
        /// Permissions - Contributor, Administrator
        /// </summary>
        /// <param name="contentId">Content Id</param>
        /// <returns>List of ContentHistoryData</returns>
        public List<ContentHistoryData> GetHistoryList(long contentId)
        {
            try
            {
                // Per the summary, this needs contributor or administrator rights, which the
                // service enforces.
                return ContentService.GetHistoryList(contentId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of content revisions matching the specified criteria.
        /// </summary>
        /// <param name="criteria">ContentRevisionCriteria object</param>
        /// <returns>List of ContentRevisionData</returns>
        public List<ContentRevisionData> GetContentRevisionList(ContentRevisionCriteria criteria)
        {
            try
            {
                return ContentService.GetContentRevisionList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion

        /// <summary>
        /// Adds or updates a content's metadata value for the specified metadata.
        /// </summary>
        /// <param name="contentId">the content id of the content to add or update the metadata value.</param>
        /// <param name="metadataId">the id of the metadata.</param>
        /// <param name="metaValue">meta data value.</param>
        public void UpdateContentMetadata(long contentId, long metadataId, string metaValue)
        {
            // The only method in this class with no try/catch, so its failures are not logged
            // here.
            ContentService.UpdateContentMetadata(contentId, metadataId, metaValue);
        }

        /// <summary>
        /// Check-out the specified content for editing and save a copy of the content to content history table
        /// Permissions - Login User
        /// </summary>
        /// <param name="contentId">content Id</param>
        /// <returns>None</returns>
        public void CheckOut(long contentId)
        {
            try
            {
                // This wrapper is named CheckOut but calls the service's Checkout method.
                ContentService.Checkout(contentId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Check-in the specified content
        /// Permissions - Must have existing content. Must be checked out by the current user. Need permissions
        /// </summary>
        /// <param name="contentId">content Id</param>
        /// <returns>None</returns>
        public void CheckIn(long contentId)
        {
            try
            {
                // Per the summary, the content must already be checked out by the current user;
                // the service enforces this.
                ContentService.CheckIn(contentId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Submit the content for approval. Used by contributor
        /// Permissions - Must have existing content. Must be checked out by the current user. Logged in User
        /// </summary>
        /// <param name="contentId">content Id</param>
        /// <returns>None</returns>
        public void Submit(long contentId)
        {
            try
            {
                // Per the summary, this requires the same prior check-out by the current user as
                // CheckIn.
                ContentService.Submit(contentId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Update the content after a check-out. Used by publisher, administrator for approval for contributive user.
        /// Permissions - Need staging permission
        /// </summary>
        /// <param name="contentId">content Id</param>
        /// <returns>None</returns>
        public void Approve(long contentId)
        {
            try
            {
                // Per the summary, this needs staging permission, which the service checks.
                ContentService.Approve(contentId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Send the content back to the content creator for changes.
        /// Permissions - Need staging permission
        /// </summary>
        /// <param name="contentId">content Id</param>
        /// <param name="reason">reason to decline</param>
        /// <returns>None</returns>
        public void Decline(long contentId, string reason)
        {
            try
            {
                // reason is passed through as given, with no null or empty check here.
                ContentService.Decline(contentId, reason);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Cancel a content after a checked-out.
        /// Permissions - User must have the content checked out. Must have existing content. Logged in User.
        /// </summary>
        /// <param name="contentId">content Id</param>
        /// <returns>None</returns>
        public void Cancel(long contentId)
        {
            try
            {
                // Per the summary, the content must be checked out by the current user first.
                ContentService.Cancel(contentId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Compare two html contents and return a string to display difference
        /// </summary>
        /// <param name="oldHtml">Old content</param>
        /// <param name="newHtml">New content</param>
        /// <returns>A string to display difference two html contents</returns>
        public string GetHtmlDifference(string oldHtml, string newHtml)
        {
            try
            {
                // Both strings are forwarded unchanged; null handling is left to the service.
                return ContentService.GetHtmlDifference(oldHtml, newHtml);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Assign the taxonomy to a content
        /// Permissions - Administrator
        /// </summary>
        /// <param name="contentId">Content Id</param>
        /// <param name="categoryId">Category Id</param>
        /// <returns>None</returns>
        public void AssignTaxonomy(long contentId, long categoryId)
        {
            try
            {
                // Assign and Remove take the same argument pair and differ only in the service
                // call.
                ContentService.AssignTaxonomy(contentId, categoryId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Remove the assigned taxonomy of a content
        /// Permission - Administrator
        /// </summary>
        /// <param name="contentId">Content Id</param>
        /// <param name="categoryId">Category Id</param>
        /// <returns>None</returns>
        public void RemoveTaxonomy(long contentId, long categoryId)
        {
            try
            {
                ContentService.RemoveTaxonomy(contentId, categoryId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Move the content into the specified folder. Used drag and drop to move a content between folders in the workarea only.
        /// Permissions - Need permission on destination folder. Must have existing content. Logged in User.
        /// </summary>
        /// <param name="contentIds">The value of type List<long></param>
        /// <param name="folderId">The value of type long.</param>
        /// <returns>None</returns>
        public void MoveContent(List<long> contentIds, long folderId)
        {
            try
            {
                // The whole id list is moved in one call, and any failure is logged once. No
                // empty-list check is made here.
                ContentService.MoveContent(contentIds, folderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Copy the specified HTML content to work area
        /// Permissions - Logged in User
        /// </summary>
        /// <param name="contentId">The value of type long .</param>
        /// <param name="folderId">The value of type long.</param>
        /// <param name="languageId">The value of type long.</param>
        /// <param name="isPublish">The value of type bool.</param>
        /// <returns>Returns Id of type Int64 containing information for the new content.</returns>
        public long CopyContent(long contentId, long folderId, long languageId, bool isPublish)
        {
            try
            {
                // Returns the id of the new copy. languageId is a long here, while
                // GetAssignedTaxonomyList takes an int.
                return ContentService.CopyContent(contentId, folderId, languageId, isPublish);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
    }
}
