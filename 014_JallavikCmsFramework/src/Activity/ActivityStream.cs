using System;
using System.Collections.Generic;
using System.ComponentModel;

using Jallavik.Cms.Common;
using Jallavik.Cms.Activity;

namespace Jallavik.Cms.Framework.Activity
{
    /// <summary>
    /// Hidden from IntelliSense and marked obsolete in favour of ActivityStreamManager; the
    /// criteria overload takes the plain criteria type.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Activity.ActivityStreamManager")]
    public class ActivityStream : CmsApi<ActivityStream>
    {
        private Jallavik.Cms.Activity.IActivityStream _activityStream;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityStream"/> class.
        /// </summary>
        public ActivityStream() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityStream"/> class.
        /// </summary>
        /// <param name="mode">The mode.</param>
        public ActivityStream(ApiAccessMode mode)
            : base(mode)
        { }

        /// <summary>
        /// A private variable to hold the Activity Stream Service.
        /// </summary>
        protected Jallavik.Cms.Activity.IActivityStream ActivityStreamService
        {
            get
            {
                // Built lazily from this instance's request information and reused afterwards.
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
                // Ordering by descending ID lists the newest activities first, assuming IDs
                // increase as activities are added.
                criteria.OrderByField = Jallavik.Cms.Activity.ActivityProperty.Id;
                criteria.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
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
        public List<Jallavik.Cms.Activity.ActivityData> GetUserActivityStream(Jallavik.Cms.Common.Criteria<Jallavik.Cms.Activity.ActivityProperty> criteria, long userId)
        {
            try
            {
                // The caller's criteria are passed unchanged, with no default ordering.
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
                // Run time grows with the total number of users, since every stream receives the
                // activity.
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
