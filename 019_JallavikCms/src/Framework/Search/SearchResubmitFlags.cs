namespace Jallavik.Cms.Framework.Search
{
    /// <summary>
    /// Enum of re-submit options
    /// </summary>
    public enum SearchResubmitFlags
    {
        /// <summary>
        /// No resubmit in case of zero hit
        /// </summary>
        NoResubmit,

        /// <summary>
        /// Just enable spell check on resubmit
        /// </summary>
        EnableSpellcheckOnResubmit,

        /// <summary>
        /// Enable spell check suggest on resubmit
        /// </summary>
        EnableSpellcheckSuggestOnResubmi,

        /// <summary>
        /// Enable stemming on resubmit
        /// </summary>
        EnableStemmingOnResubmit,

        /// <summary>
        /// Add synonyms automatically and resubmit query
        /// </summary>
        AddSynonymsAutomatically
    }
}
