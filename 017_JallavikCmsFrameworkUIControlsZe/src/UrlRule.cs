using ValidationUrlRule = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.UrlRule;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A JavaScript Validation Rule that validates a field contains a URL.
    /// </summary>
    public class UrlRule : AllValidationRules
    {
        /// <summary>
        /// Returns null if ValidationRule holds a different rule type.
        /// </summary>
        protected ValidationUrlRule UrlValidationRule
        {
            get { return this.ValidationRule as ValidationUrlRule; }
            set { this.ValidationRule = value; }
        }

        /// <summary>
        /// Initializes a new instance of the UrlRule class.
        /// </summary>
        public UrlRule()
            : base()
        {
            UrlValidationRule = new ValidationUrlRule();
        }

        /// <summary>
        /// Initializes a new instance of the UrlRule  class.
        /// </summary>
        /// <param name="errorMessage"></param>
        public UrlRule(string errorMessage)
        {
            UrlValidationRule = new ValidationUrlRule(errorMessage);
        }
    }
}
