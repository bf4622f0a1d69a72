using System.Text.RegularExpressions;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Server side validation of a control
    /// </summary>
    public class RegexValidator : InputValidator
    {
        /// <summary>
        /// Initializes a new instance of the RegexValidator class
        /// </summary>
        /// <param name="controlToValidate">Control that contains the value to check</param>
        /// <param name="serverRegex">Regular expression to run on the server</param>
        public RegexValidator(Control controlToValidate, Regex serverRegex) : base(controlToValidate, "Value is invalid!")
        {
            // Without a message argument the validator reports "Value is invalid!".
            this.ServerRegex = serverRegex;
        }

        /// <summary>
        /// Initializes a new instance of the RegexValidator class
        /// </summary>
        /// <param name="controlToValidate">Control that contains the value to check</param>
        /// <param name="serverRegex">Regular expression to run on the server</param>
        /// <param name="errorMessage">Message to display when validation fails</param>
        public RegexValidator(Control controlToValidate, Regex serverRegex, string errorMessage) : base(controlToValidate, errorMessage)

        {
            this.ServerRegex = serverRegex;
        }

        /// <summary>
        /// Gets or sets the server regular expression
        /// </summary>
        public Regex ServerRegex
        {
            get;
            set;
        }

        /// <summary>
        /// Do the validation
        /// </summary>
        public override void Validate()
        {
            // A disabled validator returns without touching IsValid, so it keeps whatever value it
            // had.
            if (!this.Enabled)
            {
                return;
            }

            string checkValue = GetControlValue();

            // Empty values and a missing pattern both count as valid; emptiness is left to a
            // required rule.
            this.IsValid = string.IsNullOrEmpty(checkValue) || this.ServerRegex == null || this.ServerRegex.IsMatch(checkValue);
        }
    }
}
