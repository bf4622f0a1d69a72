using ValidationDigitsRule = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.DigitsRule;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A JavaScript Validation Rule that validates a field contains digits only.
    /// </summary>
    public class DigitsRule : CoreValidationRules
    {
        /// <summary>
        /// Returns null if ValidationRule holds a different rule type.
        /// </summary>
        protected ValidationDigitsRule DigitsValidationRule
        {
            get { return this.ValidationRule as ValidationDigitsRule; }
            set { this.ValidationRule = value; }
        }

        /// <summary>
        /// Initializes a new instance of the DigitsRule class.
        /// </summary>
        public DigitsRule()
            : base()
        {
            DigitsValidationRule = new ValidationDigitsRule();
        }

        /// <summary>
        /// Initializes a new instance of the DigitsRule class.
        /// </summary>
        /// <param name="errorMessage"></param>
        public DigitsRule(string errorMessage)
        {
            DigitsValidationRule = new ValidationDigitsRule(errorMessage);
        }
    }
}
