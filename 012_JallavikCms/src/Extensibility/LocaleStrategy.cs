/*
 * Lets a subclass choose which locale a request uses and react before and after a locale is added,
 * edited, enabled, disabled or deleted. All bodies are empty; the lifecycle hooks each take a
 * LocaleData and a CmsEventArgs.
 */
using System.Web;

using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.BusinessObjects.Localization;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Handles Jallavik CMS locale events for strategies.
    /// </summary>
    public abstract class LocaleStrategy : StrategyBase
    {
        /// <summary>
        /// Because requestedLocale is passed by ref, an override can replace it with another
        /// LocaleData and the caller sees the new value; the default body leaves it unchanged. The
        /// override also gets the HTTP request, a cookie and the ILocaleManager sender to decide
        /// from.
        /// </summary>
        public virtual void DetermineRequestedLocale(
            HttpRequest request,
            HttpCookie cookie,
            ref LocaleData requestedLocale,
            ILocaleManager sender,
            CmsEventArgs eventArgs)
        { }

        public virtual void OnBeforeAddLocale(LocaleData localeData, CmsEventArgs eventArgs) { }
        public virtual void OnAfterAddLocale(LocaleData localeData, CmsEventArgs eventArgs) { }

        public virtual void OnBeforeEditLocale(LocaleData localeData, CmsEventArgs eventArgs) { }
        public virtual void OnAfterEditLocale(LocaleData localeData, CmsEventArgs eventArgs) { }

        public virtual void OnBeforeEnableLocale(LocaleData localeData, CmsEventArgs eventArgs) { }
        public virtual void OnAfterEnableLocale(LocaleData localeData, CmsEventArgs eventArgs) { }

        public virtual void OnBeforeDisableLocale(LocaleData localeData, CmsEventArgs eventArgs) { }
        public virtual void OnAfterDisableLocale(LocaleData localeData, CmsEventArgs eventArgs) { }

        public virtual void OnBeforeDeleteLocale(LocaleData localeData, CmsEventArgs eventArgs) { }
        public virtual void OnAfterDeleteLocale(LocaleData localeData, CmsEventArgs eventArgs) { }
    }
}
