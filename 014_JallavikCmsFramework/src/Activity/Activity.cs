using System;
using System.Collections.Generic;
using System.ComponentModel;

using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Activity
{
    /// <summary>
    /// Hidden from IntelliSense and marked obsolete; ActivityManager holds the same operations, but
    /// Add and Update here discard the returned data.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Activity.ActivityManager")]
    public class Activity : CmsApi<Activity>
    {
        private Jallavik.Cms.Activity.IActivity _activity;
        private Jallavik.Cms.Activity.IActivityStream _activityStream;

        /// <summary>
        /// Initializes a new instance of the <see cref="Activity"/> class.
        /// </summary>
        public Activity() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="Activity"/> class.
        /// </summary>
        /// <param name="mode">The mode.</param>
        public Activity(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// A local variable to hold the Activity Service.
        /// </summary>
        protected Jallavik.Cms.Activity.IActivity ActivityService
        {
            get
            {
                // Both services are created lazily from this instance's request information and
                // held for the life of the object.
                if (_activity == null)
                {
                    _activity = ObjectFactory.GetActivity(this.RequestInformation);
                }
                return _activity;
            }

        }

        /// <summary>
        /// A private variable to hold the Activity Stream Service.
        /// </summary>
        protected Jallavik.Cms.Activity.IActivityStream ActivityStreamService
        {
            get
            {
                if (_activityStream == null)
                {
                    _activityStream = ObjectFactory.GetActivityStream(this.RequestInformation);
                }

                return _activityStream;
            }

        }

        /// <summary>
        /// Add an Activity.
        /// </summary>
        /// <param name="activity">The Activity data.</param>
        public void Add(Jallavik.Cms.Activity.ActivityData activity)
        {
            try
            {
                // The added activity returned by the service is dropped, so callers cannot read a
                // generated ID from this call.
                ActivityService.Add(activity);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Update an Activity.
        /// </summary>
        /// <param name="activity">The Activity data.</param>
        public void Update(Jallavik.Cms.Activity.ActivityData activity)
        {
            try
            {
                // The updated data returned by the service is dropped as well.
                ActivityService.Update(activity);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Delete an activity.
        /// </summary>
        /// <param name="id">The ID of the activity to delete.</param>
        public void Delete(long id)
        {
            try
            {
                ActivityService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Add a localized activity message.
        /// </summary>
        /// <param name="activityId">The activity ID</param>
        /// <param name="languageId">The language ID of the message</param>
        /// <param name="message">The message string to use for the activity.</param>
        public void AddActivityMessage(long activityId, int languageId, string message)
        {
            try
            {
                ActivityService.AddActivityMessage(activityId, languageId, message);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Update an localized activity message.
        /// </summary>
        /// <param name="activityId">The activity ID</param>
        /// <param name="languageId">The language ID of the message</param>
        /// <param name="message">The message string to use for the activity.</param>
        public void UpdateActivityMessage(long activityId, int languageId, string message)
        {
            try
            {
                ActivityService.UpdateActivityMessage(activityId, languageId, message);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets an activity.
        /// </summary>
        /// <param name="id">The ID of the activity to get.</param>
        /// <returns>The activity data.</returns>
        public Jallavik.Cms.Activity.ActivityData GetItem(long id)
        {
            try
            {
                return ActivityService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Return activites based on specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to find activities.</param>
        /// <returns>The list of activity data.</returns>
        [Obsolete("Use the new GetList(ActivityCriteria) that supports more retrieval options.")]
        public List<Jallavik.Cms.Activity.ActivityData> GetList(Jallavik.Cms.Common.Criteria<Jallavik.Cms.Activity.ActivityProperty> criteria)
        {
            try
            {
                // Takes the plain criteria type, unlike the ActivityCriteria overload in
                // ActivityManager.
                return ActivityService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get an activity feed for a specific user
        /// </summary>
        /// <param name="userId"></param>
        /// <param name="pagingInfo"></param>
        /// <returns></returns>
        public List<Jallavik.Cms.Activity.ActivityData> GetListForUser(long userId, PagingInfo pagingInfo)
        {
            // A comment count of zero is passed for the two-argument form.
            return this.GetListForUser(userId, pagingInfo, 0);
        }

        /// <summary>
        /// Get an activity feed for a specific user with a specific number of activity comments
        /// </summary>
        /// <param name="userId"></param>
        /// <param name="pagingInfo"></param>
        /// <param name="returnCommentCount"></param>
        /// <returns></returns>
        public List<Jallavik.Cms.Activity.ActivityData> GetListForUser(long userId, PagingInfo pagingInfo, int returnCommentCount)
        {
            try
            {
                return ActivityService.GetListForUser(userId, pagingInfo, returnCommentCount);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Return activites based on specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to find activities.</param>
        /// <returns>The list of activity data.</returns>
        [Obsolete("Use the new GetList(ActivityCriteria) that supports more retrieval options.")]
        public List<Jallavik.Cms.Activity.ActivityData> GetList(Jallavik.Cms.Common.Criteria<Jallavik.Cms.Activity.ActivityProperty> criteria, Jallavik.Cms.Common.EkEnumeration.ActivityFeedType feedType, long feedTypeId)
        {
            try
            {
                // Feed types other than User and CommunityGroup, and groups the user cannot view,
                // return an empty list.
                switch (feedType)
                {
                    case EkEnumeration.ActivityFeedType.User:
                        return this.ActivityStreamService.GetUserActivityStream(criteria, feedTypeId);
                    case EkEnumeration.ActivityFeedType.CommunityGroup:
                        // Access is checked against the calling user's ID before any group
                        // activity is read.
                        if (ObjectFactory.GetCommunityGroup().CanViewGroup(feedTypeId, this.RequestInformation.UserId))
                        {
                            // Group filters are added only when the criteria have no filters, so a
                            // caller's own filters replace the scope and group ID filters
                            // entirely.
                            if (criteria.Filters.Count == 0)
                            {
                                criteria.AddFilter(ActivityProperty.Scope, CriteriaFilterOperator.EqualTo, EkEnumeration.ActivityScope.CommunityGroup);
                                criteria.AddFilter(ActivityProperty.CommunityGroupId, CriteriaFilterOperator.EqualTo, feedTypeId);
                            }
                            // The one-argument GetList logs and rethrows by itself, so a failure
                            // there is logged twice.
                            return this.GetList(criteria);
                        }

                        break;

                    default:
                        break;
                }

                // The same empty result covers unknown feed types and denied access.
                return new List<ActivityData>();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a value indicating whether site activity publishing is enabled.
        /// </summary>
        /// <returns>value indicating whether site activity is enabled</returns>
        public bool IsActivityPublishingEnabled
        {
            get
            {
                // This read and the site-level checks are not wrapped in the log-and-rethrow
                // pattern.
                return this.ActivityService.IsActivityPublishingEnabled;
            }
        }
        /// <summary>
        /// Gets a value indicating whether site activity publishing is enabled for the given site.
        /// </summary>
        /// <param name="siteId">Site Id</param>
        /// <returns>value indicating whether site activity is enabled</returns>
        public bool IsSiteActivityPublishingEnabled(long siteId = 0)
        {
            return this.ActivityService.IsSiteActivityPublishingEnabled(siteId);
        }

        /// <summary>
        /// Enables site activity publishing.
        /// </summary>
        /// <param name="siteId">Site Id</param>
        public void EnableActivityPublishing(long siteId = 0)
        {
            try
            {
                this.ActivityService.EnableActivityPublishing(siteId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Disables site activity publishing.
        /// </summary>
        /// <param name="siteId">Site Id</param>
        public void DisableActivityPublishing(long siteId = 0)
        {
            try
            {
                this.ActivityService.DisableActivityPublishing(siteId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a value indicating whether site activity emails are enabled.
        /// </summary>
        public bool IsActivityEmailReplyEnabled
        {
            get
            {
                return ActivityService.IsActivityEmailReplyEnabled;
            }
        }

        /// <summary>
        /// Checks if site activity email reply is enabled.
        /// </summary>
        public bool IsSiteActivityEmailReplyEnabled(long siteId = 0)
        {
            // Unlike ActivityManager, this class offers a per-site email reply check; zero is
            // passed on when no site is named.
            return this.ActivityService.IsSiteActivityEmailReplyEnabled(siteId);
        }

        /// <summary>
        /// Enables site activity emails.
        /// </summary>
        public void EnableActivityEmailReply(long siteId = 0)
        {
            try
            {
                // The site ID defaults to zero when the caller omits it.
                ActivityService.EnableActivityEmailReply(siteId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Disables site activity emails.
        /// </summary>
        /// <param name="siteId">The site Id of the site to disable activity emails</param>
        public void DisableActivityEmailReply(long siteId = 0)
        {
            try
            {
                ActivityService.DisableActivityEmailReply(siteId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Publishes an activity to subscribers.
        /// </summary>
        /// <param name="activity">The Activity data.</param>
        public void Publish(Jallavik.Cms.Activity.ActivityData activity)
        {
            try
            {
                ActivityService.Publish(activity);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
