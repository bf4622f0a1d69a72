using ValidationAllLowercaseRule = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.AllLowercaseRule;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A JavaScript Validation Rule that validates a field contains all lowercase characters.
    /// </summary>
    public class AllLowercaseRule : AllValidationRules
    {
        /// <summary>
        /// Returns null if ValidationRule holds a different rule type.
        /// </summary>
        protected ValidationAllLowercaseRule AllLowercaseValidationRule
        {
            get { return this.ValidationRule as ValidationAllLowercaseRule; }
            set { this.ValidationRule = value; }
        }

        /// <summary>
        /// Initializes a new instance of the AllLowercaseRule class.
        /// </summary>
        public AllLowercaseRule()
            : base()
        {
            AllLowercaseValidationRule = new ValidationAllLowercaseRule();
        }

        /// <summary>
        /// Initializes a new instance of the AllLowercaseRule class.
        /// </summary>
        /// <param name="errorMessage"></param>
        public AllLowercaseRule(string errorMessage)
        {
            AllLowercaseValidationRule = new ValidationAllLowercaseRule(errorMessage);
        }
    }
}
