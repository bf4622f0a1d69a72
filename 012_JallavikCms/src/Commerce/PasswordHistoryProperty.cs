namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for password history.
    /// </summary>
    public enum PasswordHistoryProperty
    {
        Id,
        UserId,
        PasswordHash,
        ChangeDate,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        DateCreated = ChangeDate
    }
}
