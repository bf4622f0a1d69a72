/*
 * Checks a card number taken from the bound control and sets IsValid. The checks run in order:
 * format, then digit count, then the Luhn checksum. Empty input passes, and a disabled validator
 * leaves IsValid untouched.
 */
using System;
using System.Web.UI;
using System.Text.RegularExpressions;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Ensures a credit card number follows the guidelines of the
    /// major credit card providers.
    /// </summary>
    public class CreditCardValidator : InputValidator
    {
        /// <summary>
        /// Instantiates a new CreditCardValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        public CreditCardValidator(Control controlToValidate)
            : base(controlToValidate, "Please enter a valid Credit Card number.")
        { }

        /// <summary>
        /// Instantiates a new CreditCardValidator
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        /// <param name="errorMessage">The error message to render</param>
        public CreditCardValidator(Control controlToValidate, string errorMessage)
            : base(controlToValidate, errorMessage)
        { }
               
        public override void Validate()
        {
            if (!Enabled)
            {
                return;
            }

            string value = base.GetControlValue(null);

            if (String.IsNullOrEmpty(value))
            {
                IsValid = true;
                return;
            }

            // Input made only of whitespace fails, unlike an empty value, which passes.
            if (String.IsNullOrEmpty(value.Trim()))
            {
                IsValid = false;
                return;
            }

            // Any character other than a digit, space or hyphen fails the value.
            var pattern = new Regex(@"[^0-9 -]+");
            if (pattern.IsMatch(value))
            {
                IsValid = false;
                return;
            }

            int sum = 0;
            int digit = 0;
            bool doubled = false;
            Regex replace = new Regex(@"\D");
            // Spaces and hyphens are stripped, so "4111 1111 1111 1111" becomes 16 digits before
            // the length check.
            value = replace.Replace(value, "");

            if (value.Length < 13 || value.Length > 16)
            {
                IsValid = false;
                return;
            }

            // Walking from the rightmost digit, every second digit is doubled; e.g.
            // "4111111111111111" gives doubled 8+2×7=22 plus undoubled 8, sum 30, which is valid.
            for (int i = value.Length - 1; i >= 0; i--)
            {
                int.TryParse(value.Substring(i, 1), out digit);
                if (doubled)
                {
                    // A doubled digit above 9 is reduced by 9, e.g. 7 becomes 14, then 5.
                    if ((digit = digit * 2) > 9)
                    {
                        digit -= 9;
                    }
                }
                sum += digit;
                doubled = !doubled;
            }
            IsValid = (sum % 10 == 0);
        }
    }
}
