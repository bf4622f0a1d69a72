/*
 * Manages community groups: creating, updating and deleting them, tracking their admins and
 * members, and handling invitations and join requests. Group data is stored through a GroupDal
 * that is created on first use. Forums, taxonomy lookups and membership changes go through
 * EkContent and EkUser helpers, also created on first use, and all of these share the instance's
 * RequestInformation. Methods that change data first check the current user's rights: site admin,
 * the community admin role, the group-create role or being a listed group admin. When the check
 * fails they throw a CmsException with a localized message. Registered CommunityGroup strategies
 * are notified on add, update and delete, and the ICommunityGroupManager members wrap the older
 * methods in start and end logging.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data.Common;
using System.Data.Odbc;
using System.Linq;
using System.Web;

using Jallavik.Cms;
using Jallavik.Cms.Activity;
using Jallavik.Cms.BusinessObjects.User;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Community.Data;
using Jallavik.Cms.Content;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.ToDo;
using Jallavik.Cms.User;

namespace Jallavik.Cms.Community
{
    /// <summary>
    /// Each helper an instance caches is built from its RequestInformation, so an instance is meant
    /// to serve the request it was built for.
    /// </summary>
    public class CommunityGroup : CmsBusinessObject, ICommunityGroup, ICommunityGroupManager
    {
        /// <summary>
        /// Backing field for the GroupDal property; the property's setter can replace it with
        /// another data layer before any call uses it.
        /// </summary>
        private GroupDal GroupDalInstance;
        /// <summary>
        /// Created on first read of GetEkContentInstance and reused after that; it holds the
        /// RequestInformation that was current at that moment.
        /// </summary>
        private EkContent _EkContent;
        /// <summary>
        /// Created on first read of GetEkUserInstance and reused in the same way as the content
        /// helper.
        /// </summary>
        private EkUser _EkUser;
        /// <summary>
        /// Created by GetMessage on its first call and reused for every later message lookup.
        /// </summary>
        private EkMessageHelper _ekmsghlp;

        /// <summary>
        /// Takes request information from the ObjectFactory provider. A ContentLanguage of -1
        /// counts as unset and is replaced with the default content language, so later content
        /// calls always get a concrete language.
        /// </summary>
        public CommunityGroup()
        {
            this.RequestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            if (this.RequestInformation.ContentLanguage == -1)
            {
                this.RequestInformation.ContentLanguage = this.RequestInformation.DefaultContentLanguage;
            }
        }

        /// <summary>
        /// Takes the caller's request information and applies the same rule that replaces a -1
        /// language with the default.
        /// </summary>
        public CommunityGroup(EkRequestInformation requestInformation)
        {
            this.RequestInformation = requestInformation;
            if (this.RequestInformation.ContentLanguage == -1)
            {
                this.RequestInformation.ContentLanguage = this.RequestInformation.DefaultContentLanguage;
            }
        }

        /// <summary>
        /// Creates the data layer from RequestInformation on first read and returns the same
        /// instance after that. It throws InvalidOperationException if RequestInformation is null,
        /// so every method that reaches GroupDal needs it set.
        /// </summary>
        protected GroupDal GroupDal
        {
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the Group methods can be fully used.");
                }
                if (this.GroupDalInstance == null)
                {
                    this.GroupDalInstance = new GroupDal(this.RequestInformation);
                }
                return this.GroupDalInstance;
            }
            set
            {
                this.GroupDalInstance = value;
            }
        }

        /// <summary>
        /// Turns a message key into localized text; every permission error in this class gets its
        /// text from here.
        /// </summary>
        private string GetMessage(string str)
        {
            if (_ekmsghlp == null)
            {
                _ekmsghlp = new EkMessageHelper(this.RequestInformation);
            }
            return (_ekmsghlp.GetMessage(str));
        }

        /// <summary>
        /// Returns one shared EkContent for this instance and creates it on first access.
        /// </summary>
        private EkContent GetEkContentInstance
        {
            get
            {
                if (_EkContent == null)
                {
                    _EkContent = new EkContent(this.RequestInformation);
                }
                return (_EkContent);
            }
        }

        /// <summary>
        /// Returns one shared EkUser for this instance and creates it on first access.
        /// </summary>
        private EkUser GetEkUserInstance
        {
            get
            {
                if (_EkUser == null)
                {
                    _EkUser = new EkUser(this.RequestInformation);
                }
                return (_EkUser);
            }
        }

        public long CreateGroup(CommunityGroupData group)
        {
            long communityGroupId = 0;
            List<long> lstCommunityAdmins = new List<long>();

            if (string.IsNullOrEmpty(group.Name))
            {
                // The error goes through EkException.ThrowException, and the method returns 0 if
                // that call comes back.
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorCreating));
                return 0;
            }
            else
            {
                // Only site admins and members of the CommunityGroupCreate or CommunityAdmin roles
                // pass this check.
                if (this.IsAllowedToAdd())
                {
                    communityGroupId = GroupDal.CreateGroup(group);
                    // The id is written back onto the caller's object before the strategies run,
                    // so OnGroupAdd builds its event args with the new id and not 0.
                    group.Id = communityGroupId;

                    this.OnGroupAdd(group, null);

                    // An explicit Admins list wins over the single Admin property. For example,
                    // Admins {3, 5} with current user 7 becomes [3, 5, 7], while an empty Admins
                    // list, Admin.Id 0 and current user 7 becomes [7].
                    if (group.Admins.Count > 0)
                    {
                        foreach (UserData ud in group.Admins)
                        {
                            lstCommunityAdmins.Add(ud.Id);
                        }
                    }
                    else
                    {
                        lstCommunityAdmins.Add(group.Admin.Id > 0 ? group.Admin.Id : this.RequestInformation.UserId);
                    }

                    // The creating user is always added as an admin, so they keep rights to update
                    // or delete the group they just made.
                    if (!lstCommunityAdmins.Contains(this.RequestInformation.UserId))
                    {
                        lstCommunityAdmins.Add(this.RequestInformation.UserId);
                    }
                    AssignCommunityGroupAdmins(communityGroupId, lstCommunityAdmins);
                    // The three feature flags are independent; each one only creates its resource
                    // once the group id exists.
                    if (group.EnableDiscussionBoard)
                    {
                        CreateCommunityGroupForum(EkEnumeration.WorkSpace.ccCommunity, group.Id);
                    }
                    if (group.EnableTodoList)
                    {
                        CreateCommunityGroupTodoList(group.Name, EkEnumeration.CMSObjectTypes.UserGroup, group.Id);
                    }
                    if (group.EnableCalendar)
                    {
                        WebCalendarData calendarData = new WebCalendarData();
                        // GetCalendarId finds the calendar by this exact name, so the two must
                        // match or DeleteGroup will not find the calendar to remove.
                        calendarData.Name = "ekCalendar";
                        calendarData.Description = "";
                        ObjectFactory.GetWebCalendar().Add(calendarData, EkEnumeration.WorkSpace.ccCommunity, group.Id);
                    }
                }
                else
                {
                    throw new Jallavik.Cms.Common.CmsException(GetMessage("com: no permissions to add community group"));
                }
            }
            return (communityGroupId);
        }

        /// <summary>
        /// Create Community TodoList
        /// </summary>
        /// <param name="name"></param>
        /// <param name="objType"></param>
        /// <param name="id"></param>
        public void CreateCommunityGroupTodoList(string name, EkEnumeration.CMSObjectTypes objType, long id)
        {
            TodoList todoList = new TodoList();
            TodoListData todoListData = this.GetGroupTodoList(id);

            if (todoListData == null)
            {
                // The new list is keyed by the CommunityGroup object type and the id, the same
                // pair GetGroupTodoList filters on, so a later call finds it.
                todoListData = new TodoListData()
                {
                    Name = name,
                    ObjectType = EkEnumeration.CMSObjectTypes.CommunityGroup,
                    ObjectId = id
                };
               
                todoList.Add(todoListData);
            }
        }

        /// <summary>
        /// Retrieves Community Group Todo List
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        protected TodoListData GetGroupTodoList(long id)
        {
            TodoList todoList = new TodoList();
            var criteria = new TodoListCriteria();

            criteria.AddFilter(TodoListProperty.ObjectType, CriteriaFilterOperator.EqualTo, EkEnumeration.CMSObjectTypes.CommunityGroup);
            criteria.AddFilter(TodoListProperty.ObjectId, CriteriaFilterOperator.EqualTo, id);

            List<TodoListData> todoLists = todoList.GetList(criteria);

            if (todoLists.Count > 0)
            {
                return todoLists[0];
            }

            return null;
        }

        /// <summary>
        /// Passes the whole id list to the data layer in one call; CreateGroup uses this to store
        /// the admins it collected.
        /// </summary>
        public void AssignCommunityGroupAdmins(long communityGroupId, List<long> userIds)
        {
                GroupDal.AssignCommunityGroupAdmins(communityGroupId, userIds);
        }


        /// <summary>
        /// Creates a discussion board and one forum for a community group. It does nothing for any
        /// workspace other than ccCommunity.
        /// </summary>
        public void CreateCommunityGroupForum(EkEnumeration.WorkSpace ownerType, long ownerId)
        {

            if (ownerType != Jallavik.Cms.Common.EkEnumeration.WorkSpace.ccCommunity)
                return;

            EkContent objContent = GetEkContentInstance;

            string detailsTemplate = string.Empty;
            // The board gets exactly one category, so AddForum below can rely on index 0.
            string[] Categories = { "Discussion Group subject" };


            TaxonomyRequest oRequest = new TaxonomyRequest();
            oRequest.IncludeItems = false;
            oRequest.PageSize = 10;
            // The group's taxonomy node is found by the path of a backslash plus the id, so group
            // 42 is looked up as "\42" in the current taxonomy language.
            oRequest.TaxonomyId = objContent.GetTaxonomyIdByPath("\\" + ownerId, (Int32)Jallavik.Cms.Common.TaxonomyLanguage.Current);
            oRequest.TaxonomyType = EkEnumeration.TaxonomyType.Content;

            TaxonomyData oTagItem = objContent.ReadTaxonomy(ref oRequest);
            List<TemplateData> temp_list = new List<TemplateData>();
            temp_list.AddRange(objContent.GetCommunityTemplate(EkEnumeration.TemplateType.CommunityForum));

            // Uses the file name of the first community forum template whose subtype is Topic as
            // the details template. If no such template exists, the template name stays empty.
            TemplateData temp_topic = temp_list.Find(delegate(TemplateData t) { return t.SubType == EkEnumeration.TemplateSubType.Topic; });

            if (temp_topic != null)
            {
                detailsTemplate = temp_topic.FileName;
            }



            // Create a new board.
            long BoardID = objContent.AddBoard(oTagItem.FolderId, "Discussion Group Board", "", true, "WorkArea/threadeddisc/themes/cool.css", Categories, "", true, detailsTemplate);

            // Get the Category ID from the new Board:
            DiscussionCategory[] objCategory = objContent.GetBoardbyID(BoardID.ToString()).Categories;

            // Add the new forum:
            objContent.AddForum(BoardID, "Discussion Group Forum", "", false, false, 0x1, objCategory[0].CategoryID, true);


           
        }

        /// <summary>
        /// Finds the group's discussion board by reading the taxonomy node at "\" plus the id, then
        /// scanning that node folder's child folders. It returns the id of the first folder of type
        /// DiscussionBoard. It returns -1 for non-community workspaces, a missing node, a folder id
        /// of 0 or less, no child folders, or no board among them.
        /// </summary>
        public long DoesCommunityGroupForumExists(EkEnumeration.WorkSpace ownerType, long ownerId)
        {
            if (ownerType != Jallavik.Cms.Common.EkEnumeration.WorkSpace.ccCommunity)
                return -1;

            EkContent content;
            TaxonomyRequest taxonomyRequest;
            TaxonomyData folderIds;
            Int64 taxonomyFolderId;
            FolderData[] folders;


            content = GetEkContentInstance;

            taxonomyRequest = new TaxonomyRequest();
            taxonomyRequest.IncludeItems = false;
            taxonomyRequest.PageSize = 10;
            taxonomyRequest.TaxonomyId = content.GetTaxonomyIdByPath("\\" + ownerId, (Int32)TaxonomyLanguage.Current);
            taxonomyRequest.TaxonomyType = EkEnumeration.TaxonomyType.Content;
            
            folderIds = content.ReadTaxonomy(ref taxonomyRequest);

            if (folderIds != null)
            {
                taxonomyFolderId = folderIds.FolderId;

                if (taxonomyFolderId > 0)
                {
                    // Child folders are requested sorted by name, so when there is more than one
                    // board folder the first by name is returned.
                    folders = content.GetChildFolders(taxonomyFolderId, false, EkEnumeration.FolderOrderBy.Name);

                    if (folders == null)
                    {
                        return -1;
                    }
                    else
                    {
                        foreach (FolderData folder in folders)
                        {
                            if (folder.FolderType == (int)Jallavik.Cms.Common.EkEnumeration.FolderType.DiscussionBoard)
                            {
                                return folder.Id;
                            }
                        }
                    }
                }

            }

            return -1;

        }

        /// <summary>
        /// Updates a group
        /// </summary>
        /// <param name="group">The group to update</param>
        /// <exception cref="Jallavik.Cms.Common.CmsException">thrown when the current user doesn't have permission to update the group.</exception>
        public void UpdateGroup(CommunityGroupData group)
        {
            if (this.IsUserCommunityAdminRoleOrGroupAdmin(group.Id))
            {
                GroupDal.SaveGroup(group);
                this.OnGroupUpdate(group, null);
            }
            else
            {
                throw new Jallavik.Cms.Common.CmsException(GetMessage("com: no permissions to update group"));
            }
        }

        /// <summary>
        /// Links an object of the given type to the group through the data layer. No permission
        /// check is done here.
        /// </summary>
        public void AddGroupObject(long groupId, long objectId, int objectType)
        {
            GroupDal.AddGroupObject(groupId, objectId, objectType);
        }

        /// <summary>
        /// Gets the folder id(directory id) for a community groupId
        /// </summary>
        /// <param name="groupId">Group ID</param>
        /// <returns>Folder Id</returns> 
        public long GetFolderIdForCommunityGroup(long groupId)
        {
            // Returns whatever the data layer reports as the group's folder id.
            return GroupDal.GetFolderIdForCommunityGroup(groupId);
        }

        public void RemoveCommunityGroupAdmins(long communityGroupId, List<long> userIds)
        {
            // Removes the given ids from the group's admin list in one data-layer call. No
            // permission check is done here.
            GroupDal.RemoveCommunityGroupAdmins(communityGroupId, userIds);
        }

        /// <summary>
        /// Removes a member. The caller must be a group admin, site admin or community admin. A
        /// user whose status in the group is Admin cannot be removed this way.
        /// </summary>
        public void RemoveUserFromCommunityGroup(long communityGroupId, long userId)
        {
            try
            {

                if (IsUserCommunityAdminRoleOrGroupAdmin(communityGroupId))
                {
                    if (this.GetGroupMemberStatus(communityGroupId, userId) == EkEnumeration.GroupMemberStatus.Admin)
                    {
                        EkException.ThrowException(new Exception("Cannot remove this user, because this " +
                            "is the admin for this group."));
                    }
                    else
                    {

                        GetEkUserInstance.RemoveUserFromCommunityGroup(userId, communityGroupId);
                    }
                }

                else
                {
                    throw new Jallavik.Cms.Common.CmsException(GetMessage("com: no permissions to remove user from group"));
                }
            }
            catch (Exception ex)
            {
                // Any exception raised above, including the permission CmsException, is handed to
                // EkException.ThrowException.
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Delete group
        /// </summary>
        /// <param name="groupId"></param>
        public void DeleteGroup(long groupId)
        {
            if (this.IsUserCommunityAdminRoleOrGroupAdmin(groupId))
            {
                // The board and calendar ids are looked up first, while the group's taxonomy and
                // folder records can still be read, and the group row itself is removed last.
                long forumId = DoesCommunityGroupForumExists(EkEnumeration.WorkSpace.ccCommunity, groupId);

                // First delete the forum.
                if (forumId != -1)
                {
                    // The id passed here is the DiscussionBoard folder id found by
                    // DoesCommunityGroupForumExists.
                    GetEkContentInstance.DeleteBoard(forumId);
                }

                // An id of 0 or less means no calendar was found, so the delete is skipped.
                long calendarId = GetCalendarId(groupId);
                if(calendarId > 0)
                {
                	// Delete community calendar.
                    ObjectFactory.GetWebCalendar(this.RequestInformation).Delete(calendarId);
                }

                // Delete action requests
                GroupJoinRequest.DeleteActionRequestsForObject(groupId, this.RequestInformation);
                // Clears both join requests and invitations that point at this group.
                ActionRequest.DeleteActionRequestsForObject(groupId, ActionRequestType.GroupInvitation, this.RequestInformation);

                // Strategies hear about the delete before GroupDal.DeleteGroup runs.
                this.OnGroupDelete(groupId, null);

                GroupDal.DeleteGroup(groupId);
            }
            else
            {
                throw new Jallavik.Cms.Common.CmsException(GetMessage("com: no permissions to delete group"));
            }
        }

        /// <summary>
        /// List of community admins.
        /// </summary>
        /// <param name="communityGroupId"></param>
        /// <returns></returns>
        public List<UserData> GetAdminList(long communityGroupId)
        {
            return GroupDal.GetAllCommunityGroupAdmins(communityGroupId);
        }

        public List<UserData> GetAllCommunityGroupAdmins(long communityGroupId)
        {
            return (GroupDal.GetAllCommunityGroupAdmins(communityGroupId));
        }

        public List<CommunityGroupData> GetList(CommunityGroupCriteria criteria)
        {
            return GroupDal.GetList(criteria);
        }

        public List<CommunityGroupData> GetList(UserToCommunityGroupCriteria criteria)
        {
            return GroupDal.GetList(criteria);
        }

        /// <summary>
        /// The explicit interface versions take the criteria by ref only to match the interface,
        /// and they pass it on to the public GetList overloads.
        /// </summary>
        List<CommunityGroupData> ICommunityGroupManager.GetListRef(ref UserToCommunityGroupCriteria criteria)
        {
            return GetList(criteria);
        }

        List<CommunityGroupData> ICommunityGroupManager.GetListRef(ref CommunityGroupCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// The generic criteria overload is reachable only through an ICommunityGroup reference.
        /// </summary>
        List<CommunityGroupData> ICommunityGroup.GetList(Jallavik.Cms.Common.Criteria<CommunityGroupProperty> criteria)
        {
            return GroupDal.GetList(criteria);
        }

        public CommunityGroupData GetGroup(long groupId)
        {
            return (GroupDal.GetGroup(groupId));
        }

        /// <summary>
        /// Parses a comma-separated id list and runs one In query. Pieces that fail long.TryParse
        /// are skipped, so "5, x,7" gives ids 5 and 7. A null string throws on Split.
        /// </summary>
        public List<CommunityGroupData> GetGroups(string groupIdList)
        {
            List<long> groupIds = new List<long>();

            foreach (string groupIdString in groupIdList.Split(new[] { ',' }))
            {
                long i;
                if (long.TryParse(groupIdString, out i))
                {
                    groupIds.Add(i);
                }
            }

            CommunityGroupCriteria criteria = new CommunityGroupCriteria();

            // If no piece parses, the In filter gets an empty list and the data layer decides the
            // result.
            criteria.AddFilter(CommunityGroupProperty.Id, CriteriaFilterOperator.In, groupIds);
            return GetList(criteria);
        }

        /// <summary>
        /// The paged getters below pass their request objects by ref, so the data layer can write
        /// values such as record counts back into them.
        /// </summary>
        public List<CommunityGroupData> GetAllGroups(ref CommunityGroupRequest request)
        {
            return (GroupDal.GetAllGroups(ref request));
        }

        public List<CommunityGroupData> GetPopularGroups(ref PageRequestData request)
        {
            return (GroupDal.GetPopularGroups(ref request));
        }

        public List<CommunityGroupData> GetAllAssignedGroup(ref CommunityGroupObjectRequest request)
        {
            return (GroupDal.GetAllAssignedGroup(ref request));
        }

        public List<CommunityGroupData> GetAllUnassignedGroup(ref CommunityGroupObjectRequest request)
        {
            return (GroupDal.GetAllUnassignedGroup(ref request));
        }

        public List<CommunityGroupData> GetAllDirectoryGroup(ref DirectoryRequest request)
        {
            return (GroupDal.GetAllDirectoryGroup(ref request));
        }

        public List<DirectoryUserData> GetAllGroupUsers(ref CommunityGroupObjectRequest request)
        {
            return (GroupDal.GetAllGroupUsers(ref request));
        }

        public List<DirectoryUserData> GetAllNonGroupUsers(ref CommunityGroupObjectRequest request)
        {
            return (GroupDal.GetAllNonGroupUsers(ref request));
        }

        public DirectoryAdvancedGroupData LoadDirectory(ref DirectoryGroupRequest request)
        {
            return GroupDal.LoadDirectory(ref request);
        }

        public DirectoryUserData GetGroupAdmin(long groupId)
        {
            return (GroupDal.GetGroupAdmin(groupId));
        }

        public bool IsGroupUser(long groupId, long userId)
        {
            return (GroupDal.IsGroupUser(groupId, userId));
        }

        public bool IsGroupAdmin(long groupId, long userId)
        {
            return GroupDal.IsGroupAdmin(groupId, userId);
        }

        /// <summary>
        /// This information about a user–specific to a particular group.  This is returned using the GroupMemberStatus
        /// enumerator (Pending, Member, Administrator, Invited, or None).
        /// </summary>
        /// <returns></returns>
        public EkEnumeration.GroupMemberStatus GetGroupMemberStatus(long groupId, long userId)
        {
            return (GroupDal.GetGroupMemberStatus(groupId, userId));
        }

        public long GetCommunityGroupBlog(long groupId)
        {
            return GroupDal.GetCommunityGroupBlog(groupId);
        }

        public long GetCommunityGroupBoard(long groupId)
        {
            return GroupDal.GetCommunityGroupBoard(groupId);
        }

        public bool CanViewGroup(long groupId, long userId)
        {
            return GroupDal.CanViewGroup(groupId, userId);
        }

        /// <summary>
        /// Returns the community group associated with a community admin role
        /// </summary>
        /// <param name="communityGroupId">The group id</param>
        /// <returns>Group id associated with the role, or 0 if there is none.</returns>
        public long GetCommunityAdminGroupId(long communityGroupId)
        {
            // Returns the data layer's answer unchanged.
            return GroupDal.GetCommunityAdminGroupId(communityGroupId);
        }

        /// <summary>
        /// Maps an activity to the group it belongs to. For forum and blog activities the group is
        /// the activity's ScopeObjectId. For join requests sent or approved it is the ObjectId.
        /// Every other activity type gives 0. For example, a BlogEntryCreated activity with scope
        /// 12 maps to group 12.
        /// </summary>
        public long GetGroupIdForActivity(ActivityData activityData)
        {
            long groupId = 0;

            switch ((EkEnumeration.ActivityType)activityData.ActivityTypeId)
            {
                // Forum
                case EkEnumeration.ActivityType.ForumReplyCreated:
                case EkEnumeration.ActivityType.ForumReplyEdited:
                case EkEnumeration.ActivityType.ForumReplyDeleted:
                case EkEnumeration.ActivityType.ForumThreadCreated:
                case EkEnumeration.ActivityType.ForumThreadEdited:
                case EkEnumeration.ActivityType.ForumThreadDeleted:
                // Blog
                case EkEnumeration.ActivityType.BlogEntryCreated:
                case EkEnumeration.ActivityType.BlogEntryEdited:
                case EkEnumeration.ActivityType.BlogEntryDeleted:
                case EkEnumeration.ActivityType.BlogCommentAdded:
                case EkEnumeration.ActivityType.BlogCommentDeleted:
                    groupId = activityData.ScopeObjectId;
                    break;
                case EkEnumeration.ActivityType.GroupJoinRequestApproved:
                case EkEnumeration.ActivityType.GroupJoinRequestSent:
                    groupId = activityData.ObjectId;
                    break;
            }
            return groupId;
        }

        /// <summary>
        /// Fetches the strategies registered under "CommunityGroup" from ObjectFactory each time it
        /// is read.
        /// </summary>
        protected List<CommunityGroupStrategy> StrategyList
        {
            get
            {
                return (ObjectFactory.GetStrategyList<CommunityGroupStrategy>("CommunityGroup"));
            }
        }

        /// <summary>
        /// Calls "OnDelete" on all registered strategies.
        /// </summary>
        protected void OnGroupDelete(long groupId, DbTransaction transaction)
        {
            foreach (var strategy in this.StrategyList)
            {
                // Each strategy gets its own event args. Every caller in this class passes a null
                // transaction.
                CmsEventArgs args = new CmsEventArgs(groupId, this.RequestInformation, transaction);
                strategy.OnDelete(groupId, args);
            }
        }

        /// <summary>
        /// Calls "OnAdd" on all registered strategies.
        /// </summary>
        protected void OnGroupAdd(CommunityGroupData groupData, DbTransaction transaction)
        {
            foreach (var strategy in this.StrategyList)
            {
                // Uses groupData.Id, which CreateGroup fills in before calling here.
                CmsEventArgs args = new CmsEventArgs(groupData.Id, this.RequestInformation, transaction);
                strategy.OnAdd(groupData, args);
            }
        }

        /// <summary>
        /// Calls "OnUpdate" on all registered strategies.
        /// </summary>
        protected void OnGroupUpdate(CommunityGroupData groupData, DbTransaction transaction)
        {
            foreach (CommunityGroupStrategy strategy in this.StrategyList)
            {
                // Update notifications carry the group's existing id.
                CmsEventArgs args = new CmsEventArgs(groupData.Id, this.RequestInformation, transaction);
                strategy.OnUpdate(groupData, args);
            }
        }

        #region ICommunityGroupManager
        /// <summary>
        /// Adds a community group
        /// </summary>
        /// <param name="communityGroupData">the community group to add</param>
        /// <returns>The Added Object</returns>
        /// <exception cref="Jallavik.Cms.Common.CmsException">thrown when the communityGroupData is not valide.</exception>
        public CommunityGroupData Add(CommunityGroupData communityGroupData)
        {
            Log.WriteStartMethod();

            // Validation runs before CreateGroup, so invalid email settings or a nonexistent
            // CreatedUser stop the add before any permission check or write.
            this.Validate(communityGroupData);

            try
            {
                this.CreateGroup(communityGroupData);
                return (communityGroupData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates a community group
        /// </summary>
        /// <param name="communityGroupData">the community group to update</param>
        /// <returns>The Updated Object</returns>
        /// <exception cref="Jallavik.Cms.Common.CmsException">thrown when the communityGroupData is not valide.</exception>
        public CommunityGroupData Update(CommunityGroupData communityGroupData)
        {
            Log.WriteStartMethod();

            // Runs the same checks as Add before the admin-only UpdateGroup.
            this.Validate(communityGroupData);

            try
            {
                this.UpdateGroup(communityGroupData);
                return (communityGroupData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Validates that the CommunityGroupData instance contains valide data.
        /// </summary>
        /// <param name="communityGroupData"></param>
        /// <exception cref="Jallavik.Cms.Common.CmsException">Thrown when something is not valid</exception>
        private void Validate(CommunityGroupData communityGroupData)
        {
            if (communityGroupData.EnableGroupEmail == true)
            {
                if (
                           communityGroupData.EmailAddress.IsValueNullOrEmpty()
                        || communityGroupData.EmailPassword.IsValueNullOrEmpty()
                        || communityGroupData.EmailAccountName.IsValueNullOrEmpty()
                    )
                {
                    throw new CmsException(this.GetMessage("Community ValidateGroupEmail"));
                }
            }

            if (communityGroupData.CreatedUser > 0 && this.User.GetUserDataById(communityGroupData.CreatedUser) == null)
            {
                throw new CmsException(this.GetMessage("Community CreatedUser is not a Valid User"));
            }
        }

        /// <summary>
        /// Logged wrapper around DeleteGroup, so the same admin check applies.
        /// </summary>
        public void Delete(long id)
        {
            Log.WriteStartMethod();

            try
            {
                DeleteGroup(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Logged wrapper that returns GetGroup's result unchanged.
        /// </summary>
        public CommunityGroupData GetItem(long id)
        {
            Log.WriteStartMethod();

            try
            {
                return GetGroup(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Lists the group's members a page at a time. Without pagingInfo the request keeps its
        /// default page settings. With it, the total record count the data layer writes into the
        /// request is copied back into pagingInfo.TotalRecords.
        /// </summary>
        public List<DirectoryUserData> GetUserList(long communityGroupId, PagingInfo pagingInfo = null)
        {
            Log.WriteStartMethod();

            try
            {
                CommunityGroupObjectRequest request = new CommunityGroupObjectRequest() { GroupId = communityGroupId };
                if (pagingInfo != null)
                {
                    request.PageSize = pagingInfo.RecordsPerPage;
                    request.CurrentPage = pagingInfo.CurrentPage;
                }

                var array = this.GetAllGroupUsers(ref request);

                if (pagingInfo != null)
                {
                    // RecordsAffected is filled in by the ref call above, so it has to be read
                    // after that call.
                    pagingInfo.TotalRecords = request.RecordsAffected;
                }

                return array;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public bool IsUserInGroup(long userId, long communityGroupId)
        {
            Log.WriteStartMethod();

            try
            {
                // The argument order is swapped here because IsGroupUser takes the group id first.
                return this.IsGroupUser(communityGroupId, userId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the blogId associated with this communityGroup.
        /// </summary>
        /// <param name="communityGroupId">The group to look for</param>
        /// <returns>The blogId</returns>
        public long GetBlogId(long communityGroupId)
        {
            Log.WriteStartMethod();

            try
            {
                return this.GetCommunityGroupBlog(communityGroupId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// The FolderId associated with this group.
        /// </summary>
        /// <param name="communityGroupId">The group</param>
        /// <returns>folderId</returns>
        public long GetFolderId(long communityGroupId)
        {
            Log.WriteStartMethod();

            try
            {
                return this.GetFolderIdForCommunityGroup(communityGroupId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retrieves the id of the calendar for this community group
        /// </summary>
        /// <param name="communityGroupId">The community groupId</param>
        /// <returns>Calendarid</returns>
        public long GetCalendarId(long communityGroupId)
        {
            Log.WriteStartMethod();

            try
            {
                // The calendar is found by the folder name "ekCalendar", the name CreateGroup
                // gives it.
                return this.GroupDal.GetCommunityGroupFolderId(communityGroupId, "ekCalendar");
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the DiscussionBoardId associated with this group.
        /// </summary>
        /// <param name="communityGroupId">The group</param>
        /// <returns>DiscussionBoardId</returns>
        public long GetDiscussionBoardId(long communityGroupId)
        {
            Log.WriteStartMethod();

            try
            {
                return this.GetCommunityGroupBoard(communityGroupId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public long GetTaxonomyId(long communityGroupId)
        {
            Log.WriteStartMethod();

            try
            {
                return this.GroupDal.GetCommunityGroupTaxonomyId(communityGroupId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Adds a user in a way that depends on their current status in the group. A pending join
        /// request is approved, an invitation is accepted, and a user with no status is either
        /// added directly or turned into a join request to the admins. Member and Admin statuses
        /// change nothing.
        /// </summary>
        public void AddUser(long communityGroupId, long userId)
        {
            Log.WriteStartMethod();

            // Permission is checked before the status lookup, so a denied caller gets the
            // CmsException before any data is read.
            if (!this.IsAllowedAdduser(communityGroupId, userId))
            {
                throw new Jallavik.Cms.Common.CmsException(GetMessage("com: no permissions to add user to community group"));
            }

            try
            {
                EkEnumeration.GroupMemberStatus status = EkEnumeration.GroupMemberStatus.None;

                status = GetGroupMemberStatus(communityGroupId, userId);
                switch (status)
                {
                    case EkEnumeration.GroupMemberStatus.Pending:
                        this.ApprovePendingGroupUser(userId, communityGroupId);
                        break;
                    case EkEnumeration.GroupMemberStatus.Invited:
                        this.AcceptGroupInvite(userId, communityGroupId);
                        break;
                    case EkEnumeration.GroupMemberStatus.None:
                        CommunityGroupData communityGroupData = this.GetItem(communityGroupId);

                        // For a visible group the user is added straight away, and any group
                        // invitations still waiting for that user are deleted.
                        if (this.IsAllowedAdduser(communityGroupId, userId) && communityGroupData.Hidden == false)
                        {
                            this.GetEkUserInstance.AddUserToCommunityGroup(userId.ToString(), communityGroupId);
                            ActionRequest.DeleteActionRequests(communityGroupId, ActionRequestType.GroupInvitation, userId, this.RequestInformation);
                        }
                        else if (communityGroupData.Id > 0 && communityGroupData.Enroll == false)
                        {

                            GroupJoinRequest request = new GroupJoinRequest(this.RequestInformation);
                            request.GroupId = communityGroupData.Id;                      
                            request.SenderId = userId;
                            foreach (UserData ud in communityGroupData.Admins)
                            {
                                request.Recipient = new ActionRecipient(ud.Id);
                                request.Send();
                            }
                        }

                        break;
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and rethrown unchanged.
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void RemoveUser(long communityGroupId, long userId)
        {
            Log.WriteStartMethod();

            try
            {
                RemoveUserFromCommunityGroup(communityGroupId, userId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public EkEnumeration.GroupMemberStatus GetMemberStatus(long communityGroupId, long userId)
        {
            Log.WriteStartMethod();

            try
            {
                return this.GetGroupMemberStatus(communityGroupId, userId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Sends an invitation to another user to join this community group.
        /// </summary>
        /// <param name="communityGroupId">The group to invite to</param>
        /// <param name="userId">The user to invite</param>
        public long Invite(long communityGroupId, long userId)
        {
            Jallavik.Cms.Common.InvitationSendRequestData sendData = new InvitationSendRequestData();

            sendData.UserIds.Add(userId);

            return Invite(communityGroupId, sendData);
        }

        /// <summary>
        /// Sends an invite to a user via email to join this community group.
        /// </summary>
        /// <param name="communityGroupId">The group to invite to</param>
        /// <param name="email">The user to invite</param>
        public long Invite(long communityGroupId, string email)
        {
            Jallavik.Cms.Common.InvitationSendRequestData sendData = new InvitationSendRequestData();

            sendData.EmailAddresses.Add(email);

            return Invite(communityGroupId, sendData);
        }

        /// <summary>
        /// Sends one join request per listed admin, with the user as sender. No permission or
        /// status check is done, and a group with no admins sends nothing.
        /// </summary>
        public void RequestJoin(long communityGroupId, long userId)
        {

            Log.WriteStartMethod();
            try
            {
                GroupJoinRequest request = new GroupJoinRequest(this.RequestInformation);
                CommunityGroupData communityGroupdata = this.GetItem(communityGroupId);

                request.GroupId = communityGroupId;
                request.SenderId = userId;

                foreach (UserData ud in communityGroupdata.Admins)
                {
                    request.Recipient = new ActionRecipient(ud.Id);
                    request.Send();
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Approves the first pending invitation returned for this user and group, if any. No
        /// permission check is done here.
        /// </summary>
        public void AcceptInvite(long communityGroupId, long userId)
        {
            Log.WriteStartMethod();

            try
            {
                Collection<GroupInvitation> invites = null;
                int records;

                invites = GroupInvitation.GetPendingInvitations(userId, communityGroupId, this.RequestInformation, 1, 1, out records);

                if (invites.Count > 0)
                {
                    invites[0].Approve();
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Requires a logged-in caller, which means a nonzero UserId. Only a site admin or the
        /// invited user themselves may decline. Every pending invitation returned for that user and
        /// group is deleted.
        /// </summary>
        public void DeclineInvite(long communityGroupId, long userId)
        {
            Log.WriteStartMethod();
            try
            {
                if (this.RequestInformation.UserId == 0)
                {
                    throw new Jallavik.Cms.Common.CmsException(GetMessage("lbl must be logged in to access"));
                }

                if (this.IsAdmin() || this.RequestInformation.UserId == userId)
                {
                    Collection<GroupInvitation> invites = null;

                    int records;

                    // Get pending invitations
                    invites = GroupInvitation.GetPendingInvitations(userId, communityGroupId, this.RequestInformation, 1, 1, out records);

                    if (invites.Count > 0)
                    {
                        // Delete any invitations associated with this user as they're being declined.
                        foreach (GroupInvitation invite in invites)
                        {
                            invite.Delete();
                        }
                    }
                }
                else
                {
                    throw new Jallavik.Cms.Common.CmsException(GetMessage("com: no permissions to decline invite"));
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Approves the user's join request if one exists. Exceptions are logged and not rethrown,
        /// so the caller sees no failure.
        /// </summary>
        public void ApproveJoin(long communityGroupId, long userId)
        {
            Log.WriteStartMethod();
            try
            {
                GroupJoinRequest groupJoinRequest = null;

                groupJoinRequest = GroupJoinRequest.GetRequest(userId, communityGroupId, this.RequestInformation);

                if (groupJoinRequest != null)
                {
                    groupJoinRequest.Approve();
                }
            }
            catch (Exception e)
            {
                EkException.LogException(e);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes the user's join request if one exists. Like ApproveJoin, it only logs errors.
        /// </summary>
        public void DeclineJoin(long communityGroupId, long userId)
        {
            Log.WriteStartMethod();
            try
            {
                GroupJoinRequest groupJoinRequest = null;

                groupJoinRequest = GroupJoinRequest.GetRequest(userId, communityGroupId, this.RequestInformation);

                if (groupJoinRequest != null)
                {
                    groupJoinRequest.Delete();
                }
            }
            catch (Exception e)
            {
                EkException.LogException(e);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// The current user may create groups if they are a site admin or belong to the
        /// CommunityGroupCreate or CommunityAdmin role.
        /// </summary>
        private bool IsAllowedToAdd()
        {
            bool isApprovedToCreate = false;
            long memId = this.RequestInformation.UserId;

            isApprovedToCreate = (this.GetEkUserInstance.IsUserIdAdmin(memId) ||
                this.GetEkContentInstance.IsARoleMember((long)EkEnumeration.CmsRoleIds.CommunityGroupCreate, memId) ||
                this.GetEkContentInstance.IsARoleMember((long)EkEnumeration.CmsRoleIds.CommunityAdmin, memId));

            return isApprovedToCreate;
        }

        /// <summary>
        /// Determines whether the current user is explicitly marked
        /// as a group administrator.
        /// 
        /// It's different than IsUserCommunityAdminRoleOrGroupAdmin.
        /// </summary>
        private bool IsUserGroupAdmin(long communityGroupId)
        {
            // Only checks the group's stored admin list; site-wide admin rights do not count here.
            foreach (UserData ud in this.GroupDal.GetAllCommunityGroupAdmins(communityGroupId))
            {
                if (ud.Id == this.RequestInformation.UserId)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Decides whether the current user may add userid to the group, and throws if the group
        /// cannot be loaded. For a visible group with enrollment on, users may add themselves, and
        /// group admins, community admins and group creators may add others. With enrollment off,
        /// only the admin check counts: a user with id 7 adding themselves gets false unless they
        /// are a group or community admin. For a hidden group, only listed group admins pass.
        /// </summary>
        private bool IsAllowedAdduser(long communityGroupId, long userid)
        {
            bool result = false;
            CommunityGroupData data = this.GetItem(communityGroupId);

            if (data is null)
            {
                throw new CmsException("Given group id does not exists");
            }
            if (data.Hidden == false)
            {
                long curId = this.RequestInformation.UserId;
                result = ((curId > 0 && userid == curId) || this.IsUserCommunityAdminRoleOrGroupAdmin(communityGroupId)
                    || this.IsARoleMember(EkEnumeration.CmsRoleIds.CommunityGroupCreate));

                // if hiddient is false and enroll is false then only give result true with group admin
                if (data.Enroll == false)
                {
                    // This overwrites the broader result above, so self-join and the create role
                    // do not count for groups with enrollment off.
                    result = (this.IsUserCommunityAdminRoleOrGroupAdmin(communityGroupId));
                }
            }
            else
            {
                // if group hidden then only group admin can add user
                result = IsUserGroupAdmin(communityGroupId);
            }
            return result;
        }

        /// <summary>
        /// True for a listed group admin, a site admin, or a member of the community admin role.
        /// </summary>
        private bool IsUserCommunityAdminRoleOrGroupAdmin(long communityGroupId)
        {
            long memId = this.RequestInformation.UserId;
            return (this.IsUserGroupAdmin(communityGroupId) || this.IsAdmin() ||
                this.GetEkContentInstance.IsARoleMember((long)EkEnumeration.CmsRoleIds.CommunityAdmin, memId));
        }

        /// <summary>
        /// Used by AddUser for Pending users. It needs group admin or community admin rights, and
        /// it logs any error before rethrowing it.
        /// </summary>
        private void ApprovePendingGroupUser(long userId, long groupId)
        {
            try
            {
                if (this.IsUserCommunityAdminRoleOrGroupAdmin(groupId))
                {
                    GroupJoinRequest groupJoinRequest = null;

                    groupJoinRequest = GroupJoinRequest.GetRequest(userId, groupId, this.RequestInformation);

                    if (groupJoinRequest != null)
                    {
                        groupJoinRequest.Approve();
                    }
                }
                else
                {
                    throw new Jallavik.Cms.Common.CmsException(GetMessage("com: no permissions to approve users to group"));
                }
            }
            catch (Exception e)
            {
                EkException.LogException(e);
                throw;
            }
        }

        /// <summary>
        /// Used by AddUser for Invited users. It approves the first pending invitation returned and
        /// logs any error before rethrowing it.
        /// </summary>
        private void AcceptGroupInvite(long userId, long groupId)
        {
            try
            {
                Collection<GroupInvitation> invites = null;

                int records = 0;

                invites = GroupInvitation.GetPendingInvitations(userId, groupId, this.RequestInformation, 1, 1, out records);

                if (invites.Count > 0)
                {
                    invites[0].Approve();
                }
            }
            catch (Exception e)
            {
                EkException.LogException(e);
                throw;
            }
        }

        private string ReplaceInviteTokens(string stringToReplace, InvitationSendRequestData sendData, string senderName, string groupName)
        {
            stringToReplace = stringToReplace.Replace("@appOptionalText@", sendData.OptionalText);
            stringToReplace = stringToReplace.Replace("@appSenderName@", senderName);
            stringToReplace = stringToReplace.Replace("@appGroupName@", groupName);

            return stringToReplace;
        }
        
        /// <summary>
        /// Sends a group invitation.
        /// </summary>
        /// <param name="communityGroupId">community group ID</param>
        /// <param name="invitationData"></param>
        /// <returns></returns>
        private long Invite(long communityGroupId, InvitationSendRequestData invitationData)
        {
            Log.WriteStartMethod();

            long rtn = 0;
            ActionRecipientCollection recipients = new ActionRecipientCollection();
            GroupInvitation invitation = new GroupInvitation();
            EkContent contentApi = new EkContent(this.RequestInformation);
            EmailMessageData emailMessage = null;
            EmailMessageData[] messagesArray = null;
            UserData senderData = null;
            string senderName = string.Empty;
            
            try
            {
                invitation = new GroupInvitation(this.RequestInformation);
                invitation.SenderId = this.RequestInformation.UserId;
                invitation.GroupId = communityGroupId;
                senderData = (UserData)ObjectFactory.GetUser(this.RequestInformation).GetItem(invitation.SenderId);
                
                // Get the group; it might be a hidden group, in which case we'll get a permission error.
                CommunityGroupData communityGroupData = null;
                // The group is read as the internal admin so that hidden groups can still be named
                // in the message. The finally block always restores the caller's user id.
                long originalUserId = this.RequestInformation.UserId;
                try
                {
                    this.RequestInformation.UserId = EkConstants.InternalAdmin;
                    communityGroupData = this.GetGroup(communityGroupId);
                }
                finally
                {
                    this.RequestInformation.UserId = originalUserId;
                }

                // When the display name is empty, the sender is named by first and last name
                // joined by a space.
                if (senderData.DisplayName == string.Empty)
                {
                    senderName = string.Format("{0} {1}", senderData.FirstName, senderData.LastName);
                }
                else
                {
                    senderName = senderData.DisplayName;
                }

                // Get the email message and add it as well as the subject

                if (invitationData.UserMessageId > 0)
                {
                    emailMessage = contentApi.GetSubscriptionMessage(invitationData.UserMessageId);
                }

                if (emailMessage == null)
                {
                    messagesArray = contentApi.GetDefaultSubscriptionMessage(EkEnumeration.EmailMessageTypes.GroupInvite);
                    if (messagesArray != null && messagesArray.Length > 0)
                    {
                        emailMessage = messagesArray[0];
                    }
                }

                // A missing member template is an error only when there are user ids to invite.
                if (emailMessage == null && invitationData.UserIds.Count > 0)
                {
                    EkException.ThrowException(new Exception("No message found for Group Invite. Have an administrator add one in Community Messages."));
                }

                if (emailMessage != null)
                {
                    invitation.UserMessage = this.ReplaceInviteTokens(emailMessage.Text, invitationData, senderName, communityGroupData.Name);
                    invitation.UserSubject = this.ReplaceInviteTokens(emailMessage.Subject, invitationData, senderName, communityGroupData.Name);
                }

                // Do it again for the other email
                emailMessage = null;
                if (invitationData.NonuserMessageId > 0)
                {
                    emailMessage = contentApi.GetSubscriptionMessage(invitationData.NonuserMessageId);
                }

                if (emailMessage == null)
                {
                    messagesArray = contentApi.GetDefaultSubscriptionMessage(EkEnumeration.EmailMessageTypes.SiteInvite);
                    if (messagesArray != null && messagesArray.Length > 0)
                        emailMessage = messagesArray[0];
                }

                // A missing site invite template is an error only when email addresses are being
                // invited.
                if (emailMessage == null && invitationData.EmailAddresses.Count > 0)
                {
                    EkException.ThrowException(new Exception("No message found for Site Invite. Have an administrator add one in Community Messages."));
                }

                if (emailMessage != null)
                {
                    invitation.NonuserMessage = this.ReplaceInviteTokens(emailMessage.Text, invitationData, senderName, communityGroupData.Name);
                    invitation.NonuserSubject = this.ReplaceInviteTokens(emailMessage.Subject, invitationData, senderName, communityGroupData.Name);
                }

                // Set recipients

                if (invitationData.UserIds.Count > 0)
                {
                    recipients.Add(new ActionRecipient(invitationData.UserIds[0]));
                }
                else if (invitationData.EmailAddresses.Count > 0)
                {
                    recipients.Add(new ActionRecipient(invitationData.EmailAddresses[0]));
                }

                // Send invitations
                Collection<Invitation> inviteResults = invitation.Send(recipients);

                // Only the first result's id is returned; a null or empty result leaves the return
                // value at 0.
                if (inviteResults != null && inviteResults.Count > 0)
                {
                    rtn = inviteResults[0].Id;
                }
            }
            finally
            {
                invitation = null;
                Log.WriteEndMethod();
            }

            return rtn;

        }
        #endregion
    }
}
