namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Document Library object type flag.
    /// </summary>
    public enum CommunityDocumentsObjectType
    {
        /// <summary>
        /// Documents for a user.
        /// </summary>
        User,
        /// <summary>
        /// Documents for a group.
        /// </summary>
        Group
    }
}
