namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    public enum TaskCategoryProperty
    {
        /// <summary>
        /// Values follow declaration order, so add new members last.
        /// </summary>
        Id,
        Title,
        Active,
        // Another name callers use for the same property.
        IsActive = Active
    }
}
