namespace Jallavik.Cms.Activity
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>The user who did what an activity records.</summary>
    [Serializable]
    [DataContract]
    public class ActivityUserInfo
    {
        [DataMember]
        public long Id { get; set; }

        [DataMember]
        public string DisplayName { get; set; }

        /// <summary>The path of the user's avatar image.</summary>
        [DataMember]
        public string Avatar { get; set; }
    }

    /// <summary>One entry of an activity stream: a user did something (the type) to an object.</summary>
    [Serializable]
    [DataContract]
    public class ActivityData : CmsData<ActivityData>
    {
        public ActivityData()
        {
            this.ActionUser = new ActivityUserInfo();
            this.Comments = new List<ActivityCommentData>();
        }

        /// <summary>An activity of a type, about an object, done by a user.</summary>
        public ActivityData(long activityTypeId, long objectId, long actionUserId)
            : this()
        {
            this.ActivityTypeId = activityTypeId;
            this.ObjectId = objectId;
            this.ActionUser.Id = actionUserId;
        }

        [DataMember]
        public long ActivityTypeId { get; set; }

        /// <summary>The object the activity is about.</summary>
        [DataMember]
        public long ObjectId { get; set; }

        /// <summary>The object (such as a group) whose stream shows the activity.</summary>
        [DataMember]
        public long ScopeObjectId { get; set; }

        [DataMember]
        public ActivityUserInfo ActionUser { get; set; }

        [DataMember]
        public DateTime Date { get; set; }

        /// <summary>The time since <see cref="Date"/>, as text for display.</summary>
        [DataMember]
        public string TimeLapse { get; set; }

        [DataMember]
        public string Message { get; set; }

        [DataMember]
        public int LanguageId { get; set; }

        [DataMember]
        public long SiteId { get; set; }

        [DataMember]
        public Guid UniqueId { get; set; }

        [DataMember]
        public int CommentCount { get; set; }

        [DataMember]
        public bool CanComment { get; set; }

        [DataMember]
        public List<ActivityCommentData> Comments { get; set; }
    }

    /// <summary>A comment on an activity.</summary>
    [Serializable]
    [DataContract]
    public class ActivityCommentData : CmsData<ActivityCommentData>
    {
        [DataMember]
        public long ActivityId { get; set; }

        [DataMember]
        public string Comment { get; set; }

        [DataMember]
        public long UserId { get; set; }

        [DataMember]
        public string UserDisplayName { get; set; }

        [DataMember]
        public string UserAvatar { get; set; }

        [DataMember]
        public DateTime DateCreated { get; set; }

        /// <summary>The time since <see cref="DateCreated"/>, as text for display.</summary>
        [DataMember]
        public string TimeLapse { get; set; }

        [DataMember]
        public bool CanDelete { get; set; }
    }

    /// <summary>A kind of activity: what is done to which kind of object, and where it shows.</summary>
    [Serializable]
    [DataContract]
    public class ActivityTypeData : CmsData<ActivityTypeData>
    {
        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public EkEnumeration.ActivityObjectType ObjectType { get; set; }

        [DataMember]
        public EkEnumeration.ActivityActionType ActionType { get; set; }

        [DataMember]
        public EkEnumeration.ActivityScope Scope { get; set; }

        [DataMember]
        public bool DisplayInPreferences { get; set; }

        [DataMember]
        public bool IsPublishByDefault { get; set; }

        [DataMember]
        public bool SupportsComments { get; set; }
    }

    [Serializable]
    [DataContract]
    public class ActivityCriteria : Criteria<ActivityProperty>
    {
        /// <summary>How many of its comments each activity comes with; 0 for none.</summary>
        [DataMember]
        public int ReturnCommentCount { get; set; }
    }

    [Serializable]
    [DataContract]
    public class ActivityCommentCriteria : Criteria<ActivityCommentProperty>
    {
    }

    [Serializable]
    [DataContract]
    public class ActivityTypeCriteria : Criteria<ActivityTypeProperty>
    {
    }
}
