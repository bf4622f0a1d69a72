namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    using System.Text;

    /// <summary>
    /// Jallavik Url Schema Validation Rule
    /// </summary>
    public class UrlSchemaRule : Rule
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="UrlSchemaRule"/> class with default values.
        /// </summary>
        public UrlSchemaRule() 
        { 
        }

        /// <summary>
        /// Initializes a new instance of the UrlSchemaRule class with a given list of AllowedSchemas.
        /// </summary>
        /// <param name="allowedschemas">A comma separated list of schemas allowed.</param>
        public UrlSchemaRule(string allowedschemas)
        {
            this.AllowedSchemas = allowedschemas;
        }

        /// <summary>
        /// Initializes a new instance of the UrlSchemaRule class with a given list of AllowedSchemas 
        /// and a specific error message.
        /// </summary>
        /// <param name="allowedschemas">A comma separated list of schemas allowed.</param>
        /// <param name="errorMessage">The error message to display.</param>
        public UrlSchemaRule(string allowedschemas, string errorMessage) 
            : base(errorMessage)
        {
            this.AllowedSchemas = allowedschemas;
        }

        /// <summary>
        /// Gets or sets the list of allowed schemas for a Url. An empty string means "all schemas" are acceptable.    
        /// </summary>
        public string AllowedSchemas
        {
            get;
            set;
        }

        private string[] AllowedSchemaList
        {
            get 
            {
                // Splits on commas without trimming. For "http, https" the server validator
                // receives "http" and " https".
                if (!string.IsNullOrEmpty(this.AllowedSchemas))
                {
                    return this.AllowedSchemas.Split(',');
                }

                // Null or empty yields a single empty entry, which the documentation above treats
                // as allowing every schema.
                return new string[] { string.Empty }; 
            }
        }

        /// <summary>
        /// Builds the server side validator for this rule
        /// </summary>
        /// <param name="controlToValidate">The control to perform server side validation on.</param>
        /// <returns>the server side validator.</returns>
        public override Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.InputValidator BuildServerSideValidator(
            System.Web.UI.Control controlToValidate)
        {
            return new UrlSchemaValidator(controlToValidate, this.AllowedSchemaList, this.ErrorMessage);
        }

        /// <summary>
        /// Builds the client side validator.
        /// </summary>
        /// <param name="sb">The string Builder instance to build the validator on.</param>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override void BuildClientSideValidator(StringBuilder sb)
        {
            sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", this.ClientID, this.GetClientSideGroupValidationString()));
            sb.AppendLine("{");
            StringBuilder sbSchemas = new StringBuilder();
            // Builds the client list joined with "|" and trimmed. For "http, https" this gives
            // "http|https". Unlike the server list, these entries are trimmed.
            foreach (string schema in this.AllowedSchemaList)
            {
                if (sbSchemas.Length > 0)
                {
                    sbSchemas.Append("|");
                }
                sbSchemas.Append(schema.Trim());
            }

            sb.AppendLine(string.Format("    urlSchema: \"{0}\", ", sbSchemas.ToString()));
            sb.AppendLine("    messages:");
            sb.AppendLine("    {");
            // The message is encoded for a JavaScript string, so it may contain double quotes.
            sb.AppendLine(string.Format("        urlSchema: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(this.ErrorMessage)));
            sb.AppendLine("    }");
            sb.AppendLine("});");
        }

        /// <summary>
        /// Clones the URL Schema Validation Rule.
        /// </summary>
        /// <returns>The URL Schema Rule</returns>
        public override Rule Clone()
        {
            UrlSchemaRule urlSchemaRule = new UrlSchemaRule();
            urlSchemaRule.AllowedSchemas = this.AllowedSchemas;
            return this.Clone(urlSchemaRule);
        }
    }
}
