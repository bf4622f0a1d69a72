using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Activity;

namespace Jallavik.Cms.Framework.Activity
{
    /// <summary>
    /// Wraps the activity stream service; each call logs any exception and rethrows it.
    /// </summary>
    public class ActivityStreamManager : CmsApi<ActivityStreamManager>
    {
        private Jallavik.Cms.Activity.IActivityStream _activityStream;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityStreamManager"/> class.
        /// </summary>
        public ActivityStreamManager() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityStreamManager"/> class.
        /// </summary>
        /// <param name="mode">The mode.</param>
        public ActivityStreamManager(ApiAccessMode mode)
            : base(mode)
        { }

        /// <summary>
        /// A private variable to hold the Activity Stream Service.
        /// </summary>
        protected Jallavik.Cms.Activity.IActivityStream ActivityStreamService
        {
            get
            {
                // The stream service is built lazily from this instance's request information and
                // reused afterwards.
                if (_activityStream == null)
                {
                    _activityStream = ObjectFactory.GetActivityStream(this.RequestInformation);
                }

                return _activityStream;
            }

        }

        /// <summary>
        /// Return all activites from a user's stream.
        /// </summary>
        /// <param name="userId">The ID of the user stream.</param>
        /// <param name="paging">The paging information.</param>
        /// <returns>The list of activity data.</returns>
        public List<Jallavik.Cms.Activity.ActivityData> GetUserActivityStream(long userId, PagingInfo paging)
        {
            try
            {
                Jallavik.Cms.Activity.ActivityCriteria criteria = new Jallavik.Cms.Activity.ActivityCriteria();
                // Ordering by descending ID returns the newest activities first, assuming IDs
                // increase as activities are added.
                criteria.OrderByField = Jallavik.Cms.Activity.ActivityProperty.Id;
                criteria.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
                // The caller's paging object is used as is, so a null value passes straight to the
                // service.
                criteria.PagingInfo = paging;

                return ActivityStreamService.GetUserActivityStream(criteria, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Return activites from a user's stream based on specified criteria.
        /// </summary>
        /// <param name="userId">The ID of the user stream.</param>
        /// <param name="criteria">The criteria used to find activities.</param>
        /// <returns>The list of activity data.</returns>
        public List<Jallavik.Cms.Activity.ActivityData> GetUserActivityStream(Jallavik.Cms.Activity.ActivityCriteria criteria, long userId)
        {
            try
            {
                // The caller's criteria are used unchanged; no default ordering is applied in this
                // overload.
                return ActivityStreamService.GetUserActivityStream(criteria, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Send an existing activity to a user's stream.
        /// </summary>
        /// <param name="activityId">The ID of the activity to send.</param>
        /// <param name="userId">The ID of the user to send the activity.</param>
        public void SendActivityToUsersStream(long activityId, long userId)
        {
            try
            {
                ActivityStreamService.SendActivityToUsersStream(activityId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Send an activity to all subscribed activity streams.
        /// </summary>
        /// <param name="activityId">The ID of the activity to send.</param>
        public void SendActivityToStreams(long activityId)
        {
            try
            {
                ActivityStreamService.SendActivityToStreams(activityId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Send an activity to all activity streams in Cms.  If the number of users is extremely large
        /// this may take a long time.
        /// </summary>
        /// <param name="activityId">The ID of the activity to send.</param>
        public void SendActivityToAllStreams(long activityId)
        {
            try
            {
                // Sends to every stream, so the run time grows with the number of users.
                ActivityStreamService.SendActivityToAllStreams(activityId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
