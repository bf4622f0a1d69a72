/*
 * Names the flag definition fields for criteria; the aliases share values, so Hidden equals
 * IsCommunityFlag, 4, and filters on either test the same field.
 */
namespace Jallavik.Cms.Common
{
    public enum FlagDefinitionProperty
    {
        Id,
        FlagDefLanguage,
        FlagDefName,
        FlagDefDescription,
        IsCommunityFlag,
        FlagLastEditDate,

        // The names part 009 (community) gives these properties.
        Language = FlagDefLanguage,
        Name = FlagDefName,
        Description = FlagDefDescription,
        Hidden = IsCommunityFlag,
        DateModified = FlagLastEditDate
    }
}
