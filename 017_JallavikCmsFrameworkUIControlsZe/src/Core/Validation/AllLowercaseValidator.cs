using System;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Validates that all text is lowercase
    /// </summary>
    public class AllLowercaseValidator : InputValidator
    {
        /// <summary>
        /// Instantiates a new AllLowercaseValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        public AllLowercaseValidator(Control controlToValidate)
            : base(controlToValidate, "Please enter all Lowercase characters.")
        { }

        /// <summary>
        /// Instantiates a new AllLowercaseValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        /// <param name="errorMessage">The error message to render</param>
        public AllLowercaseValidator(Control controlToValidate, string errorMessage)
            : base(controlToValidate, errorMessage)
        { }

        /// <summary>
        /// Performs validation; ensures the text doesn't have any uppercase characters
        /// </summary>
        public override void Validate()
        {
            if (!Enabled)
            {
                // When disabled, IsValid is left as it was and is not reset.
                return;
            }
            string value = base.GetControlValue(null);
            // An empty value passes, so a required check must come from another validator. ToLower
            // uses the current culture, and text with no letters, such as "123", also passes.
            if (String.IsNullOrEmpty(value)
                || value == value.ToLower())
            {
                IsValid = true;
            }
            else
            {
                IsValid = false;
            }
        }
    }
}
