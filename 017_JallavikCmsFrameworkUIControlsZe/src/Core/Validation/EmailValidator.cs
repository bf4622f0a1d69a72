/*
 * Accepts a control's value when it is empty or matches one email address; EmailListValidator
 * reuses the same pattern for each item.
 */
using System;
using System.Text.RegularExpressions;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Server side check of EmailRule: an empty value or one email address.
    /// </summary>
    public class EmailValidator : InputValidator
    {
        internal static readonly Regex EmailPattern = new Regex(@"^[^@\s]+@[^@\s]+\.[^@\s]+$");

        public EmailValidator(Control controlToValidate, string errorMessage)
            : base(controlToValidate, errorMessage)
        { }

        public override void Validate()
        {
            if (!Enabled)
            {
                return;
            }

            string value = base.GetControlValue(null);
            IsValid = String.IsNullOrEmpty(value) || EmailPattern.IsMatch(value);
        }
    }
}
