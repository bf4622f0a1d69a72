namespace Jallavik.Cms.Core.Folder
{
    using System.Collections.Generic;
    
    using Jallavik.Cms.Common;

    /// <summary>
    /// Provides an interface to the methods that interact with the folder data object
    /// </summary>
    public interface IFolder : ICmsObject
    {
        /// <summary>
        /// Adds the specified folder.
        /// </summary>
        /// <param name="folderData">The folder.</param>
        void Add(FolderData folderData);

        /// <summary>
        /// Updates the specified folder.
        /// </summary>
        /// <param name="folderData">The folder.</param>
        void Update(FolderData folderData);

        /// <summary>
        /// Deletes the specified folder.
        /// </summary>
        /// <param name="folderId">The folder id.</param>
        void Delete(long folderId);

        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="folderId">The folder id.</param>
        /// <returns>The requested folder.</returns>
        FolderData GetItem(long folderId);

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>A list of folders.</returns>
        List<FolderData> GetList(Criteria<FolderProperty> criteria);
    }
}
