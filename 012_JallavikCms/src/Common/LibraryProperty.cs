namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used specify a property to retrieve by.
    /// </summary>
    public enum LibraryProperty
    {
        /// <summary>
        /// Filter and sort property for library items. Member order sets the numeric values, so
        /// append new members rather than inserting them.
        /// </summary>
        Id,
        ContentType,
        UserId,
        CreatedDate,
        LastEditDate,
        TypeId,
        ContentId,
        ParentId,
        LanguageId,
        Searchable,
        LibType,
        /// <summary>
        /// The names the library DAL uses: the first ones name the members above, the others are columns of the library view.
        /// </summary>
        DateCreated = CreatedDate,
        Type = LibType,
        Title = LibType + 1,
        FileName,
        EditorFirstName,
        EditorLastName,
        LockContentLink,
        OriginalLibraryId,
        ContentSubType,
        Relative,
        FolderName,
        IsPrivate,
        Teaser,
        Html,
        /// <summary>
        /// The name 023's taxonomy strategy gives a library item's id (an id assigned to a taxonomy that names no content).
        /// </summary>
        MediaId = Id
    }
}
