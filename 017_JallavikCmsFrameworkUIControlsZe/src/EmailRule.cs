/*
 * Wraps a Core.Validation.EmailRule, optionally given an error message, as this rule's
 * ValidationRule. The typed property casts back with "as", so it yields null if ValidationRule
 * holds another type.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public class EmailRule : AllValidationRules
    {
        protected Core.Validation.EmailRule EmailValidationRule
        {
            get { return this.ValidationRule as Core.Validation.EmailRule; }
            set { this.ValidationRule = value; }
        }

        public EmailRule()
        {
            this.EmailValidationRule = new Core.Validation.EmailRule();
        }

        public EmailRule(string errorMessage)
        {
            this.EmailValidationRule = new Core.Validation.EmailRule(errorMessage);
        }
    }
}
