/*
 * Invalidates a role's cache entry whenever a member is added, updated or dropped, after the base
 * hook has run.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms.Organization;

    /// <summary>
    /// CmsRoleStrategy
    /// </summary>
    public class CmsRoleStrategy : RoleStrategy
    {
        /// <summary>
        /// OnAfterAddOrUpdateRoleMember
        /// </summary>
        /// <param name="roleId">long</param>
        /// <param name="data">RoleMemberData</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterAddOrUpdateRoleMember(long roleId, RoleMemberData data, CmsEventArgs eventArgs)
        {
            base.OnAfterAddOrUpdateRoleMember(roleId, data, eventArgs);
            // The key depends only on roleId, not on the member in data, so any membership change
            // clears the whole role entry, for example "role:5".
            Context.Cache.Invalidate("role:" + roleId);
        }

        /// <summary>
        /// OnAfterDropRoleMember
        /// </summary>
        /// <param name="roleId">long</param>
        /// <param name="data">RoleMemberData</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterDropRoleMember(long roleId, RoleMemberData data, CmsEventArgs eventArgs)
        {
            base.OnAfterDropRoleMember(roleId, data, eventArgs);
            // Dropping a member clears the same key as adding one.
            Context.Cache.Invalidate("role:" + roleId);
        }
    }
}
