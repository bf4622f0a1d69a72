/*
 * Exposes a Core.Validation.MinLengthRule as this rule's ValidationRule, with an optional limit
 * and error message. MinLength reads and writes the wrapped rule directly.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public class MinLengthRule : CoreValidationRules
    {
        protected Core.Validation.MinLengthRule MinLengthValidationRule
        {
            get { return this.ValidationRule as Core.Validation.MinLengthRule; }
            set { this.ValidationRule = value; }
        }

        public MinLengthRule()
        {
            // With no argument the wrapped rule is created with a minimum length of 0.
            this.MinLengthValidationRule = new Core.Validation.MinLengthRule(0);
        }

        public MinLengthRule(int minLength)
        {
            this.MinLengthValidationRule = new Core.Validation.MinLengthRule(minLength);
        }

        public MinLengthRule(int minLength, string errorMessage)
        {
            this.MinLengthValidationRule = new Core.Validation.MinLengthRule(minLength, errorMessage);
        }

        /// <summary>
        /// Goes through the "as" cast, so if ValidationRule holds another type the cast yields null
        /// and the access throws NullReferenceException.
        /// </summary>
        public int MinLength
        {
            get { return this.MinLengthValidationRule.MinLength; }
            set { this.MinLengthValidationRule.MinLength = value; }
        }
    }
}
