using System;
using System.Text;
using System.Text.RegularExpressions;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Validation for a control that contains text
    /// </summary>
    public class RegexRule : Rule
    {
        private Regex _serverRegex;
        private string _clientRegex;

        /// <summary>
        /// Protected no param constructor for auto generated code
        /// </summary>
        protected RegexRule()
        { }

        /// <summary>
        /// Initializes a new instance of the RegexRule class
        /// </summary>
        /// <param name="serverRegex">Regular expression to use on the server side</param>
        /// <param name="clientRegex">Regular expression to use on the client side</param>
        public RegexRule(Regex serverRegex, string clientRegex)
        {
            this._serverRegex = serverRegex;
            this._clientRegex = clientRegex;
        }

        /// <summary>
        /// Initializes a new instance of the RegexRule class
        /// </summary>
        /// <param name="serverRegex">Regular expression to use on the server side</param>
        /// <param name="clientRegex">Regular expression to use on the client side</param>
        /// <param name="errorMessage">Error message to display when validation fails</param>
        public RegexRule(Regex serverRegex, string clientRegex, string errorMessage) : base(errorMessage)
        {
            this._serverRegex = serverRegex;
            this._clientRegex = clientRegex;
        }

        /// <summary>
        /// Gets or sets the server regular expression
        /// </summary>
        public Regex ServerRegex
        {
            get
            {
                return this._serverRegex;
            }

            set
            {
                this._serverRegex = value;
            }
        }

        /// <summary>
        /// Gets or sets the client regular expression
        /// </summary>
        public string ClientRegex
        {
            get
            {
                return this._clientRegex;
            }

            set
            {
                this._clientRegex = value;
            }
        }

        /// <summary>
        /// Build a server validator for this class
        /// </summary>
        /// <param name="controlToValidate">Control that contains the value to check</param>
        /// <returns>RegexValidator instance</returns>
        public override InputValidator BuildServerSideValidator(System.Web.UI.Control controlToValidate)
        {
            return new RegexValidator(controlToValidate, this._serverRegex, this.ErrorMessage);
        }

        /// <summary>
        /// Several regex rules may sit on one control; each gets its own client method name.
        /// </summary>
        public override Boolean PreventCopiesOfThisTypeOnAControl
        {
            get { return false; }
        }

        /// <summary>
        /// Build a client side validator for this class
        /// </summary>
        /// <param name="sb">String builder</param>
        public override void BuildClientSideValidator(StringBuilder sb)
        {
            String uniqueSeed = String.Empty;
            // Whitespace-only client patterns produce no script, so the rule then only checks on
            // the server.
            if (!String.IsNullOrEmpty(this.ClientRegex) && this.ClientRegex.Trim().Length > 0)
            {
                // The GUID without hyphens forms the method name suffix, e.g. regexp_ followed by
                // 32 hex digits, so each rule registers a distinct method.
                uniqueSeed = System.Guid.NewGuid().ToString().Replace("-", "");
                sb.AppendLine(String.Format("$jallavik.validator.addMethod(\"regexp_{0}\" ,function (value, element, regexp )", uniqueSeed));

                sb.AppendLine("{ ");
                //This section of the code is cloned from JQUERY Validation http://docs.jquery.com/Plugins/Validation
                sb.AppendLine("    if(regexp.constructor != RegExp)");
                sb.AppendLine("    {");
                sb.AppendLine("        regexp = new RegExp(regexp);");
                sb.AppendLine("    }");
                sb.AppendLine("    else");
                sb.AppendLine("    { ");
                sb.AppendLine("        if (regexp.global)");
                sb.AppendLine("        { ");
                // A global RegExp keeps lastIndex between test calls, so it is reset to 0 or a
                // second test on the same pattern could start mid-string and fail.
                sb.AppendLine("            regexp.lastIndex = 0;");
                sb.AppendLine("        }");
                sb.AppendLine("    } ");
                // Empty optional fields pass, matching the server validator, which also accepts
                // empty values.
                sb.AppendLine("    return this.optional(element) || regexp.test(value);");
                sb.AppendLine(" }, \"" + EscapeForScript(this.ErrorMessage) + "\");");

                sb.AppendLine(Environment.NewLine);

                sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", this.ClientID, GetClientSideGroupValidationString()));
                sb.AppendLine("{");
                // The client pattern is written as a raw script expression, so it must be valid
                // JavaScript such as a /.../ literal or a quoted string.
                sb.AppendLine(string.Format("    regexp_{0}: {1},", uniqueSeed, this.ClientRegex));
                sb.AppendLine("    messages:");
                sb.AppendLine("    {");
                sb.AppendLine(string.Format("        regexp: \"{0}\"", EscapeForScript(this.ErrorMessage)));
                sb.AppendLine("    }");
                sb.AppendLine("});");
            }
        }

        private static string EscapeForScript(string value)
        {
            if (value == null)
            {
                return String.Empty;
            }

            StringBuilder escaped = new StringBuilder(value.Length);
            foreach (char c in value)
            {
                if (c == '\\' || c == '"' || c == '\'')
                {
                    escaped.Append('\\').Append(c);
                }
                else if (c < ' ' || c == '\u2028' || c == '\u2029')
                {
                    escaped.Append("\\u").Append(((int)c).ToString("x4"));
                }
                else
                {
                    escaped.Append(c);
                }
            }

            return escaped.ToString();
        }

        public override Rule Clone()
        {
            // The error message is not passed here; the base clone is relied on to copy it.
            RegexRule cloned = new RegexRule(this.ServerRegex, this.ClientRegex);

            return base.Clone(cloned);
        }
    }
}
