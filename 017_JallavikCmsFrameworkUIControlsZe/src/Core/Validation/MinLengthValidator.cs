using System;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Verifies that the control to validate has at least a 
    /// certain number of characters.
    /// </summary>
    public class MinLengthValidator : InputValidator
    {
        /// <summary>
        /// The minimum length of the control
        /// </summary>
        private int MinLength { get; set; }

        /// <summary>
        /// Instantiates a new MinLengthValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        public MinLengthValidator(Control controlToValidate, int minLength)
            : base(controlToValidate, "More characters are required!")
        {
            this.MinLength = minLength;
        }

        /// <summary>
        /// Instantiates a new MinLengthValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        /// <param name="errorMessage">The error message to render</param>
        public MinLengthValidator(Control controlToValidate, int minLength, string errorMessage)
            : base(controlToValidate, errorMessage)
        {
            this.MinLength = minLength;
        }

        /// <summary>
        /// Performs the validation
        /// </summary>
        public override void Validate()
        {
            if (!Enabled)
            {
                return;
            }

            string value = base.GetControlValue(null);
            // A null value throws here before the empty check can treat it as valid.
            int length = value.Length;

            if (String.IsNullOrEmpty(value))
            {
                IsValid = true;
                return;
            }

            // An empty field passes even when MinLength is greater than 0; with MinLength 3, "ab"
            // fails and "abc" passes.
            if (!String.IsNullOrEmpty(value)
                && MinLength <= length)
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
