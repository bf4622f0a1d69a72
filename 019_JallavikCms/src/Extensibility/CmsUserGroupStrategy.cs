/*
 * Removes a user group's "userGroup:" cache entry after the base delete or update hook completes
 * without throwing.
 */
namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// CmsUserGroupStrategy
    /// </summary>
    public class CmsUserGroupStrategy : UserGroupStrategy
    {
        /// <summary>
        /// OnAfterDeleteUserGroup
        /// </summary>
        /// <param name="id">long</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterDeleteUserGroup(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteUserGroup(id, eventArgs);
            Context.Cache.Invalidate("userGroup:" + id);
        }

        /// <summary>
        /// OnAfterUpdateUserGroup
        /// </summary>
        /// <param name="userGroupData">UserGroupData</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterUpdateUserGroup(UserGroupData userGroupData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateUserGroup(userGroupData, eventArgs);
            // The update key comes from GroupId, so both hooks reach one entry only when GroupId
            // equals the id passed to the delete hook, for example "userGroup:12".
            Context.Cache.Invalidate("userGroup:" + userGroupData.GroupId);
        }
    }
}
