namespace Jallavik.Cms.Framework.Search
{
    /// <summary>
    /// Enum of Spell check
    /// </summary>
    public enum SearchSpellCheckOptions
    {
        /// <summary>
        /// Spell check is off
        /// </summary>
        off,

        /// <summary>
        /// Suggest only in case of zero hit
        /// </summary>
        suggest,

        /// <summary>
        /// Always spell check
        /// </summary>
        on
    }
}
