namespace Jallavik.Cms
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>A tag: a word that users attach to objects.</summary>
    [Serializable]
    [DataContract]
    public class TagData : CmsData<TagData>
    {
        public TagData()
        {
        }

        /// <summary>A new tag of that text in that language.</summary>
        public TagData(string text, int languageId)
        {
            this.Text = text;
            this.LanguageId = languageId;
        }

        [DataMember]
        public string Text { get; set; }

        [DataMember]
        public int LanguageId { get; set; }

        /// <summary>The kind of object the tag was made for.</summary>
        [DataMember]
        public TagTypes Type { get; set; }

        /// <summary>How many objects carry the tag.</summary>
        [DataMember]
        public int TotalUsedCount { get; set; }
    }

    /// <summary>A tag put on an object.</summary>
    [Serializable]
    [DataContract]
    public class TagAssignmentData
    {
        public TagAssignmentData() { }

        public TagAssignmentData(TagData tag, long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            this.Tag = tag;
            this.ObjectId = objectId;
            this.ObjectType = objectType;
        }

        [DataMember]
        public TagData Tag { get; set; }

        [DataMember]
        public long ObjectId { get; set; }

        [DataMember]
        public EkEnumeration.CMSObjectTypes ObjectType { get; set; }
    }

    /// <summary>Asks for a tag cloud: the most used tags of a kind of object.</summary>
    [Serializable]
    [DataContract]
    public class TagCloudRequestData
    {
        public TagCloudRequestData()
        {
            this.PageSize = 50;
            this.PageIndex = 1;
            this.OrderBy = TagOrderBy.Text;
            this.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
        }

        [DataMember]
        public EkEnumeration.CMSObjectTypes ObjectType { get; set; }

        [DataMember]
        public int LanguageId { get; set; }

        [DataMember]
        public int PageSize { get; set; }

        [DataMember]
        public int PageIndex { get; set; }

        [DataMember]
        public TagOrderBy OrderBy { get; set; }

        [DataMember]
        public EkEnumeration.OrderByDirection OrderByDirection { get; set; }
    }

    /// <summary>A short message a user posts, or a reply to one.</summary>
    [Serializable]
    [DataContract]
    public class MicroMessageData : CmsData<MicroMessageData>
    {
        [DataMember]
        public long UserId { get; set; }

        [DataMember]
        public string MessageText { get; set; }

        /// <summary>The message this one replies to; 0 for a message that is no reply.</summary>
        [DataMember]
        public long ParentMessageId { get; set; }

        [DataMember]
        public long SiteId { get; set; }

        [DataMember]
        public DateTime DateCreated { get; set; }

        [DataMember]
        public DateTime DateModified { get; set; }

        /// <summary>The time since <see cref="DateCreated"/>, as text for display.</summary>
        [DataMember]
        public string TimeLapse { get; set; }

        [DataMember]
        public int ReplyCount { get; set; }

        [DataMember]
        public bool HasReplies { get; set; }

        [DataMember]
        public bool AllowDelete { get; set; }

        [DataMember]
        public string UserName { get; set; }

        [DataMember]
        public string DisplayName { get; set; }

        [DataMember]
        public string UserFirstName { get; set; }

        [DataMember]
        public string UserLastname { get; set; }

        [DataMember]
        public string UserEmailAddress { get; set; }

        [DataMember]
        public string UserAvatar { get; set; }
    }

    /// <summary>A flag definition: a named set of flags (options) that users can put on objects.</summary>
    [Serializable]
    [DataContract]
    public class FlagDefData : CmsData<FlagDefData>
    {
        public FlagDefData()
        {
            this.Items = new FlagItemData[0];
        }

        /// <summary>The same value as <see cref="CmsData{T}.Id"/>, under its older name.</summary>
        public long ID
        {
            get { return this.Id; }
            set { this.Id = value; }
        }

        [DataMember]
        public int Language { get; set; }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public bool Hidden { get; set; }

        [DataMember]
        public FlagItemData[] Items { get; set; }
    }

    /// <summary>The flag definition that applies to a folder.</summary>
    [Serializable]
    [DataContract]
    public class FolderFlagDefData : FlagDefData
    {
    }

    /// <summary>One flag (option) of a flag definition.</summary>
    [Serializable]
    [DataContract]
    public class FlagItemData
    {
        [DataMember]
        public long ID { get; set; }

        [DataMember]
        public long FlagDefinitionID { get; set; }

        [DataMember]
        public int FlagDefinitionLanguage { get; set; }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public int SortOrder { get; set; }

        [DataMember]
        public int TotalFlags { get; set; }

        [DataMember]
        public DateTime DateModified { get; set; }
    }

    /// <summary>A user's rating (score and comment) of an object.</summary>
    [Serializable]
    [DataContract]
    public class RatingData : CmsData<RatingData>
    {
        [DataMember]
        public long ObjectId { get; set; }

        [DataMember]
        public EkEnumeration.CMSObjectTypes ObjectType { get; set; }

        [DataMember]
        public int LanguageId { get; set; }

        [DataMember]
        public long UserId { get; set; }

        /// <summary>Identifies an anonymous visitor who rated.</summary>
        [DataMember]
        public string VisitorId { get; set; }

        [DataMember]
        public int UserRating { get; set; }

        [DataMember]
        public string UserComments { get; set; }

        [DataMember]
        public DateTime RatingDate { get; set; }

        [DataMember]
        public EkEnumeration.RatingState RatingState { get; set; }
    }

    /// <summary>The ratings of an object, summed up.</summary>
    [Serializable]
    [DataContract]
    public class RatingStatisticData : CmsData<RatingStatisticData>
    {
        public RatingStatisticData()
        {
            this.Ratings = new List<RatingItemStatisticData>();
        }

        [DataMember]
        public long ObjectId { get; set; }

        [DataMember]
        public EkEnumeration.CMSObjectTypes ObjectType { get; set; }

        [DataMember]
        public int RatingCount { get; set; }

        [DataMember]
        public int RatingSum { get; set; }

        [DataMember]
        public decimal RatingAverage { get; set; }

        /// <summary>How many ratings gave each score.</summary>
        [DataMember]
        public List<RatingItemStatisticData> Ratings { get; set; }
    }

    /// <summary>How many ratings gave one score.</summary>
    [Serializable]
    [DataContract]
    public class RatingItemStatisticData
    {
        [DataMember]
        public int Rating { get; set; }

        [DataMember]
        public int Count { get; set; }
    }

    /// <summary>A user's colleague (friend).</summary>
    [Serializable]
    [DataContract]
    public class FriendsData : CmsData<FriendsData>
    {
        [DataMember]
        public long UserId { get; set; }

        [DataMember]
        public long FriendUserId { get; set; }

        /// <summary>The user's folder (taxonomy) that holds the friend.</summary>
        [DataMember]
        public long TaxonomyId { get; set; }

        [DataMember]
        public string Username { get; set; }

        [DataMember]
        public string FirstName { get; set; }

        [DataMember]
        public string LastName { get; set; }

        [DataMember]
        public string DisplayName { get; set; }

        [DataMember]
        public string Email { get; set; }

        [DataMember]
        public string Avatar { get; set; }
    }

    /// <summary>A colleague request that the other user has not answered yet.</summary>
    [Serializable]
    [DataContract]
    public class PendingFriendsData : FriendsData
    {
        [DataMember]
        public long InvitationId { get; set; }
    }

    /// <summary>A folder (taxonomy) in which a user sorts items.</summary>
    [Serializable]
    [DataContract]
    public abstract class UserFolderData<T> : CmsData<T>
        where T : UserFolderData<T>
    {
        protected UserFolderData()
        {
            this.ChildTaxonomies = new List<T>();
        }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public long ParentId { get; set; }

        [DataMember]
        public List<T> ChildTaxonomies { get; set; }
    }

    /// <summary>A folder in which a user sorts colleagues.</summary>
    [Serializable]
    [DataContract]
    public class FriendTaxonomyData : UserFolderData<FriendTaxonomyData>
    {
        public FriendTaxonomyData()
        {
            this.Items = new List<FriendsData>();
        }

        [DataMember]
        public List<FriendsData> Items { get; set; }
    }

    /// <summary>A folder in which a user sorts favourites.</summary>
    [Serializable]
    [DataContract]
    public class FavoriteTaxonomyData : UserFolderData<FavoriteTaxonomyData>
    {
        public FavoriteTaxonomyData()
        {
            this.Items = new List<FavoriteItemData>();
        }

        [DataMember]
        public List<FavoriteItemData> Items { get; set; }
    }

    /// <summary>An object a user marked as a favourite.</summary>
    [Serializable]
    [DataContract]
    public class FavoriteItemData : CmsData<FavoriteItemData>
    {
        [DataMember]
        public long UserId { get; set; }

        [DataMember]
        public long TaxonomyId { get; set; }

        [DataMember]
        public long ObjectId { get; set; }

        [DataMember]
        public FavoriteType ObjectType { get; set; }

        [DataMember]
        public string Title { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public string Url { get; set; }
    }

    /// <summary>Asks for a page of community groups.</summary>
    [Serializable]
    public class CommunityGroupRequest : SortRequest
    {
        /// <summary>The group whose subgroups are listed; 0 for all groups.</summary>
        public long GroupParentId { get; set; }

        /// <summary>Text that a group's name must hold; empty for any.</summary>
        public string SearchText { get; set; }

        public EkEnumeration.CommunityGroupSortBy SortBy { get; set; }

        /// <summary>The direction of the list: ascending unless set (the group list's reading of the base class's text).</summary>
        public new EkEnumeration.SortOrder SortOrder { get; set; }

        /// <summary>Whether each group comes with the list of its administrators.</summary>
        public bool ReturnAdminList { get; set; }
    }
}

namespace Jallavik.Cms.Community
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>Tags with the number of objects each is on.</summary>
    [Serializable]
    [DataContract]
    public class TagCloud
    {
        public TagCloud()
        {
            this.Tags = new List<TagCloudItem>();
        }

        [DataMember]
        public EkEnumeration.CMSObjectTypes ObjectType { get; set; }

        [DataMember]
        public List<TagCloudItem> Tags { get; set; }
    }

    /// <summary>A tag of a cloud and the number of objects it is on.</summary>
    [Serializable]
    [DataContract]
    public class TagCloudItem
    {
        [DataMember]
        public TagData Tag { get; set; }

        [DataMember]
        public int Count { get; set; }
    }

    [Serializable, DataContract]
    public class TagCriteria : Criteria<TagProperty>
    {
    }

    [Serializable, DataContract]
    public class MicroMessageCriteria : Criteria<MicroMessageProperty>
    {
    }

    [Serializable, DataContract]
    public class FlagCriteria : Criteria<ObjectFlagDataProperty>
    {
    }

    [Serializable, DataContract]
    public class FriendsCriteria : Criteria<FriendsProperty>
    {
    }

    [Serializable, DataContract]
    public class FavoriteItemCriteria : Criteria<FavoriteItemProperty>
    {
    }

    [Serializable, DataContract]
    public class RatingCriteria : Criteria<RatingProperty>
    {
    }

    [Serializable, DataContract]
    public class MessageBoardCriteria : Criteria<MessageboardProperty>
    {
        public MessageBoardCriteria() { }
        public MessageBoardCriteria(MessageboardProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }

    [Serializable, DataContract]
    public class PrivateMessageCriteria : Criteria<PrivateMessageProperty>
    {
    }

    [Serializable, DataContract]
    public class CommunityGroupCriteria : Criteria<CommunityGroupProperty>
    {
        /// <summary>Whether each group comes with the list of its administrators.</summary>
        public bool ReturnAdminList { get; set; }
    }

    [Serializable, DataContract]
    public class UserToCommunityGroupCriteria : Criteria<UserToCommunityProperty>
    {
    }
}

namespace Jallavik.Cms
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>A community group: members, administrators and the group's features.</summary>
    [Serializable]
    [DataContract]
    public class CommunityGroupData : CmsData<CommunityGroupData>
    {
        public CommunityGroupData()
        {
            this.Admin = new UserData();
            this.Admins = new List<UserData>();
        }

        /// <summary>The group serialized as XML (as the other data classes give theirs); an empty string when that fails.</summary>
        public string ToXmlString()
        {
            try
            {
                using (var stream = new System.IO.MemoryStream())
                {
                    new System.Xml.Serialization.XmlSerializer(typeof(CommunityGroupData)).Serialize(stream, this);
                    return System.Text.Encoding.UTF8.GetString(stream.ToArray()).TrimStart('\uFEFF');
                }
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>The same value as <see cref="CmsData{T}.Id"/>, under its older name.</summary>
        public long GroupId
        {
            get { return this.Id; }
            set { this.Id = value; }
        }

        [DataMember]
        public string Name { get; set; }

        /// <summary>The same value as <see cref="Name"/>, under its older name.</summary>
        public string GroupName
        {
            get { return this.Name; }
            set { this.Name = value; }
        }

        [DataMember]
        public string ShortDescription { get; set; }

        [DataMember]
        public string LongDescription { get; set; }

        [DataMember]
        public string Image { get; set; }

        [DataMember]
        public string Location { get; set; }

        [DataMember]
        public string Address { get; set; }

        [DataMember]
        public double Latitude { get; set; }

        [DataMember]
        public double Longitude { get; set; }

        /// <summary>The group's tags, as text.</summary>
        [DataMember]
        public string Tags { get; set; }

        /// <summary>The group's categories (taxonomies), as text.</summary>
        [DataMember]
        public string Category { get; set; }

        /// <summary>The same value as <see cref="Category"/>, under its older name.</summary>
        public string GroupCategory
        {
            get { return this.Category; }
            set { this.Category = value; }
        }

        /// <summary>Whether users may join without approval.</summary>
        [DataMember]
        public bool Enroll { get; set; }

        /// <summary>The same value as <see cref="Enroll"/>, under its older name.</summary>
        public bool GroupEnroll
        {
            get { return this.Enroll; }
            set { this.Enroll = value; }
        }

        [DataMember]
        public bool Hidden { get; set; }

        /// <summary>The group's administrator.</summary>
        [DataMember]
        public UserData Admin { get; set; }

        /// <summary>The same value as <see cref="Admin"/>, under its older name.</summary>
        public UserData GroupAdmin
        {
            get { return this.Admin; }
            set { this.Admin = value; }
        }

        [DataMember]
        public List<UserData> Admins { get; set; }

        [DataMember]
        public DateTime CreatedDate { get; set; }

        [DataMember]
        public long CreatedUser { get; set; }

        [DataMember]
        public long ParentId { get; set; }

        [DataMember]
        public string Path { get; set; }

        [DataMember]
        public int Level { get; set; }

        [DataMember]
        public bool HasSubGroup { get; set; }

        [DataMember]
        public int TotalMember { get; set; }

        [DataMember]
        public string EmailAddress { get; set; }

        [DataMember]
        public string EmailAccountName { get; set; }

        [DataMember]
        public string EmailPassword { get; set; }

        [DataMember]
        public bool EnableGroupEmail { get; set; }

        [DataMember]
        public bool EnableDocumentsInNotifications { get; set; }

        [DataMember]
        public bool EnableCalendar { get; set; }

        [DataMember]
        public bool EnableDiscussionBoard { get; set; }

        [DataMember]
        public bool EnableDistributeToSite { get; set; }

        [DataMember]
        public bool EnableTodoList { get; set; }

        [DataMember]
        public bool AllowMembersToManageFolders { get; set; }
    }
}
