/*
 * Reacts to community group events. Adding a group publishes a create-group activity, and adding a
 * member publishes a join-group activity. Deleting a group removes its tags and message board
 * records. Add, update, delete and member-join each clear two cache keys built from the group id:
 * "communitygroup:{id}" and "directoryuserdata:communitygroup:{id}". The activity and group
 * services are created on first use and reused by the same instance. GetActivityDataForGroup
 * builds the base activity, and OnAfterUserAdd reuses it with a different type and acting user.
 */
namespace Jallavik.Cms.Community
{
    using System;
    using Jallavik.Cms;
    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Common;
    using ActivityType = Jallavik.Cms.Common.EkEnumeration.CmsActivityType;

    public class CmsCommunityGroupStrategy : CommunityGroupStrategy
    {
        /// <summary>
        /// Both service fields start null, are filled by their properties on first read, and are
        /// then reused for every later call on this instance; nothing here resets them.
        /// </summary>
        private IActivity _activityService;
        private ICommunityGroup _groupService;
        
        private IActivity ActivityService
        {
            get
            {
                if (this._activityService == null)
                {
                    _activityService = ObjectFactory.GetActivity();
                }
                return _activityService;
            }
        }

        private ICommunityGroup CommunityGroupService
        {
            get
            {
                if (this._groupService == null)
                {
                    _groupService = ObjectFactory.GetCommunityGroup();
                }

                return _groupService;
            }
        }

        public override void OnAdd(CommunityGroupData groupData, CmsEventArgs eventArgs)
        {
            ActivityData activity = GetActivityDataForGroup(groupData, eventArgs.RequestInformation);
            // The request information is set on the shared activity service before Publish, so
            // this publish runs with the event's request; the value remains on the service for
            // later calls through it.
            this.ActivityService.RequestInformation = eventArgs.RequestInformation;
            this.ActivityService.Publish(activity);
            
            // Every handler in this class clears the same two key patterns, so a change to either
            // key format has to be made in all four handlers.
            Context.Cache.Invalidate("communitygroup:" + groupData.Id);
            Context.Cache.Invalidate($"directoryuserdata:communitygroup:{groupData.Id}");
        }

        public override void OnUpdate(CommunityGroupData groupData, CmsEventArgs eventArgs)
        {
            base.OnUpdate(groupData, eventArgs);
            Context.Cache.Invalidate("communitygroup:" + groupData.Id);
            Context.Cache.Invalidate($"directoryuserdata:communitygroup:{groupData.Id}"); 
        }

        public override void OnDelete(long id, CmsEventArgs eventArgs)
        {
            // The group's tags and message board records are removed first, by group object type,
            // and then the cache keys are cleared; the message board call also passes the
            // requesting user's id.
            ObjectFactory.GetTag(eventArgs.RequestInformation).DeleteAllTagsOnObject(id, EkEnumeration.CMSObjectTypes.Group);
            ObjectFactory.GetMessageBoard(eventArgs.RequestInformation).DeleteMessageBoardRecords(id, EkEnumeration.MessageBoardObjectType.Group, false, eventArgs.RequestInformation.UserId);
            Context.Cache.Invalidate("communitygroup:" + id);
            Context.Cache.Invalidate("directoryuserdata:communitygroup:" + id);
        }

        public override void OnAfterUserAdd(long CommunityGroupId, long userId, CmsEventArgs eventArgs)
        {
            CommunityGroupData communityGroupData = GetCommunityGroup(CommunityGroupId);
            ActivityData activity = GetActivityDataForGroup(communityGroupData, eventArgs.RequestInformation);
            // The activity is built as a create-group activity for this group; here its type
            // becomes join-group and its acting user becomes the joining user instead of the
            // requesting user set by GetActivityDataForGroup.
            activity.ActivityTypeId = (long)ActivityType.JoinGroup;
            activity.ActionUser.Id = userId;
            this.ActivityService.Publish(activity);

            Context.Cache.Invalidate("communitygroup:" + CommunityGroupId);
            Context.Cache.Invalidate($"directoryuserdata:communitygroup:{CommunityGroupId}");
        }

        private CommunityGroupData GetCommunityGroup(long id)
        {
            return this.CommunityGroupService.GetGroup(id);
        }

        /// <summary>
        /// Both ObjectId and ScopeObjectId are set to the group's GroupId, the date is the current
        /// UTC time, and the acting user is the requesting user from the request information.
        /// </summary>
        private ActivityData GetActivityDataForGroup(CommunityGroupData groupData, Jallavik.Cms.Common.EkRequestInformation requestInfo)
        {
            ActivityUserInfo userInfo = new ActivityUserInfo()
            {
                Id = requestInfo.UserId
            };
            return new ActivityData
            {
                ActionUser = userInfo,
                Date = DateTime.UtcNow,
                ObjectId = groupData.GroupId,
                ScopeObjectId = groupData.GroupId,
                ActivityTypeId = (long)ActivityType.CreateGroup
            };
        }

    }
}
