using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Content.DataIO;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.BusinessObjects.Content
{
    /// <summary>
    /// Content rating business manager
    /// </summary>
    /// <remarks>
    /// Use this object to create, update, delete, get, and search for content ratings.<br />
    /// <br />
    /// Content ratings are always required to have an associated visitor. A 
    /// content rating without an associated visitor cannot be created or updated.
    /// </remarks>
    public class ContentRatingManager : CmsBusinessObject, Jallavik.Cms.Content.IContentRatingManager
    {
        private EkContent _ekContent;
        private ContentRatingDal _contentRatingDal;
        private List<ContentRatingStrategy> _strategyList = null;


        #region Ctor

        /// <summary>
        /// Parameterless constructor kept private so that callers outside this class must supply
        /// request information.
        /// </summary>
        private ContentRatingManager() : base() { }
        public ContentRatingManager(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion Ctor

        #region Protected Data

        /// <summary>
        /// Function to get EkContent DAL object
        /// </summary>
        protected EkContent EkContent
        {
            get
            {
                // Created on first use and kept for the life of this manager, reusing the same
                // request information. The lazy check has no locking, so concurrent first access
                // may build more than one instance.
                if (_ekContent == null)
                {
                    _ekContent = new EkContent(this.RequestInformation);
                }
                return _ekContent;
            }
        }

        /// <summary>
        /// Function to get ContentRating DAL object
        /// </summary>
        private ContentRatingDal ContentRatingDal
        {
            get
            {
                if (_contentRatingDal == null)
                {
                    // Lazily created like EkContent; rating updates, deletes and lookups go
                    // through this object, while adds and purges go through EkContent.
                    _contentRatingDal = new ContentRatingDal(RequestInformation);
                }
                return _contentRatingDal;
            }
        }
        /// <summary>
        /// ContentRating strategy list
        /// </summary>
        protected List<ContentRatingStrategy> StrategyList
        {
            get
            {
                if (_strategyList == null)
                {
                    // The strategy list is loaded once per manager under the "ContentRating" key
                    // and then reused, so strategies registered later are not picked up by an
                    // existing instance.
                    _strategyList = ObjectFactory.GetStrategyList<ContentRatingStrategy>(
                        "ContentRating");
                }
                return _strategyList;
            }
        }
        #endregion

        #region Event Calls


        /// <summary>
        /// Fire off the individual macro OnAfterDeleteContentRating event
        /// </summary>
        /// <param name="id">content rating id</param>
        protected void OnAfterDeleteContentRating(long id)
        {
            // Strategies run in list order after the rating is already deleted; an exception from
            // one skips the rest and reaches the caller, but the deletion is not undone.
            foreach (ContentRatingStrategy strategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(id, RequestInformation);
                // Each strategy receives its own event args instance, so changes one strategy
                // makes to its arguments are not seen by the next.
                strategy.OnAfterDeleteContentRating(id, cmsEventArgs);
            }
        }

        /// <summary>
        /// Fire off the individual macro OnAfterUpdateContentRating event
        /// </summary>
        /// <param name="data">updated ContentRatingData object</param>
        protected void OnAfterUpdateContentRating(ContentRatingData data)
        {
            foreach (ContentRatingStrategy strategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(data.Id, RequestInformation);
                strategy.OnAfterUpdateContentRating(data, cmsEventArgs);
            }
        }
        #endregion Event Calls

        #region CRUD Actions

        /// <summary>
        /// Creates the specified content rating.
        /// </summary>
        /// <param name="contentRating">The content rating to create.</param>
        /// <remarks>
        /// On successful call of the method, the new content rating object will be returned with a new content rating 'Id'.<br />
        /// A visitorId must be set in the passed in content rating object.
        /// </remarks>
        /// <returns>
        /// The content rating data object.
        /// </returns>
        /// <exception cref="System.ArgumentNullException" />
        /// <exception cref="Jallavik.Cms.Common.CmsException" />
        public ContentRatingData Add(ContentRatingData contentRating)
        {
            Log.WriteStartMethod();

            // Validation and the existence check both run before the try, so a rejected rating
            // throws without reaching the closing log call; only the insert itself is bracketed by
            // start and end logging.
            this.ValidateDataObject(contentRating);

            // Although the following checks reduce performance, it is needed for now because ContentRatingAddRating doesn't return
            // useful error values. They fail silently.
            if (EkContent.GetContentById(contentRating.ContentId) == null)
            {
                throw new CmsException("Associated item with id " + contentRating.ContentId + " doesn't exist.");
            }

            try
            {
                // The new id is written back into the caller's object, which is returned as the
                // same instance rather than a copy.
                contentRating.Id = EkContent.ContentRatingAddRating(contentRating.ContentId,
                    contentRating.VisitorId, contentRating.UserRating, contentRating.UserComments);
                return contentRating;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates an existing content rating.
        /// </summary>
        /// <param name="contentRating">content rating to update</param>
        /// <returns>updated ContentRatingData object</returns>
        public ContentRatingData Update(ContentRatingData contentRating)
        {
            Log.WriteStartMethod();

            this.ValidateDataObject(contentRating);

            try
            {
                ContentRatingDal.Update(contentRating);

                // Notification happens only after the data layer update returns; if the update
                // throws, no strategy is called. The object passed to strategies is the caller's
                // instance, not a reloaded copy.
                OnAfterUpdateContentRating(contentRating);

                return contentRating;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes the specified content rating.
        /// </summary>
        /// <param name="contentRatingId">The content rating id.</param>
        public void Delete(long contentRatingId)
        {
            Log.WriteStartMethod();

            try
            {
                ContentRatingDal.Delete(contentRatingId);

                // Strategies are notified with the id alone, since the deleted record can no
                // longer be read back at this point.
                OnAfterDeleteContentRating(contentRatingId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a content rating.
        /// </summary>
        /// <param name="contentRatingId">The contentRating id.</param>
        /// <remarks>
        /// Use this method to gets the content rating based on content rating id.
        /// </remarks>
        public ContentRatingData GetItem(long contentRatingId)
        {
            Log.WriteStartMethod();

            try
            {
                // A lookup by id is expressed as an equality filter so that it shares the list
                // query path.
                ContentRatingCriteria criteria = new ContentRatingCriteria();
                criteria.AddFilter(ContentRatingProperty.Id, CriteriaFilterOperator.EqualTo, contentRatingId);
                List<ContentRatingData> contentRating = this.GetList(criteria);

                // An unknown id yields null rather than an exception; if the filter matched
                // several rows, only the first is returned.
                if (contentRating.Count > 0)
                {
                    return contentRating[0];
                }
                return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion CRUD Actions

        #region IContentRatingManager: Other Members
        public List<ContentRatingData> GetList(ContentRatingCriteria criteria)
        {
            Log.WriteStartMethod();

            try
            {
                return this.ContentRatingDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Explicit interface form that passes the criteria on unchanged; the ref parameter is
        /// never reassigned here.
        /// </summary>
        List<ContentRatingData> IContentRatingManager.GetListRef(ref ContentRatingCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Purge ratings on a piece of content.
        /// </summary>
        /// <param name="contentId">the content's id.</param>
        /// <param name="startDate">the rating's start date.</param>
        /// <param name="endDate">the rating's end date.</param>
        /// <remarks>
        /// This method will remove the ratings of a specific content within the given date range.
        /// </remarks>
        public void Purge(long contentId, DateTime startDate, DateTime endDate)
        {
            Log.WriteStartMethod();

            try
            {
                // Removes the ratings of a single content item within the date range; this path
                // has no existence check and no strategy notification.
                EkContent.PurgeContentRating(contentId, startDate, endDate);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion
    }
}
