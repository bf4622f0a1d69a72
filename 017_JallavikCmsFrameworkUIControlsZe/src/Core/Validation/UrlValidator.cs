using System;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Server side check of UrlRule: an empty value or an absolute URL.
    /// </summary>
    public class UrlValidator : InputValidator
    {
        public UrlValidator(Control controlToValidate, string errorMessage)
            : base(controlToValidate, errorMessage)
        { }

        public override void Validate()
        {
            if (!Enabled)
            {
                return;
            }

            string value = base.GetControlValue(null);
            Uri uri;
            IsValid = String.IsNullOrEmpty(value) || Uri.TryCreate(value, UriKind.Absolute, out uri);
        }
    }
}
