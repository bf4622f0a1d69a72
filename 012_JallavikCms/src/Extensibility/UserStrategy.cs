using Jallavik.Cms.User;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Framework;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms;
using Jallavik.Cms.Community;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Hooks for user lifecycle, login, colleagues and group membership.
    /// </summary>
    public abstract class UserStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public UserStrategy()
        { }

        /// <summary>
        /// Occurs before user is added.
        /// </summary>
        public virtual void OnBeforeAddUser(UserData userData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after user is added.
        /// </summary>
        /// <param name="userData">The user data.</param>
        public virtual void OnAfterAddUser(UserData userData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before user is deleted.
        /// </summary>
        public virtual void OnBeforeDeleteUser(long Id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after user is deleted.
        /// </summary>
        public virtual void OnAfterDeleteUser(long Id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before user is updated.
        /// </summary>
        /// <param name="userData">The user data.</param>
        public virtual void OnBeforeUpdateUser(UserData userData, CmsEventArgs eventArgs)
        { }

        /// <param name="userData">UserData</param>
        public virtual void OnAfterUpdateUser(UserData userData, CmsEventArgs eventArgs)
        { }

        /// <param name="userData">UserData</param>
        public virtual void OnBeforeLogin(UserData userData, CmsEventArgs eventArgs)
        { }

        /// <param name="userData">UserData</param>
        public virtual void OnAfterLogin(UserData userData, CmsEventArgs eventArgs)
        { }

        /// <param name="userData">UserData</param>
        public virtual void OnBeforeLogout(UserData userData, CmsEventArgs eventArgs)
        { }

        /// <param name="userData">UserData</param>
        public virtual void OnAfterLogout(UserData userData, CmsEventArgs eventArgs)
        { }


        /// <param name="userOneId">User one Id</param>
        /// <param name="userTwoId">User Two Id</param>
        public virtual void OnAfterAddColleague(long userOneId, long userTwoId, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Gets the same two user ids as the add hook. The pair's order is passed as received.
        /// </summary>
        public virtual void OnAfterDeleteColleague(long userOneId, long userTwoId, CmsEventArgs eventArgs)
        { }

        /// <param name="invitationData">Colleague Invitation Data</param>
        public virtual void OnAfterColleagueRequest(ActionRequestData invitationData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// A cancellation set here can keep the user out of the group.
        /// </summary>
        public virtual void OnBeforeUserAddInGroup(long userId, long groupId, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterUserAddInGroup(long userId, long groupId, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// A cancellation set here can keep the user in the group.
        /// </summary>
        public virtual void OnBeforeUserDeleteFromGroup(long userId, long groupId, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterUserDeleteFromGroup(long userId, long groupId, CmsEventArgs eventArgs)
        { }
    }
}
