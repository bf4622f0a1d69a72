namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// How the words of a search are combined.
    /// </summary>
    public enum SearchTypes
    {
        /// <summary>
        /// Explicit values set how the search words are combined.
        /// </summary>
        OrWords = 0,
        AndWords = 1,
        ExactPhrase = 2
    }
}
