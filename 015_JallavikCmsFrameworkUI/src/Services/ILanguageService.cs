namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// Returns a numeric language id, not a culture name.
    /// </summary>
    public interface ILanguageService
    {
        /// <summary>
        /// Get Content Languages Based on the browser's current language
        /// </summary>
        int GetContentLanguage();
    }
}
