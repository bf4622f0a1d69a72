namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    /// <summary>State bag of properties whose values can specified in searches and selections.</summary>
    public enum ReplacementCharacterProperty
    {
        /// <summary>
        /// Character map fields used to filter and sort.
        /// </summary>
        Id,
        MatchCharacter,
        ReplacementCharacter,
        ConfigId,
        IsDefault
    }
}
