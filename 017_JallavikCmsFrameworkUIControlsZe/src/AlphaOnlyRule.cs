using ValidationAlphaOnlyRule = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.AlphaOnlyRule;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A JavaScript Validation Rule that validates that a field contains Alpha characters only. This means a-z and A-Z.
    /// </summary>
    public class AlphaOnlyRule : CoreValidationRules
    {
        /// <summary>
        /// Returns null if ValidationRule is not an alpha-only rule, so setters elsewhere must keep
        /// the type consistent.
        /// </summary>
        protected ValidationAlphaOnlyRule AlphaOnlyValidationRule
        {
            get { return this.ValidationRule as ValidationAlphaOnlyRule; }
            set { this.ValidationRule = value; }
        }

        /// <summary>
        /// Initializes a new instance of the AlphaOnlyRule class.
        /// </summary>
        public AlphaOnlyRule()
            : base()
        {
            AlphaOnlyValidationRule = new ValidationAlphaOnlyRule();
        }

        /// <summary>
        /// Initializes a new instance of the AlphaOnlyRule class.
        /// </summary>
        /// <param name="errorMessage"></param>
        public AlphaOnlyRule(string errorMessage)
        {
            AlphaOnlyValidationRule = new ValidationAlphaOnlyRule(errorMessage);
        }

    }
}
