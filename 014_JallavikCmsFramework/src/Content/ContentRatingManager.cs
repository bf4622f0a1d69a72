using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Content
{
    /// <summary>
    /// Contains all the methods needed to perform CRUD action on Content Ratings
    /// </summary>
    /// <example> 
    /// Usage Notes:
    /// ContentRating is rating the overall experience of a user with a particular content (in terms of pros and cons). Do not mistake this with
    /// SmartforumRating, which is rating a single post (just the user's impersonal opinion about a particular content, in terms of quality).
    /// </example>
    public class ContentRatingManager : CmsApi<ContentRatingManager>
    {
        #region Properties
        /// <summary>
        /// Null until first use, then reused.
        /// </summary>
        private IContentRatingManager _contentRatingService = null;

        /// <summary>
        /// Gets the manager for item-specific tasks such as Add, Update, Delete, etc...
        /// </summary>
        protected IContentRatingManager ContentRatingService
        {
            get
            {
                if (_contentRatingService == null)
                {
                    // Built once from the current RequestInformation.
                    _contentRatingService = ObjectFactory.GetContentRatingManager(RequestInformation);
                }
                return _contentRatingService;
            }
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor for the ContentRatingManager Class
        /// </summary>
        public ContentRatingManager()
            : base()
        {
        }

        /// <summary>
        /// Alternative constructor for the ContentRatingManager Class. Allows for setting the access mode to Administrator
        /// </summary>
        /// <param name="mode"></param>
        public ContentRatingManager(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region CRUD

        /// <summary>
        /// Adds new Content Rating
        /// Permissions - Logged in user
        /// </summary>
        /// <param name="contentRating">A ContentRatingData object with the information needed for
        /// the creation of a new Content Rating</param>
        /// <returns>Value of type ContentRatingData containing information for the new Content Rating</returns>
        public ContentRatingData Add(ContentRatingData contentRating)
        {
            try
            {
                // Returns the rating data produced by the service.
                return ContentRatingService.Add(contentRating);
            }
            catch (Exception ex)
            {
                // Logged first, so the failure is recorded even if the caller handles it.
                EkException.LogException(ex);
                // Rethrown with the stack trace intact.
                throw;
            }
        }

        /// <summary>
        /// Updates an existing Content Rating
        /// Permissions - Logged in user
        /// </summary>
        /// <param name="contentRating">A ContentRatingData object with the information needed for the update of the Content Rating</param>
        /// <returns>ContentRatingData object value</returns>
        public ContentRatingData Update(ContentRatingData contentRating)
        {
            try
            {
                return ContentRatingService.Update(contentRating);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes an existing Content Rating
        /// Permissions - Administrator
        /// </summary>
        /// <param name="contentRatingId">a Long data type that is the Id of the Content Rating to delete</param>
        /// <returns>None</returns>
        public void Delete(long contentRatingId)
        {
            try
            {
                // Per the summary, Delete needs administrator rights, unlike Add and Update; the
                // check is made in the service.
                ContentRatingService.Delete(contentRatingId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets an existing Content Rating
        /// </summary>
        /// <param name="contentRatingId">a Long data type that is the Id of the Content Rating needed</param>
        /// <returns>Returns a ContentRatingData object with the information populated within</returns>
        public ContentRatingData GetItem(long contentRatingId)
        {
            try
            {
                return ContentRatingService.GetItem(contentRatingId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of Content Rating objects based on a set of sorting and filter criteria
        /// </summary>
        /// <param name="criteria">a ContentRatingCriteria criteria object that contains the sorting and filtering
        /// for the query to retrieve a list of ContentRatingData objects</param>
        /// <returns>A list(of ContentRatingData) objects with the array of returned ContentRatingData</returns>
        public List<ContentRatingData> GetList(ContentRatingCriteria criteria)
        {
            try
            {
                // The criteria are forwarded as given.
                return ContentRatingService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Purge the existing Content Ratings based on the Content and the submission BeginDate/EndDate (inclusively)
        /// Permissions - Administrator
        /// </summary>
        /// <param name="contentId">The ContentId of the Content whose rating to be purged.</param>
        /// <param name="startDate">Date/Time value of the range from when to start purging the records.</param>
        /// <param name="endDate">Date/Time value of the range where the records should be purged.</param>
        public void Purge(long contentId, DateTime startDate, DateTime endDate)
        {
            try
            {
                // Both dates are passed as given. Per the summary the range is inclusive, so a
                // startDate equal to endDate still targets ratings submitted at that moment. No
                // check here ensures startDate is not after endDate.
                ContentRatingService.Purge(contentId, startDate, endDate);
            }
            catch (Exception ex)
            {
                // A purge failure is logged before it is rethrown.
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
    }
}
