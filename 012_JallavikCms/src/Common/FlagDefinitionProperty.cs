namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Sort and filter fields for flag definitions.
    /// </summary>
    public enum FlagDefinitionProperty
    {
        Id,
        FlagDefLanguage,
        FlagDefName,
        FlagDefDescription,
        IsCommunityFlag,
        FlagLastEditDate
    }
}
