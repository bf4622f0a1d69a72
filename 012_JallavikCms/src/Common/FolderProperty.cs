using Jallavik.Cms.Common;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// FolderProperty is an object that the Folder Entity
    /// field names
    /// </summary>
    public enum FolderProperty
    {
        /// <summary>
        /// Field names used for sorting and filtering folders.
        /// </summary>
        Id,
        ParentId,
        FolderName,
        FolderPath,
        IsDomainFolder,
        Description,
        IsPrivate,
        FolderType,
        IsCommunityFolder,
        IsHidden
    }
}
