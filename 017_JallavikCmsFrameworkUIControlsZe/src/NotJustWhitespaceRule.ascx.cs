/*
 * Wraps a Core.Validation.NotJustWhitespaceRule as a rule control; each constructor creates one,
 * optionally with a custom error message, and stores it in the inherited ValidationRule.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public class NotJustWhitespaceRule : AllValidationRules
    {
        protected Core.Validation.NotJustWhitespaceRule NotJustWhitespaceValidationRule
        {
            // Returns null when ValidationRule holds another rule type.
            get { return ValidationRule as Core.Validation.NotJustWhitespaceRule; }
            set { ValidationRule = value; }
        }

        public NotJustWhitespaceRule()
        {
            NotJustWhitespaceValidationRule = new Core.Validation.NotJustWhitespaceRule();
        }

        public NotJustWhitespaceRule( string errorMessage )
        {
            NotJustWhitespaceValidationRule = new Core.Validation.NotJustWhitespaceRule( errorMessage );
        }
    }
}
