using System;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Verifies that the control to validate has at most a certain number
    /// of characters
    /// </summary>
    public class MaxLengthValidator : InputValidator
    {
        /// <summary>
        /// The maximum length of characters for the control
        /// </summary>
        private int MaxLength { get; set; }

        /// <summary>
        /// Instantiates a new MaxLengthValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        public MaxLengthValidator(Control controlToValidate, int maxLength)
            : base(controlToValidate, "Too many characters have been entered!")
        {
            MaxLength = maxLength;
        }

        /// <summary>
        /// Instantiates a new MaxLengthValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        /// <param name="errorMessage">The error message to render</param>
        public MaxLengthValidator(Control controlToValidate, int maxLength, string errorMessage)
            : base(controlToValidate, errorMessage)
        {
            MaxLength = maxLength;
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
            // value.Length is read before the empty check, so a null value throws here instead of
            // passing.
            int length = value.Length;

            if (String.IsNullOrEmpty(value))
            {
                IsValid = true;
                return;
            }

            // The equality case passes: with MaxLength 5, a length of 5 is valid and 6 is not.
            if (!String.IsNullOrEmpty(value)
                && MaxLength >= length)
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
