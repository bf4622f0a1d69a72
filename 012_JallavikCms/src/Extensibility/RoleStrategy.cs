/*
 * Before and after hooks for role changes. The member add-or-update and drop hooks receive the
 * role id and the RoleMemberData, while the custom role permission add and delete hooks are keyed
 * only by the role name string. Every body is empty.
 */
namespace Jallavik.Cms.Extensibility
{
    public abstract class RoleStrategy : StrategyBase
    {
        /// <summary>
        /// One hook pair covers both adding and updating a member, and the parameters do not say
        /// which of the two happened.
        /// </summary>
        public virtual void OnBeforeAddOrUpdateRoleMember(long roleId, RoleMemberData data, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnAfterAddOrUpdateRoleMember(long roleId, RoleMemberData data, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnBeforeDropRoleMember(long roleId, RoleMemberData data, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnAfterDropRoleMember(long roleId, RoleMemberData data, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnBeforeAddCustomRolePermission(string roleName, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnAfterAddCustomRolePermission(string roleName, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnBeforeDeleteCustomRolePermission(string roleName, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnAfterDeleteCustomRolePermission(string roleName, CmsEventArgs eventArgs)
        {

        }

        protected RoleStrategy()
        {

        }
    }
}
