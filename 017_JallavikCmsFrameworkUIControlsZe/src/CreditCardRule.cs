using ValidationCreditCardRule = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.CreditCardRule;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A JavaScript Validation Rule that validates a field contains a credit card number.
    /// </summary>
    public class CreditCardRule : CoreValidationRules
    {
        /// <summary>
        /// Returns null if ValidationRule holds a different rule type.
        /// </summary>
        protected ValidationCreditCardRule CreditCardValidationRule
        {
            get { return this.ValidationRule as ValidationCreditCardRule; }
            set { this.ValidationRule = value; }
        }

        /// <summary>
        /// Initializes a new instance of the CreditCardRule class.
        /// </summary>
        public CreditCardRule()
            : base()
        {
            CreditCardValidationRule = new ValidationCreditCardRule();
        }

        /// <summary>
        /// Initializes a new instance of the CreditCardRule class.
        /// </summary>
        /// <param name="errorMessage"></param>
        public CreditCardRule(string errorMessage)
        {
            CreditCardValidationRule = new ValidationCreditCardRule(errorMessage);
        }
    }
}
