/*
 * Blog, forum, message board, community group and taxonomy calls from the controls pass to api,
 * contentapi or one of three community API objects, and most members pass their arguments straight
 * through. The three community API objects are created on first use and kept for the life of the
 * connection. Where there is logic of its own, it is in a few places: adding a topic along with
 * its priority, categories and group link; turning message board lists into arrays; adding the
 * current user's invited-group total to group listings; and sending list actions on
 * comma-separated ids to the matching group call.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using Jallavik.Cms.Content;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// The members the blog, forum, message board and community group controls call. Each hands
    /// on to 004's APIs (CommonApi through <c>api</c>, ContentAPI through <c>contentapi</c>, the
    /// community APIs), which hold the logic.
    /// </summary>
    public partial class CmsConnection
    {
        /// <summary>
        /// Each of these fields stays null until its property below is first read. The property
        /// then creates the API object and keeps it, so one connection reuses one instance of each.
        /// </summary>
        private CommunityGroupAPI _communityGroupApi;
        private FriendsAPI _friendsApi;
        private MessageBoardAPI _messageBoardApi;

        public CommunityGroupAPI communityGroupApi
        {
            // The ?? with an assignment builds and stores the object on the first read and returns
            // the stored one on every later read.
            get { return _communityGroupApi ?? (_communityGroupApi = new CommunityGroupAPI()); }
        }

        public FriendsAPI friendsApi
        {
            get { return _friendsApi ?? (_friendsApi = new FriendsAPI()); }
        }

        /// <summary>
        /// This one is private, unlike the two above, and only the message board members further
        /// down read it.
        /// </summary>
        private MessageBoardAPI messageBoardApi
        {
            get { return _messageBoardApi ?? (_messageBoardApi = new MessageBoardAPI()); }
        }

        /// <summary>A resource string in the user's language.</summary>
        public string GetMessage(string resourceName)
        {
            // This string overload answers resource text through api's message reference.
            // GetMessage(long) further down shares the name but answers a forum post.
            return api.EkMsgRef.GetMessage(resourceName);
        }

        /// <summary>Whether the site's licence carries the feature (043's licence manager decides).</summary>
        public bool IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature feature, bool runTime)
        {
            return Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(api.RequestInformationRef, feature, runTime);
        }

        /// <summary>The content API, under the name the forum uses for its content layer.</summary>
        public ContentAPI _api
        {
            // This answers the contentapi field itself, so calls through _api and through
            // contentapi reach the same object.
            get { return contentapi; }
        }

        /// <summary>The current request's information (the forum reads its login redirect).</summary>
        public Jallavik.Cms.Common.EkRequestInformation RequestInformationRef
        {
            // The request information is read from api. CommerceRequest in the commerce members
            // reads contentapi's instead.
            get { return api.RequestInformationRef; }
        }

        #region Blogs

        public string GetBlogString(long blogId, string uniqueId, int maxNumber, DateTime showDate, bool showRss, string showMode, EkEnumeration.BlogArchiveMode archiveMode, string urlPath, NameValueCollection urlParams, ref Hashtable customParams, int languageId, HtmlHead header, EkEnumeration.BlogStartDateRange dateRange)
        {
            // Every argument passes through unchanged. customParams goes by ref, so any change the
            // API makes to it reaches the caller.
            return api.GetBlogString(blogId, uniqueId, maxNumber, showDate, showRss, showMode, archiveMode, urlPath, urlParams, ref customParams, languageId, header, dateRange);
        }

        public BlogData GetBlog(long blogId, string startDate, int postsVisible, int languageId)
        {
            // The API call behind this wrapper is named LoadBlog.
            return api.LoadBlog(blogId, startDate, postsVisible, languageId);
        }

        public BlogData GetBlogDataForPost(long postId, int languageId)
        {
            return contentapi.GetBlogDataForPost(postId, languageId);
        }

        /// <summary>The id of the user's own blog (0 or less when the user has none).</summary>
        public long GetUsersBlogId(long userId)
        {
            return contentapi.GetUserBlog(userId);
        }

        public bool AddCommentForPost(BlogComment comment)
        {
            return api.AddCommentForPost(comment);
        }

        public string GetBlogArchive(long blogId, EkEnumeration.BlogArchiveMode archiveMode, string urlPath, string dynamicParameter, int languageId)
        {
            // The arguments are reordered here: the API takes languageId before dynamicParameter,
            // while this method takes them the other way round.
            return api.GetBlogArchiveString(blogId, archiveMode, urlPath, languageId, dynamicParameter);
        }

        public string GetBlogCalendar(long blogId, string urlPath, DateTime blogDate, int month, int year, int languageId)
        {
            return api.GetBlogCalendar(blogId, urlPath, blogDate, month, year, languageId);
        }

        public string GetBlogCategories(long blogId, string urlPath, int languageId)
        {
            return api.GetBlogCategories(blogId, urlPath, languageId);
        }

        public string GetBlogRecentPosts(long blogId, int numberRecent, int languageId, EkEnumeration.BlogStartDateRange dateRange)
        {
            return api.GetBlogRecentPosts(blogId, numberRecent, languageId, dateRange);
        }

        public string GetBlogRoll(long blogId)
        {
            return api.GetBlogRoll(blogId);
        }

        public string GetBlogRSS(long blogId, HtmlHead header)
        {
            return api.GetBlogRSS(blogId, header);
        }

        public PermissionData LoadPerm(long id, string requestType)
        {
            // This overload passes no language. The one below adds languageId.
            return contentapi.LoadPermissions(id, requestType);
        }

        public PermissionData LoadPerm(long id, string requestType, int languageId)
        {
            return contentapi.LoadPermissions(id, requestType, languageId);
        }

        #endregion

        #region Forums

        public DiscussionBoard GetBoard(long boardId)
        {
            // The API's name for this call is GetDiscussionBoardbyID.
            return contentapi.GetDiscussionBoardbyID(boardId);
        }

        public DiscussionBoard GetForum(long forumId)
        {
            return contentapi.GetForum(forumId);
        }

        public DiscussionBoard GetTopicForEdit(long topicId, int languageId)
        {
            return contentapi.GetTopicForEdit(topicId, languageId);
        }

        public string GetBoardString(long boardId, string uniqueId, string showMode, string urlPath, NameValueCollection urlParams, ref CustomAttributeList customParams, bool enableThreadRating, Page page)
        {
            // This overload and the next differ only in the trailing languageId. The
            // three-argument one further down calls a different API method, which looks the board
            // up by id.
            return contentapi.GetDiscussionBoardString(boardId, uniqueId, showMode, urlPath, urlParams, ref customParams, enableThreadRating, page);
        }

        public string GetBoardString(long boardId, string uniqueId, string showMode, string urlPath, NameValueCollection urlParams, ref CustomAttributeList customParams, bool enableThreadRating, Page page, int languageId)
        {
            return contentapi.GetDiscussionBoardString(boardId, uniqueId, showMode, urlPath, urlParams, ref customParams, enableThreadRating, page, languageId);
        }

        public string GetBoardString(long boardId, string urlPath, Page page)
        {
            return contentapi.GetDiscussionBoardStringbyID(boardId, urlPath, page);
        }

        /// <summary>A forum post (a task of the topic) by its id.</summary>
        public EkTask GetMessage(long messageId)
        {
            // A post is read as a task, through contentapi's task reference, by its id.
            return contentapi.EkTaskRef.GetTaskByID(messageId);
        }

        /// <summary>An empty task object to fill and add as a new post.</summary>
        public EkTask GetMessageRef()
        {
            // This answers whatever contentapi.EkTaskRef yields, the same property that
            // GetMessage(long) and GetRepliesForTopic read.
            return contentapi.EkTaskRef;
        }

        public EkTasks GetRepliesForTopic(long topicId, long boardId)
        {
            return contentapi.EkTaskRef.GetTopicReplies(topicId, boardId);
        }

        /// <summary>
        /// Adds a topic to a forum with its first post, then its priority, its categories (where
        /// the board has a taxonomy) and, for a group's forum, the group it belongs to. Whether the
        /// topic is approved at once is the content layer's rule (the forum's moderation).
        /// </summary>
        public long AddTopic(string title, bool approved, string message, long forumId, EkEnumeration.DiscussionObjPriority priority, string categories, long boardId, int languageId)
        {
            // The topic and its first post are created first. An id of 0 or less means nothing was
            // added, so the later steps are skipped and that id is returned as it is.
            long topicId = contentapi.AddDiscussionTopic(forumId, title, message, languageId);
            if (topicId > 0)
            {
                // A priority whose value is 0 is left unwritten. Any other value is stored as its
                // int through EkContentRW, so a priority of value 2 is written as 2.
                if (priority != 0)
                {
                    new Jallavik.Cms.DataIO.EkContentRW(contentapi.RequestInformationRef).UpdateDiscussionTopicPriority(topicId, (int)priority);
                }
                // Categories are attached only when a string is given and the board's folder
                // (boardId) has a taxonomy. The string is passed unchanged as the TaxonomyList of
                // a request for the new topic.
                if (!string.IsNullOrEmpty(categories) && contentapi.EkContentRef.TaxonomyExistsOnFolder(boardId))
                {
                    TaxonomyContentRequest request = new TaxonomyContentRequest();
                    request.ContentId = topicId;
                    request.TaxonomyList = categories;
                    contentapi.AddTaxonomyItem(request);
                }
            }
            return topicId;
        }

        public long AddTopic(string title, bool approved, string message, long forumId, EkEnumeration.DiscussionObjPriority priority, string categories, long boardId, int languageId, EkEnumeration.CMSForumTypes forumType, long objectId)
        {
            // This overload runs the one above first, then links the topic to the group as a
            // content object only for a Groups forum with objectId above 0. For example, topic 345
            // in the forum of group 12 gets the link; a topic in a non-group forum gets none.
            long topicId = AddTopic(title, approved, message, forumId, priority, categories, boardId, languageId);
            if (topicId > 0 && forumType == EkEnumeration.CMSForumTypes.Groups && objectId > 0)
            {
                communityGroupApi.AddCommunityGroupObject(objectId, topicId, (int)EkEnumeration.CMSObjectTypes.Content);
            }
            return topicId;
        }

        public string ReplaceWordsForBoardPosts(string messageText, long boardId)
        {
            return contentapi.ReplaceWordsForBoardPosts(messageText, boardId);
        }

        public bool IsIPBanned(long boardId)
        {
            return contentapi.IsIPBanned(boardId);
        }

        /// <summary>Whether the current user has accepted the board's terms.</summary>
        public bool HasAcceptedTerms()
        {
            // Both terms members create a fresh UserAPI. The setter below passes UserID(), so it
            // records the answer for the current user.
            return new UserAPI().HasAcceptedTerms();
        }

        /// <summary>Records for the current user whether the terms are accepted.</summary>
        public void HasAcceptedTerms(bool accepted)
        {
            new UserAPI().HasAcceptedTerms(UserID(), accepted);
        }

        public string AddWatchForUser(long boardId, string urlPath, long userId, long targetId, EkEnumeration.CMSObjectTypes targetType, EkEnumeration.NotificationType watchType, NameValueCollection urlParams, bool addLinkTag, CustomAttributeList customParams)
        {
            return contentapi.AddWatchForUser(boardId, urlPath, userId, targetId, targetType, watchType, urlParams, addLinkTag, customParams);
        }

        public string GetSubscriptionString(long boardId, string urlPath, long objectId, EkEnumeration.CMSObjectTypes objectType, NameValueCollection urlParams, bool addLinkTag, CustomAttributeList customParams)
        {
            return contentapi.GetSubscriptionString(boardId, urlPath, objectId, objectType, urlParams, addLinkTag, customParams);
        }

        public string GetRecentTopicsString(long boardId, int maxNumber, string urlPath, CustomAttributeList customParams)
        {
            return contentapi.GetRecentTopicsString(boardId, maxNumber, urlPath, customParams);
        }

        public string GetActiveTopicsString(long boardId, int maxNumber, string urlPath, CustomAttributeList customParams)
        {
            return contentapi.GetActiveTopicsString(boardId, maxNumber, urlPath, customParams);
        }

        public string GetPostHistoryString(long boardId, long userId, int maxNumber, string urlPath)
        {
            return contentapi.GetPostHistoryString(boardId, userId, maxNumber, urlPath);
        }

        public string GetContentRatingString(long contentId, string uniqueId, string showMode, string urlPath, NameValueCollection urlParams, ref CustomAttributeList customParams)
        {
            return contentapi.GetContentRatingString(contentId, uniqueId, showMode, urlPath, urlParams, ref customParams);
        }

        /// <summary>The discussion board of a community group (0 when it has none).</summary>
        public long GetGroupBoardId(long groupId)
        {
            // Only the first board in the array counts. A null or empty array gives 0.
            long[] boards = communityGroupApi.GetCommunityGroupDiscussionBoards(groupId);
            return (boards != null && boards.Length > 0) ? boards[0] : 0;
        }

        #endregion

        #region Message boards

        public MessageBoardData[] GetAllMessageBoardEntries(long objectId, EkEnumeration.MessageBoardObjectType objectType, PagingInfo paging, bool isModerated)
        {
            // api.UserId is passed as the user, so the listing is for the current user. ToArray
            // turns a null result into an empty array.
            return ToArray(messageBoardApi.GetAllMessageBoardEntries(objectId, objectType, paging, api.UserId, isModerated));
        }

        public MessageBoardData[] GetMessageReplies(long messageId, long userId, bool isModerated)
        {
            return ToArray(messageBoardApi.GetMessageReplies(messageId, userId, isModerated));
        }

        public MessageBoardData[] GetUnApprovedList(long objectId, EkEnumeration.MessageBoardObjectType objectType, PagingInfo paging, long userId)
        {
            return ToArray(messageBoardApi.GetUnApprovedList(objectId, objectType, paging, userId));
        }

        /// <summary>Adds a new entry, or changes the text of the one whose id the data carries.</summary>
        public MessageBoardData SaveMessage(MessageBoardData data, bool isModerated)
        {
            // An Id above 0 changes the text of that entry. Otherwise, for example with Id 0, a
            // new entry is added. Both paths pass api.UserId as the acting user.
            if (data.Id > 0)
            {
                return messageBoardApi.UpdateMessageText(data.Id, data.ObjectId, data.ObjectType, data.MessageText, isModerated, api.UserId);
            }
            return messageBoardApi.AddMessageBoardEntry(data.ObjectId, data.ObjectType, data.MessageText, isModerated, api.UserId);
        }

        public bool DeleteMessageBoardEntry(long messageId, long objectId, EkEnumeration.MessageBoardObjectType objectType, bool isModerated)
        {
            return messageBoardApi.DeleteMessageBoardEntry(messageId, objectId, objectType, isModerated, api.UserId);
        }

        public MessageBoardData ApproveMessageBoardEntry(long messageId, long objectId, EkEnumeration.MessageBoardObjectType objectType, bool isModerated)
        {
            return messageBoardApi.ApproveMessage(messageId, objectId, objectType, isModerated, api.UserId);
        }

        public void ApproveSelectedMessages(List<long> messageIds, long objectId, EkEnumeration.MessageBoardObjectType objectType, long userId)
        {
            // This overload approves only the listed ids. The one below approves every waiting
            // entry of the object.
            messageBoardApi.ApproveMessages(messageIds, objectId, objectType, userId);
        }

        public void ApproveAllSelectedMessages(long objectId, EkEnumeration.MessageBoardObjectType objectType, long userId)
        {
            messageBoardApi.ApproveMessages(objectId, objectType, userId);
        }

        public bool IsUserMessageBoardAdmin(long objectId, EkEnumeration.MessageBoardObjectType objectType, long userId)
        {
            return messageBoardApi.IsUserMessageBoardAdmin(objectId, objectType, userId);
        }

        public bool IsMsgBoardModerated(long objectId, EkEnumeration.MessageBoardObjectType objectType)
        {
            return messageBoardApi.IsModerated(objectId, objectType);
        }

        public bool IsSpamMessageBoard(long objectId, EkEnumeration.MessageBoardObjectType objectType, long userId, string messageText, EkEnumeration.MessageBoardSpamControlType spamControlType, int interval)
        {
            return messageBoardApi.IsSpam(objectId, objectType, userId, messageText, spamControlType, interval);
        }

        /// <summary>The file name of the site's first community template of the type ("user" or "group"), or "".</summary>
        public string GetWorkareaProfileTemplate(string type)
        {
            // Only "group", in any letter case, picks the group templates. Any other value, null
            // included, picks the user templates, so "Group" gives Group and "profile" gives User.
            EkEnumeration.TemplateType templateType = string.Equals(type, "group", StringComparison.OrdinalIgnoreCase) ? EkEnumeration.TemplateType.Group : EkEnumeration.TemplateType.User;
            TemplateData[] templates = contentapi.GetCommunityTemplate(templateType);
            // Only the first template is read. A null array, an empty array or a null file name
            // all give an empty string.
            return (templates != null && templates.Length > 0 && templates[0].FileName != null) ? templates[0].FileName : string.Empty;
        }

        private static MessageBoardData[] ToArray(IEnumerable<MessageBoardData> items)
        {
            // A null source becomes an empty array, so callers can loop without a null check.
            // Otherwise the items are copied into a list and then into an array.
            return items == null ? new MessageBoardData[0] : new List<MessageBoardData>(items).ToArray();
        }

        #endregion

        #region Community groups

        public CommunityGroupData[] GetAllCommunityGroups(EkEnumeration.CommunityGroupSortBy sortBy, EkEnumeration.SortOrder sortOrder, int pageIndex, int pageSize, ref int totalPages, ref int totalGroups, ref int totalInvited)
        {
            // A request object carries the sort and page in. After the call, its TotalPages and
            // RecordsAffected are read back as the totals the API filled in.
            CommunityGroupRequest request = new CommunityGroupRequest();
            request.SortBy = sortBy;
            request.SortOrder = sortOrder;
            request.CurrentPage = pageIndex;
            request.PageSize = pageSize;
            CommunityGroupData[] groups = communityGroupApi.GetAllCommunityGroups(request);
            totalPages = request.TotalPages;
            totalGroups = request.RecordsAffected;
            // All four group listings fill totalInvited the same way, through InvitedGroupTotal.
            totalInvited = InvitedGroupTotal();
            return groups;
        }

        public CommunityGroupData[] GetMostPopularCommunityGroups(int pageIndex, int pageSize, ref int totalPages, ref int totalGroups, ref int totalInvited)
        {
            // Paging totals come back through the ref arguments, which are handed straight to the
            // API.
            CommunityGroupData[] groups = communityGroupApi.GetMostPopularCommunityGroups(pageIndex, pageSize, ref totalPages, ref totalGroups);
            totalInvited = InvitedGroupTotal();
            return groups;
        }

        public CommunityGroupData[] GetCommunityGroupsForUser(long userId, int pageIndex, int pageSize, ref int totalPages, ref int totalGroups, ref int totalInvited)
        {
            CommunityGroupData[] groups = communityGroupApi.GetCommunityGroupsForUser(userId, pageIndex, pageSize, ref totalPages, ref totalGroups);
            totalInvited = InvitedGroupTotal();
            return groups;
        }

        public CommunityGroupData[] GetPendingCommunityGroupsForUser(long userId, int pageIndex, int pageSize, ref int totalPages, ref int totalGroups, ref int totalInvited)
        {
            CommunityGroupData[] groups = communityGroupApi.GetPendingCommunityGroupsForUser(userId, pageIndex, pageSize, ref totalPages, ref totalGroups);
            totalInvited = InvitedGroupTotal();
            return groups;
        }

        public CommunityGroupData[] GetInvitedCommunityGroupsForUser(long userId, int pageIndex, int pageSize, ref int totalPages, ref int totalGroups)
        {
            // PagingInfo is built with the page size and then given the current page. Its
            // TotalPages and TotalRecords are read back once the API has filled them.
            PagingInfo paging = new PagingInfo(pageSize);
            paging.CurrentPage = pageIndex;
            CommunityGroupData[] groups = communityGroupApi.GetInvitedCommunityGroups(userId, paging);
            totalPages = paging.TotalPages;
            totalGroups = paging.TotalRecords;
            return groups;
        }

        private int InvitedGroupTotal()
        {
            // When UserID() is 0 or less there is no signed-in user, so this answers 0 without
            // calling the group API.
            return UserID() > 0 ? communityGroupApi.GetInvitedCommunityGroupTotal(UserID()) : 0;
        }

        public DirectoryAdvancedGroupData GetCommunityGroupDirectory(long directoryId, bool withItems, string searchText, string sortBy, int pageIndex, int pageSize, ref int totalPages, ref int totalGroups)
        {
            return communityGroupApi.GetCommunityGroupDirectory(directoryId, withItems, searchText, sortBy, pageIndex, pageSize, ref totalPages, ref totalGroups);
        }

        public DirectoryUserData[] GetCommunityGroupUsers(long groupId, int pageIndex, int pageSize, ref int totalPages, ref int totalUsers, ref int totalPending)
        {
            return communityGroupApi.GetCommunityGroupUsers(groupId, pageIndex, pageSize, ref totalPages, ref totalUsers, ref totalPending);
        }

        /// <summary>The group's members, with its administrators handed back apart.</summary>
        public DirectoryUserData[] GetCommunityGroupUsers(long groupId, int pageIndex, int pageSize, ref int totalPages, ref int totalUsers, ref int totalPending, ref List<UserData> groupAdmins)
        {
            // Administrators are found by checking the members of the requested page one at a
            // time. Administrators who appear only on other pages are therefore left out, and each
            // member costs one admin check plus a user load when the check is true.
            DirectoryUserData[] members = GetCommunityGroupUsers(groupId, pageIndex, pageSize, ref totalPages, ref totalUsers, ref totalPending);
            groupAdmins = new List<UserData>();
            UserAPI users = new UserAPI();
            if (members != null)
            {
                foreach (DirectoryUserData member in members)
                {
                    if (communityGroupApi.IsCommunityGroupAdmin(member.Id, groupId))
                    {
                        groupAdmins.Add(users.GetUserById(member.Id));
                    }
                }
            }
            return members;
        }

        public DirectoryUserData[] GetPendingCommunityGroupUsers(long groupId, int pageIndex, int pageSize, ref int totalPages, ref int totalUsers)
        {
            return communityGroupApi.GetPendingCommunityGroupUsers(groupId, pageIndex, pageSize, ref totalPages, ref totalUsers);
        }

        public DirectoryUserData[] GetInvitedUsersForCommunityGroup(long groupId, int pageIndex, int pageSize, ref int totalPages, ref int totalUsers)
        {
            return communityGroupApi.GetInvitedUsers(groupId, pageIndex, pageSize, ref totalPages, ref totalUsers);
        }

        /// <summary>The users the given user has invited as friends.</summary>
        public DirectoryUserData[] GetSentInvitesForUser(long userId, int pageIndex, int pageSize, ref int totalUsers, ref int totalRows, ref int totalPages)
        {
            // The friends API also counts pending users, but that count is dropped here. totalRows
            // is set to the same number as totalUsers.
            int totalPending = 0;
            DirectoryUserData[] users = friendsApi.GetInvitedUsers(userId, pageIndex, pageSize, ref totalPages, ref totalUsers, ref totalPending);
            totalRows = totalUsers;
            return users;
        }

        public string GetGroupString(long groupId, string uniqueId, string showMode, string urlPath, NameValueCollection urlParams, ref CustomAttributeList customParams)
        {
            return communityGroupApi.GetGroupString(groupId, uniqueId, showMode, urlPath, urlParams, ref customParams);
        }

        /// <summary>The current user's standing in the group.</summary>
        public EkEnumeration.GroupMemberStatus GetGroupMemberStatus(long groupId)
        {
            return communityGroupApi.GetGroupMemberStatus(groupId, UserID());
        }

        /// <summary>Administrators and members of the group-creating role may create groups.</summary>
        public bool CanCreateGroups(long userId)
        {
            // A userId of 0 or less answers false before any check. api.IsAdmin() takes no user,
            // so it asks about api's own user, not about userId.
            return userId > 0 && (api.IsAdmin() || api.IsARoleMember((long)EkEnumeration.CmsRoleIds.CommunityGroupCreate, userId, false));
        }

        /// <summary>Administrators, the community group administrators' role and the group's own administrators.</summary>
        public bool CanAdminGroup(long userId, long groupId)
        {
            // The checks run in this order and stop at the first true one: site administrator, the
            // community group administrators' role, then administrator of this group.
            return userId > 0 && (api.IsAdmin()
                || api.IsARoleMember((long)EkEnumeration.CmsRoleIds.CommunityGroupAdmin, userId, false)
                || communityGroupApi.IsCommunityGroupAdmin(userId, groupId));
        }

        /// <summary>
        /// A community group action for the current user: any signed-in user may join a group;
        /// editing needs the group's administration (<see cref="CanAdminGroup"/>).
        /// </summary>
        public bool IsAllowed(long objectId, int languageId, EkEnumeration.CommunityGroupActions action, EkEnumeration.CommunityGroupType type)
        {
            // languageId and type are not read here. Join needs only a signed-in user, and every
            // other action is decided by CanAdminGroup with objectId as the group.
            switch (action)
            {
                case EkEnumeration.CommunityGroupActions.Join:
                    return UserID() > 0;
                default:
                    return CanAdminGroup(UserID(), objectId);
            }
        }

        /// <summary>
        /// Carries out a control's action on the items of a personal list: itemList holds their
        /// ids, comma separated; objectId is the group the action is on where it names one.
        /// </summary>
        public void RemovePersonalFolderItems(long userId, long objectId, string clientId, string itemList, string action)
        {
            // The friends and favourites handler gets the action first. When it answers true, the
            // group actions below are skipped.
            if (RemoveFriendsAndFavoritesItems(userId, clientId, itemList, action))
            {
                return;
            }
            // Ids that cannot be parsed, or that are 0 or less, are dropped by ParseIds. An action
            // that matches no case does nothing for any id.
            foreach (long id in ParseIds(itemList))
            {
                switch (action)
                {
                    // In the invite actions, the first argument is the user and id is the group,
                    // so "acceptinv" with "12,15" accepts the invites of groups 12 and 15.
                    case "acceptinv":
                        communityGroupApi.AcceptGroupInvite(userId, id);
                        break;
                    case "declineinv":
                        communityGroupApi.DeclineGroupInvite(userId, id);
                        break;
                    // Here the group (id) comes first and the user second, the reverse of the
                    // invite calls above.
                    case "pendinggroup":
                        communityGroupApi.CancelJoinRequestForCommunityGroup(id, userId);
                        break;
                    case "groups":
                        communityGroupApi.RemoveUserFromCommunityGroup(id, userId);
                        break;
                    // In these group-admin actions, id is a user and objectId is the group, so
                    // DeclineGroupInvite gets the user first, the same order as "declineinv".
                    case "cancelgroupinvites":
                        communityGroupApi.DeclineGroupInvite(id, objectId);
                        break;
                    case "removegrouprequests":
                        communityGroupApi.DeletePendingGroupUser(id, objectId);
                        break;
                    case "approvegrouprequests":
                        communityGroupApi.ApprovePendingGroupUser(id, objectId);
                        break;
                    // The group (objectId) comes first and the member (id) second, the same order
                    // RemoveUserFromCommunityGroup gets in "groups".
                    case "removegroupmembers":
                        communityGroupApi.RemoveUserFromCommunityGroup(objectId, id);
                        break;
                }
            }
        }

        /// <summary>
        /// Each comma-separated piece is trimmed and kept only if it is a positive long, and
        /// duplicates stay. For example, "12, x,0,-3, 7" gives [12, 7], and null or an empty string
        /// gives an empty list.
        /// </summary>
        private static List<long> ParseIds(string itemList)
        {
            List<long> ids = new List<long>();
            if (!string.IsNullOrEmpty(itemList))
            {
                foreach (string item in itemList.Split(','))
                {
                    long id;
                    if (long.TryParse(item.Trim(), out id) && id > 0)
                    {
                        ids.Add(id);
                    }
                }
            }
            return ids;
        }

        #endregion

        #region Community documents

        public int ContentLanguage()
        {
            // The language is read from api, not from contentapi.
            return api.ContentLanguage;
        }

        /// <summary>
        /// These three overloads differ only in the request type. The request goes by ref, so any
        /// change the API makes to it reaches the caller.
        /// </summary>
        public TaxonomyData LoadTaxonomy(ref TaxonomyRequest request)
        {
            return contentapi.LoadTaxonomy(ref request);
        }

        public TaxonomyData LoadTaxonomy(ref WorkSpaceGroupRequest request)
        {
            return contentapi.LoadTaxonomy(ref request);
        }

        public TaxonomyData LoadTaxonomy(ref WorkSpaceUserRequest request)
        {
            return contentapi.LoadTaxonomy(ref request);
        }

        public long GetTaxonomyIdByPath(string path, int type)
        {
            // The int is cast to the taxonomy item type as it is, with no range check.
            return contentapi.GetTaxonomyIdByPath(path, (EkEnumeration.TaxonomyItemType)type);
        }

        #endregion
    }
}
