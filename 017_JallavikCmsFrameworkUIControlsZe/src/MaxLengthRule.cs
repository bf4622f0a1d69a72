/*
 * Exposes a Core.Validation.MaxLengthRule as this rule's ValidationRule, with an optional limit
 * and error message. MaxLength reads and writes the wrapped rule directly.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public class MaxLengthRule : CoreValidationRules
    {
        protected Core.Validation.MaxLengthRule MaxLengthValidationRule
        {
            get { return this.ValidationRule as Core.Validation.MaxLengthRule; }
            set { this.ValidationRule = value; }
        }

        public MaxLengthRule()
        {
            // With no argument the wrapped rule is created with a maximum length of 0.
            this.MaxLengthValidationRule = new Core.Validation.MaxLengthRule(0);
        }

        public MaxLengthRule(int maxLength)
        {
            this.MaxLengthValidationRule = new Core.Validation.MaxLengthRule(maxLength);
        }

        public MaxLengthRule(int maxLength, string errorMessage)
        {
            this.MaxLengthValidationRule = new Core.Validation.MaxLengthRule(maxLength, errorMessage);
        }

        /// <summary>
        /// Goes through the "as" cast, so if ValidationRule holds another type the cast yields null
        /// and the access throws NullReferenceException.
        /// </summary>
        public int MaxLength
        {
            get { return this.MaxLengthValidationRule.MaxLength; }
            set { this.MaxLengthValidationRule.MaxLength = value; }
        }
    }
}
