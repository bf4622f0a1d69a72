using System.Collections.Generic;
using Jallavik.Cms.BusinessObjects.User.DataIO;
using Jallavik.Cms.Common;
using Jallavik.Cms.User;
using Microsoft.VisualBasic;

namespace Jallavik.Cms.BusinessObjects.User
{
    /// <summary>
    /// The in-process user group business object (IUserGroup) that ObjectFactory.GetUserGroup hands
    /// out: groups, their members and memberships are read through UserGroupDal; groups are added,
    /// renamed and deleted, and users added to and removed from them, through 028's EkUser, which
    /// checks the caller's rights and runs the user group strategies.
    /// </summary>
    public class UserGroupManager : CmsBusinessObject, IUserGroup
    {
        public UserGroupManager() { }

        public UserGroupManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        private UserGroupDal Dal { get { return new UserGroupDal(RequestInformation); } }

        /// <summary>
        /// A membership group is added with its description; a CMS group as EkUser adds one (its
        /// description "CMS Group").
        /// </summary>
        public UserGroupData Add(UserGroupData userGroup)
        {
            if (userGroup.IsMemberShipGroup)
            {
                var group = new Collection();
                group.Add(userGroup.Name, "UserGroupName");
                group.Add(userGroup.UserGroupDescription ?? string.Empty, "Description");
                User.AddMemberShipGroupV4(group, userGroup.GroupPath, userGroup.Domain);
                userGroup.Id = EkFunctions.ReadDbLong(group["UserGroupID"]);
            }
            else
            {
                userGroup.Id = User.AddUserGroupv2(userGroup.Name, userGroup.GroupPath, userGroup.Domain);
            }
            return userGroup;
        }

        /// <summary>Renames the group and sets its domain and path.</summary>
        public UserGroupData Update(UserGroupData userGroup)
        {
            var group = new Collection();
            group.Add(userGroup.Id, "UserGroupID");
            group.Add(userGroup.Name, "UserGroupName");
            group.Add(userGroup.Domain ?? string.Empty, "UserGroupDomain");
            group.Add(userGroup.GroupPath ?? string.Empty, "UserGroupPath");
            User.UpDateUserGroupv2_0(group);
            return userGroup;
        }

        public void Delete(long id) { User.DeleteUserGroupv2_0(id); }

        /// <summary>The group with the id, or null.</summary>
        public UserGroupData GetItem(long id)
        {
            var criteria = new UserGroupCriteria();
            criteria.AddFilter(UserGroupProperty.Id, CriteriaFilterOperator.EqualTo, id);
            List<UserGroupData> groups = Dal.GetList(criteria);
            return groups.Count > 0 ? groups[0] : null;
        }

        public List<UserGroupData> GetList(UserGroupCriteria criteria) { return Dal.GetList(criteria); }

        public List<UserGroupData> GetListRef(ref UserGroupCriteria criteria) { return Dal.GetList(criteria); }

        public List<UserData> GetUserList(long groupId, PagingInfo pagingInfo = null) { return Dal.GetUserList(groupId, pagingInfo); }

        /// <summary>All the groups the user is in, by name or by id.</summary>
        public List<UserGroupData> GetListForUser(long userId, EkEnumeration.GroupOrderBy orderBy)
        {
            var criteria = new UserGroupCriteria(orderBy == EkEnumeration.GroupOrderBy.GroupId ? UserGroupProperty.Id : UserGroupProperty.Name, EkEnumeration.OrderByDirection.Ascending);
            criteria.PagingInfo = new PagingInfo(0);
            return GetListForUser(userId, criteria);
        }

        /// <summary>The groups of the criteria that the user is in.</summary>
        public List<UserGroupData> GetListForUser(long userId, UserGroupCriteria criteria)
        {
            criteria.AddFilter(UserGroupDal.UserIdProperty, CriteriaFilterOperator.EqualTo, userId);
            return Dal.GetListForUser(criteria);
        }

        public bool IsUserInGroup(long userId, long groupId) { return Dal.IsUserInGroup(userId, groupId); }

        public void AddUser(long groupId, long userId) { User.AddUserToGroupv2_0(userId, groupId); }

        public void DeleteUser(long groupId, long userId) { User.DeleteUserFromGroupv2_0(userId, groupId); }
    }
}
