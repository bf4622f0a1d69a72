namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    public enum WebCalendarProperty
    {
        /// <summary>
        /// Values follow declaration order, so add new members last.
        /// </summary>
        Id,
        ParentId,
        FolderName,
        Description,
        FolderPath
    }
}
