using System;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Validates that all text is uppercase
    /// </summary>
    public class AllUppercaseValidator : InputValidator
    {
        /// <summary>
        /// Instantiates a new AllUppercaseValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        public AllUppercaseValidator(Control controlToValidate)
            : base(controlToValidate, "Please enter all Uppercase characters.")
        { }

        /// <summary>
        /// Instantiates a new AllUppercaseValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        /// <param name="errorMessage">The error message to render</param>
        public AllUppercaseValidator(Control controlToValidate, string errorMessage)
            : base(controlToValidate, errorMessage)
        { }

        /// <summary>
        /// Performs validation; ensures the text doesn't have any lowercase characters
        /// </summary>
        public override void Validate()
        {
            if (!Enabled)
            {
                // When disabled, IsValid keeps its previous value.
                return;
            }

            string value = base.GetControlValue(null);
            // An empty value passes. ToUpper uses the current culture, and text with no letters
            // also passes.
            if (String.IsNullOrEmpty(value)
                || value == value.ToUpper())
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
