/*
 * Keeps user-related caches and the activity stream in step with user events. After a user is
 * updated or deleted, it invalidates the two cache entries stored for that user id. After a
 * colleague is added, it builds an activity record and publishes it through a lazily created
 * activity service. That service is built from the request information of a lazily created user
 * service whose caller and user ids are both set to EkConstants.InternalAdmin.
 */
using System;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.User;

namespace Jallavik.Cms
{
    public class CmsUserStategy : UserStrategy
    {
        /// <summary>
        /// Created on first read of UserService and reused for the life of this strategy instance.
        /// </summary>
        private IUser _userService;
        private IActivity _activityService;

        /// <summary>
        /// Reading this property also creates UserService if it does not exist yet, because the
        /// activity service is built from that service's request information.
        /// </summary>
        private IActivity ActivityService
        {
            get
            {
                if (this._activityService == null)
                {
                    this._activityService = ObjectFactory.GetActivity(UserService.RequestInformation);
                }

                return this._activityService;
            }
        }

        private IUser UserService
        {
            get
            {
                if (this._userService == null)
                {
                    this._userService = ObjectFactory.GetUser();
                    // Both ids are set before the service is handed out, so ActivityService, which
                    // is built from this RequestInformation, publishes with the InternalAdmin ids.
                    this._userService.RequestInformation.CallerId = EkConstants.InternalAdmin;
                    this._userService.RequestInformation.UserId = EkConstants.InternalAdmin;
                }

                return this._userService;
            }
        }

        public override void OnAfterUpdateUser(UserData userData, CmsEventArgs eventArgs)
        {
            // Both key forms for one user are cleared; for user id 42 these are "user:42" and
            // "user:42:includeCustomProperties".
            Context.Cache.Invalidate("user:" + userData.Id);
            Context.Cache.Invalidate("user:" + userData.Id + ":includeCustomProperties");
        }

        public override void OnAfterAddColleague(long userOneId, long userTwoId, CmsEventArgs eventArgs)
        {
            ActivityData activityData = this.GetAddColleagueActivity(userOneId, userTwoId);
            this.ActivityService.Publish(activityData);
        }

        public override void OnAfterDeleteUser(long Id, CmsEventArgs eventArgs)
        {
            // Same two keys as in OnAfterUpdateUser, so a deleted user leaves no cached entry in
            // either form.
            Context.Cache.Invalidate("user:" + Id);
            Context.Cache.Invalidate("user:" + Id + ":includeCustomProperties");
        }

        /// <summary>
        /// userOneId becomes the acting user and userTwoId the activity's object id; the date is
        /// taken as UTC at the moment of the call.
        /// </summary>
        private ActivityData GetAddColleagueActivity(long userOneId, long userTwoId)
        {
            ActivityUserInfo userInfo = new ActivityUserInfo()
            {
                Id = userOneId
            };

            ActivityData activityData = new ActivityData()
            {
                ActionUser = userInfo,
                ActivityTypeId = (long)EkEnumeration.CmsActivityType.UserAddedFriend,
                Date = DateTime.UtcNow,
                ObjectId = userTwoId
            };

            return activityData;
        }
    }
}
