/*
 * Names the general URL aliasing settings that IAliasSettingsManager reads and writes one at a
 * time, by setting name and site id, with each value passed as a string.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    /// <summary>
    /// Enumerated list of General Alias configuratio names
    /// </summary>
    public enum AliasSettingName
    {
        /// <summary>
        /// Members count up from zero in declared order, so reordering them changes the numbers.
        /// </summary>
        IsAliasingEnabled,
        IsURLRedirectEnabled,
        IsManualAliasingEnabled,
        IsFolderAliasingEnabled,
        IsTaxonomyAliasingEnabled,
        IsUserAliasingEnabled,
        IsGroupAliasingEnabled,
        IsRegExAliasingEnabled,
        IsAliasFallbackEnabled,
        DefaultReplacementCharacter,
        QueryStringAction,
        OverrideTemplate,
        DefaultReplaceCharList,
        DefaultReplaceCharString
    }

}
