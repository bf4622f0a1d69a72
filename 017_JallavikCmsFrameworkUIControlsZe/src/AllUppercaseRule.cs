using ValidationAllUppercaseRule = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.AllUppercaseRule;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A JavaScript Validation Rule that validates a field contains all uppercase characters.
    /// </summary>
    public class AllUppercaseRule : AllValidationRules
    {
        /// <summary>
        /// Returns null if ValidationRule holds a different rule type.
        /// </summary>
        protected ValidationAllUppercaseRule AllUppercaseValidationRule
        {
            get { return this.ValidationRule as ValidationAllUppercaseRule; }
            set { this.ValidationRule = value; }
        }

        /// <summary>
        /// Initializes a new instance of the AllUppercaseRule class.
        /// </summary>
        public AllUppercaseRule()
            : base()
        {
            AllUppercaseValidationRule = new ValidationAllUppercaseRule();
        }

        /// <summary>
        /// Initializes a new instance of the AllUppercaseRule class.
        /// </summary>
        /// <param name="errorMessage"></param>
        public AllUppercaseRule(string errorMessage)
        {
            AllUppercaseValidationRule = new ValidationAllUppercaseRule(errorMessage);
        }
    }
}
