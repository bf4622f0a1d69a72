/*
 * Publishes activity entries for message board posts and clears the "messageBoard:{id}" cache
 * entry after updates and deletes. A post produces an activity when it is added with a status that
 * upper-cases to "A", or when it is approved. GetActivity chooses the activity type and scope from
 * the object the post is attached to: a group, a content item, a user, or the entry a reply points
 * at. The message board service is created on first use with caller and user set to the internal
 * admin, and its request information is passed to each activity service used for publishing.
 */
namespace Jallavik.Cms.Community
{
    using System;
    using System.Linq;
    using Jallavik.Cms;
    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Extensibility;
    using ActivityType = Jallavik.Cms.Common.EkEnumeration.CmsActivityType;
    using Jallavik.Cms.Common;

    public class CmsMessageBoardStrategy : MessageBoardStrategy
    {
        private IMessageBoard _msgBoardService;
        public CmsMessageBoardStrategy() { }
        
        /// <summary>
        /// Created once and kept; the caller and user ids are switched to the internal admin right
        /// after creation, so every lookup and publish that uses this request information runs with
        /// those ids.
        /// </summary>
        private IMessageBoard MessageBoardService
        {
            get
            {
                if (this._msgBoardService == null)
                {
                    this._msgBoardService = ObjectFactory.GetMessageBoard();
                    this._msgBoardService.RequestInformation.CallerId = EkConstants.InternalAdmin;
                    this._msgBoardService.RequestInformation.UserId = EkConstants.InternalAdmin;
                }
                return this._msgBoardService;
            }
        }

        public override void OnAdd(MessageBoardData messageBoardData, CmsEventArgs eventArgs)
        {
            // Posts added with any other status publish nothing here; they publish later, when
            // OnMessageApprove runs.
            if (messageBoardData.Status.ToUpper() == "A")
            {
                IActivity activityService = ObjectFactory.GetActivity(MessageBoardService.RequestInformation);
                ActivityData activity = GetActivity(messageBoardData);
                if (activity != null)
                {
                    activityService.Publish(activity);
                }
            }
        }

        public override void OnUpdate(MessageBoardData messageBoardData, CmsEventArgs eventArgs)
        {

        } 

        public override void OnDelete(long id, CmsEventArgs eventArgs)
        {
        }

        public override void OnMessageApprove(MessageBoardData messageBoardData, CmsEventArgs eventArgs)
        {
            IActivity activityService = ObjectFactory.GetActivity(MessageBoardService.RequestInformation);
            ActivityData activity = GetActivity(messageBoardData);
            if (activity != null)
            {
                activityService.Publish(activity);
            }
        }

        private ActivityData GetActivity(MessageBoardData messageBoardData)
        {
            long groupId = 0;
            // The constructor's first argument is an initial activity type. The Group, Content and
            // User cases overwrite it, the Reply case returns a different object, and an object
            // type outside these four keeps it.
            ActivityData activity = new ActivityData(15, messageBoardData.MessageId, messageBoardData.UserId);
            switch(messageBoardData.ObjectType)
            { 
                case EkEnumeration.MessageBoardObjectType.Group:
                    activity.ActivityTypeId = (long)ActivityType.CreateGroupMessage;
                    activity.ScopeObjectId = messageBoardData.ObjectId;
                    break;
                case EkEnumeration.MessageBoardObjectType.Content:
                    // Content inside a group workspace is scoped to that group. Example: if
                    // GetCommunityGroup returns 42, the type becomes the group board content
                    // message and the scope 42. A result of 0 takes the else branch and leaves
                    // ScopeObjectId as constructed.
                    groupId = GetCommunityGroup(messageBoardData.ObjectId);
                    if (groupId > 0)
                    {
                        activity.ActivityTypeId = (long)ActivityType.CreateGroupBoardContentMessage;
                        activity.ScopeObjectId = groupId;
                    }
                    else
                    {
                        activity.ActivityTypeId = (long)ActivityType.CreateContentMessage;
                    }
                    break;
                case EkEnumeration.MessageBoardObjectType.User:
                    activity.ActivityTypeId = (long)ActivityType.CreateMessage;
                    activity.ScopeObjectId = messageBoardData.ObjectId;
                    break;
                case EkEnumeration.MessageBoardObjectType.Reply:
                    // The entry named by ObjectId is loaded and its activity is built by a
                    // recursive call, so the reply takes that entry's type and scope. Only the
                    // acting user and the object are then replaced with the reply's own; a reply
                    // to a reply recurses again.
                    MessageBoardData message = MessageBoardService.GetMessageBoardEntry(messageBoardData.ObjectId, messageBoardData.ObjectId, EkEnumeration.MessageBoardObjectType.Reply, false, EkConstants.InternalAdmin);
                    activity = GetActivity(message);
                    if (activity != null)
                    {
                        activity.ActionUser.Id = messageBoardData.UserId;
                        activity.ObjectId = messageBoardData.MessageId;
                    }
                    // If the recursive call returns null, null is returned and the callers skip
                    // publishing.
                    return activity;
            }
            return activity;
        }

        public override void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDelete(id, eventArgs);
            // The base handler runs before the cache entry for the deleted id is cleared.
            Context.Cache.Invalidate("messageBoard:" + id);
        }

        public override void OnAfterUpdate(MessageBoardData messageBoardData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdate(messageBoardData, eventArgs);
            Context.Cache.Invalidate("messageBoard:" + messageBoardData.Id);
        }

        /// <summary>
        /// Derives a group id from a content path containing "/Workspace/" and "_g", parsing the
        /// path segment text before the first "_g". Returns 0 when the path does not match or the parse fails.
        /// </summary>
        private long GetCommunityGroup(long contentId)
        {
            long groupId = 0;
            ContentData content = ObjectFactory.GetContent().GetItem(contentId, false);
            if (content.Path.Contains("/Workspace/") && content.Path.Contains("_g"))
            {
                // Example: for "/Workspace/42_g/docs", idx is 13, the last '/' before it is at 10,
                // so start is 11 and the substring "42" parses to 42.
                int idx = content.Path.IndexOf("_g");
                // The parse is over the path segment that ends at "_g"; non-numeric text in
                // that segment makes TryParse fail and leaves groupId at 0.
                int start = content.Path.LastIndexOf('/', idx) + 1;
                long.TryParse(content.Path.Substring(start, idx - start), out groupId);
            }

            return groupId;
        }
    }
}
