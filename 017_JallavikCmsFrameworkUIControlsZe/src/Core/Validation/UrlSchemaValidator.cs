using System;
using System.Linq;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Server side check of UrlSchemaRule: an empty value, or a URL whose schema is one of the
    /// allowed ones; an empty entry in the list allows every schema.
    /// </summary>
    public class UrlSchemaValidator : InputValidator
    {
        private readonly string[] allowedSchemas;

        public UrlSchemaValidator(Control controlToValidate, string[] allowedSchemas, string errorMessage)
            : base(controlToValidate, errorMessage)
        {
            this.allowedSchemas = allowedSchemas;
        }

        public override void Validate()
        {
            if (!Enabled)
            {
                return;
            }

            string value = base.GetControlValue(null);
            if (String.IsNullOrEmpty(value) || this.allowedSchemas.Any(schema => schema.Trim().Length == 0))
            {
                IsValid = true;
                return;
            }
            int colon = value.IndexOf(':');
            string schema = colon > 0 ? value.Substring(0, colon) : string.Empty;
            IsValid = this.allowedSchemas.Any(allowed => string.Equals(allowed.Trim(), schema, StringComparison.OrdinalIgnoreCase));
        }
    }
}
