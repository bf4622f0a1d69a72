using System;

namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>State bag of properties whose values can specified in searches and selections.</summary>
    [Obsolete]
    public enum CommunityAliasProperty
    {
        /// <summary>
        /// Obsolete, and kept only for the obsolete community alias contract.
        /// </summary>
        Id,
        SiteId,
        CommunityAliasType,
        LanguageId,
        AliasPath,
        FileExtension,
        IsEnabled,
        IsDefault,
        Example,
        ReplacementCharacter,
        SourceParmName,
        // The names 014's CommunityAliasManager gives.
        LastModified,
        AliasName,
        AliasType = CommunityAliasType
    }
}
