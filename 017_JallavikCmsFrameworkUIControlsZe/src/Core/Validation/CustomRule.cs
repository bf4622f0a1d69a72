using System;
using System.Text;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Validation for controls using a custom server handler and/or client javascript function
    /// </summary>
    public class CustomRule : Rule
    {
        private CustomRuleValidatorHandler _handler;
        private string _javascript;
        

        /// <summary>
        /// Protected no param constructor for auto generated code
        /// </summary>
        protected CustomRule()
        { }

        /// <summary>
        /// Initializes a new instance of the CustomRule class
        /// </summary>
        /// <param name="handler">Event handler for server side validation of the control</param>
        /// <param name="errorMessage">Optional - Message to display when validation fails</param>
        public CustomRule(CustomRuleValidatorHandler handler = null, string errorMessage = "", string javascript = "", string contextInfo = "")
            : base(errorMessage)
        {
            // Setting the handler runs its setter, which can switch server validation off when the
            // handler is null.
            this.Handler = handler;
            this.JavascriptFunctionName = javascript;
            this.ContextInfo = contextInfo;
        }

        public CustomRuleValidatorHandler Handler
        {
            get
            {
                return this._handler;
            }

            set
            {
                this._handler = value;
                // The &= only ever turns server validation off: a null handler disables it, and a
                // non-null handler leaves the current setting unchanged rather than turning it
                // back on.
                this.ServerValidationEnabled &= (null != _handler);
            }
        }

        public string JavascriptFunctionName
        {
            get
            {
                return this._javascript ?? string.Empty;
            }

            set
            {
                // Trailing semicolons are trimmed because the name is emitted as a call followed
                // by its own arguments; for example "check;;" becomes "check".
                this._javascript = value != null ? value.TrimEnd(";".ToCharArray()) : string.Empty;
                // Client validation follows the function name: an empty or null name turns it off,
                // any other value turns it on.
                this.ClientValidationEnabled = !string.IsNullOrEmpty(this._javascript);
            }
        }

        public string ContextInfo
        {
            get;
            set;
        }

        /// <summary>
        /// Build a server validator for this class
        /// </summary>
        /// <param name="controlToValidate">Control that contains the value to check</param>
        /// <returns>CustomValidator instance</returns>
        public override InputValidator BuildServerSideValidator(Control controlToValidate)
        {
            return new CustomValidator(controlToValidate, this.Handler, this.ErrorMessage, this.ContextInfo);
        }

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
            // Without a JavaScript function name no script is written at all.
            if (!string.IsNullOrEmpty(this.JavascriptFunctionName))
            {
                // Prepare the variables needed to build the javascript lines
                string errorMessage = System.Web.HttpUtility.JavaScriptStringEncode(this.ErrorMessage ?? string.Empty);
                string contextInfo = (this.ContextInfo ?? string.Empty);
                // A new GUID per call makes the method name unique, so several custom rules on one
                // page or control do not overwrite each other's method.
                string uniqueId = "customRule_" + System.Guid.NewGuid().ToString().Replace("-", "_") + "_";

                // add a new method that has a random suffix (to prevent conflicts since multiple instances of the class can exist)
                sb.AppendLine("$jallavik.validator.addMethod(\""
                    + uniqueId + JavascriptFunctionName.Replace('.', '_') + "\"" +
                    ", function (value, element, errorMessage, contextInfo) {");
                // The function is resolved from window at run time, so it must be reachable there;
                // the message is encoded for a script string and the context text is inserted
                // between double quotes as given.
                sb.AppendLine("    return window." + this.JavascriptFunctionName + "(value, element, \"" + errorMessage + "\", \"" + contextInfo + "\");");
                sb.AppendLine("}, \"" + errorMessage + "\");");

                sb.AppendLine(Environment.NewLine);

                // create the "rule" JSON object to add onto the form element
                sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", this.ClientID, GetClientSideGroupValidationString()));
                sb.AppendLine("{");
                

                sb.AppendLine(string.Format("    {0}: true,", uniqueId + JavascriptFunctionName.Replace('.', '_')));

                // Add the error messages
                sb.AppendLine("    messages:");
                sb.AppendLine("    {");
                sb.AppendLine("        " + uniqueId + "" + ": \"" + (errorMessage ?? string.Empty) + "\"");
                sb.AppendLine("    }");

                sb.AppendLine("});");
            }
        }

        public override Rule Clone()
        {
            // Passing the JavaScript name through the constructor reapplies the setters, so client
            // and server enablement are recomputed from the copied values.
            CustomRule cloned = new CustomRule(this.Handler, this.ErrorMessage, this.JavascriptFunctionName, this.ContextInfo);

            return base.Clone(cloned);
        }
    }
}
