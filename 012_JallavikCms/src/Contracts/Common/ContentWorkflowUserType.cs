namespace Jallavik.Cms.Contracts.Common
{
    /// <summary>
    /// Workflow User List Type
    /// </summary>
    public enum ContentWorkflowUserType : int
    {
        /// <summary>
        /// User Type.
        /// </summary>
        User = 0,
        /// <summary>
        /// Group Type.
        /// </summary>
        Group = 1,
        /// <summary>
        /// The name the activity manager gives a group.
        /// </summary>
        UserGroup = Group
    }
}
