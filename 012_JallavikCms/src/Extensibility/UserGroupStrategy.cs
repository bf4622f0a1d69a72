using Jallavik.Cms;
using Jallavik.Cms.Exceptions;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// After-hooks for user groups, including add. There is no before-hook, so nothing here can
    /// block a group change.
    /// </summary>
    public abstract class UserGroupStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public UserGroupStrategy()
        {
        }

        /// <summary>
        /// Occurs after CmsUserGroup has been deleted.
        /// </summary>
        /// <param name="id">The user Group id.</param>
        public virtual void OnAfterDeleteUserGroup(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after cmsUserGroup is Added with new userGroupData
        /// </summary>
        /// <param name="userGroupData">The Group data.</param>
        public virtual void OnAfterAddUserGroup(UserGroupData userGroupData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after cmsUserGroup is updated with new userGroupData
        /// </summary>
        /// <param name="userGroupData">The Group data.</param>
        public virtual void OnAfterUpdateUserGroup(UserGroupData userGroupData, CmsEventArgs eventArgs)
        { }
    }
}
