using System.Globalization;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// A validated input whose text is read and written in a culture (dates and numbers).
    /// </summary>
    public abstract class CultureSensitiveValidatingInputBase<T, K, V>
        : ValidatingInputBase<T, K, V>
        where T : class
        where K : AllValidationRules
    {
        private CultureInfo overrideDefaultCulture;

        /// <summary>
        /// The culture of the field's text; the current culture unless one is set.
        /// </summary>
        public virtual CultureInfo OverrideDefaultCulture
        {
            get { return overrideDefaultCulture ?? CultureInfo.CurrentCulture; }
            set { overrideDefaultCulture = value; }
        }

        /// <summary>
        /// Hands the field's culture to its rules (DateRule.GetGetCultureInfo).
        /// </summary>
        protected CultureInfo GetCultureInfoHandler()
        {
            return OverrideDefaultCulture;
        }
    }
}
