namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>State bag of properties whose values can specified in searches and selections.</summary>
    public enum AutoAliasProperty
    {
        /// <summary>
        /// Auto alias fields that can be used in criteria.
        /// </summary>
        SiteId,
        SourceId,
        AutoAliasType,
        LanguageId,
        FileExtension,
        IsEnabled,
     
        /// <summary>
        /// Keep the existing order, since ordinals can be stored or sent.
        /// </summary>
        Example,
        SelectedPath,
        ExcludedPath,
        SourceParmName,
        SourceName,
        PageNameType,
        ReplacementCharacter,
        // The names 014's AutoAliasManager gives.
        ID,
        AliasName,
        IsDefault,
        ExcludedPathId = ExcludedPath,
        FileExtensionId = FileExtension,
        SourceParamName = SourceParmName,
        Type = AutoAliasType,
        IsEnable = IsEnabled
    }
}
