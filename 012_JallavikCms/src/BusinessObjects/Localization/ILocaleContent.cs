namespace Jallavik.Cms.BusinessObjects.Localization
{
    using System.Collections.Generic;

    /// <summary>
    /// Defines methods for managing the fallback locales of content.
    /// </summary>
    public interface ILocaleContent : ICmsObject
    {
        /// <summary>
        /// Gets the fallback locale ids of content, in the order they are stored.
        /// </summary>
        List<int> GetContentFallbackLocales(long contentId);
        void SetContentFallbackLocales(long id, List<int> locales);
        bool IsContentUsingFallbackLocales(long id);
        void DisableContentFallbackLocales(long id);
    }
}
