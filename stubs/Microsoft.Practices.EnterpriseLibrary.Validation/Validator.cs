// Stand-in for Microsoft.Practices.EnterpriseLibrary.Validation (Enterprise Library Validation
// Application Block): the base of every validator, written from the parts' calls.
namespace Microsoft.Practices.EnterpriseLibrary.Validation
{
    /// <summary>Checks a value and reports failures into a <see cref="ValidationResults"/>.</summary>
    public abstract class Validator
    {
        private string messageTemplate;

        /// <summary>The failure text; {0} is the value, {1} the key.</summary>
        public string MessageTemplate
        {
            get { return messageTemplate ?? DefaultMessageTemplate; }
            set { messageTemplate = value; }
        }

        /// <summary>The text used when no template was given.</summary>
        protected abstract string DefaultMessageTemplate { get; }

        /// <summary>
        /// Checks <paramref name="objectToValidate"/>; <paramref name="currentTarget"/> is the object
        /// that holds it and <paramref name="key"/> its name.
        /// </summary>
        public abstract void DoValidate(object objectToValidate, object currentTarget, string key, ValidationResults validationResults);

        protected virtual string GetMessage(object objectToValidate, string key)
        {
            return string.Format(System.Globalization.CultureInfo.CurrentCulture, MessageTemplate, objectToValidate, key);
        }

        protected void LogValidationResult(ValidationResults validationResults, string message, object target, string key)
        {
            validationResults.AddResult(new ValidationResult(message, target, key, null, this));
        }
    }
}
