namespace Jallavik.Cms.Community
{
    /// <summary>
    /// Types of community action requests.
    /// </summary>
    public enum ActionRequestType
    {
        /// <summary>
        /// All is 0, the default for an unset value.
        /// </summary>
        All,
        FriendInvitation,
        JoinGroup,
        GroupInvitation,

        /// <summary>
        /// The names 009's join-request and invitation code uses.
        /// </summary>
        GroupJoinRequest = JoinGroup,
        GroupJoin = JoinGroup,
        CommunityGroupRequest = GroupInvitation
    }
}
