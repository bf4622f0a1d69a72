namespace Jallavik.Cms.Contracts.Packaging.Entities
{
    /// <summary>
    /// Type of library folder.
    /// </summary>
    public enum LibraryFolderType : int
    {
        /// <summary>
        /// Especial type of library folder that is not in the database has no ID.
        /// Used to group files that are not descendents of either the image or file
        /// library folders.
        /// </summary>
        None = 0,

        /// <summary>
        /// Especial folder that represents uploaded images.
        /// </summary>
        UploadedImages = 1,

        /// <summary>
        /// Especial folder that represents uploaded files.
        /// </summary>
        UploadedFiles = 2
    }
}
