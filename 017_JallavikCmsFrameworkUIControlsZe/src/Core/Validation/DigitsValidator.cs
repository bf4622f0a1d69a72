using System;
using System.Web.UI;
using System.Text.RegularExpressions;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Verifies that only numbers are submitted
    /// </summary>
    public class DigitsValidator : InputValidator
    {
        /// <summary>
        /// Instantiates a new DigitsValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        public DigitsValidator(Control controlToValidate)
            : base(controlToValidate, "Please enter a valid Digits value.")
        { }

        /// <summary>
        /// Instantiates a new DigitsValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        /// <param name="errorMessage">The error message to render</param>
        public DigitsValidator(Control controlToValidate, string errorMessage)
            : base(controlToValidate, errorMessage)
        { }

        /// <summary>
        /// Performs validation; ensures it is a number
        /// </summary>
        public override void Validate()
        {
            if (!Enabled)
            {
                // When disabled, IsValid keeps its previous value.
                return;
            }

            string value = base.GetControlValue(null);
            // \d also matches non-ASCII Unicode digits, so this is looser than 0-9. An empty value
            // passes separately because + needs at least one digit.
            var pattern = new Regex(@"^\d+$");
            if (String.IsNullOrEmpty(value)
                || pattern.IsMatch(value))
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
