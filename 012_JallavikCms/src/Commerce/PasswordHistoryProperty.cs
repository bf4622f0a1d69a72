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
        ChangeDate
    }
}
