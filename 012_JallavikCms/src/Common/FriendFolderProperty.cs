namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Sort properties on FriendFolders.
    /// </summary>
    public enum FriendFolderProperty
    {
        /// <summary>
        /// ID
        /// </summary>
        Id,

        /// <summary>
        /// Parent ID
        /// </summary>
        ParentId,

        /// <summary>
        /// Name
        /// </summary>
        Name,

        /// <summary>
        /// Description
        /// </summary>
        Description,

        /// <summary>
        /// Items (friends) in this folder.
        /// </summary>
        Items,

        /// <summary>
        /// Subfolders
        /// </summary>
        Folders
    }
}
