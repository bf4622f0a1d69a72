using System;
using System.Collections.Generic;

using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Activity
{
    /// <summary>
    /// Wraps the activity and activity stream services; apart from the getters and the feed-type
    /// overload, each call logs and rethrows any failure.
    /// </summary>
    public class ActivityManager : CmsApi<ActivityManager>
    {
        private Jallavik.Cms.Activity.IActivity _activity;
        private Jallavik.Cms.Activity.IActivityStream _activityStream;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityManager"/> class.
        /// </summary>
        public ActivityManager() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityManager"/> class.
        /// </summary>
        /// <param name="mode">The mode.</param>
        public ActivityManager(ApiAccessMode mode)
            : base(mode)
        { }

        /// <summary>
        /// A local variable to hold the Activity Service.
        /// </summary>
        protected Jallavik.Cms.Activity.IActivity ActivityService
        {
            get
            {
                // Both services are built lazily from this instance's request information and held
                // for the life of the manager.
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
                // The stream service is only needed by the user branch of the feed-type GetList,
                // so it is not created until then.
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
        public Jallavik.Cms.Activity.ActivityData Add(Jallavik.Cms.Activity.ActivityData activity)
        {
            try
            {
                return ActivityService.Add(activity);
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
        public Jallavik.Cms.Activity.ActivityData Update(Jallavik.Cms.Activity.ActivityData activity)
        {
            try
            {
                return ActivityService.Update(activity);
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
        /// Remove all activities that are prior to the specified purge date.
        /// </summary>
        /// <param name="purgeDate">The date all activities prior to to be removed.</param>
        public void PurgeActivity(DateTime purgeDate)
        {
            try
            {
                ActivityService.PurgeActivity(purgeDate);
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
        public List<Jallavik.Cms.Activity.ActivityData> GetList(Jallavik.Cms.Activity.ActivityCriteria criteria)
        {
            try
            {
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
        public List<Jallavik.Cms.Activity.ActivityData> GetList(ActivityCriteria criteria, EkEnumeration.ActivityFeedType feedType, long feedTypeId)
        {
            try
            {
                // Feed types other than User and CommunityGroup, and groups the current user
                // cannot view, fall through to an empty list rather than an error.
                switch (feedType)
                {
                    case EkEnumeration.ActivityFeedType.User:
                        return this.ActivityStreamService.GetUserActivityStream(criteria, feedTypeId);
                    case EkEnumeration.ActivityFeedType.CommunityGroup:
                        // The view check uses the calling user's ID, so a user without access to
                        // the group gets an empty list.
                        if (ObjectFactory.GetCommunityGroup().CanViewGroup(feedTypeId, this.RequestInformation.UserId))
                        {
                            // These filters are added to the caller's criteria object itself, so
                            // reusing it afterwards keeps the group scope and group ID filters.
                            criteria.AddFilter(ActivityProperty.Scope, CriteriaFilterOperator.EqualTo, EkEnumeration.ActivityScope.CommunityGroup);
                            criteria.AddFilter(ActivityProperty.CommunityGroupId, CriteriaFilterOperator.EqualTo, feedTypeId);
                            // Calls the one-argument GetList, which logs and rethrows on its own,
                            // so a failure there is logged twice.
                            return this.GetList(criteria);
                        }

                        break;

                    default:
                        break;
                }

                // Returned for unhandled feed types and denied group access alike; callers cannot
                // tell the two apart.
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
                // Unlike most members, this read and the site check below are not wrapped in the
                // log-and-rethrow pattern.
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
            // A site ID of zero is passed on as given when no site is named.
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
                // Passes the activity to the service to publish to subscribers; failures are
                // logged and rethrown.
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
