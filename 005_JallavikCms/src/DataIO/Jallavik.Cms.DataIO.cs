namespace Jallavik.Cms.DataIO {
    /// <summary>
    /// Provides data operations for locales.
    /// </summary>
    public interface ILocaledal {
        
        /// <summary>
        /// Returns a language id for the content, given a preferred language.
        /// </summary>
        int GetContentLanguage(long contentId, int preferredLanguageId);
    }
}
