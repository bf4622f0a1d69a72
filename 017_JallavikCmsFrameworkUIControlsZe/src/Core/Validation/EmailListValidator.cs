using System;
using System.Linq;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Server side check of EmailListRule: an empty value or email addresses separated by the
    /// rule's delimiter.
    /// </summary>
    public class EmailListValidator : InputValidator
    {
        private readonly string delimiter;

        public EmailListValidator(Control controlToValidate, string delimiter, string errorMessage)
            : base(controlToValidate, errorMessage)
        {
            this.delimiter = delimiter;
        }

        public override void Validate()
        {
            if (!Enabled)
            {
                return;
            }

            string value = base.GetControlValue(null);
            IsValid = String.IsNullOrEmpty(value)
                || value.Split(new[] { this.delimiter }, StringSplitOptions.None).All(email => EmailValidator.EmailPattern.IsMatch(email.Trim()));
        }
    }
}
