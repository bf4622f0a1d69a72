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
        GroupInvitation
    }
}
