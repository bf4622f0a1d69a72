using System;
using System.Text;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Specifies that the control value cannot consists of just whitespace.
    /// </summary>
    public class NotJustWhitespaceRule : Rule
    {
        #region -- Constructors --

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.NotJustWhitespaceRule class.
        /// </summary>
        public NotJustWhitespaceRule() : base() 
        {
        }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.NotJustWhitespaceRule class.
        /// </summary>
        /// <param name="errorMessage">The error message to display on failure.</param>
        public NotJustWhitespaceRule(string errorMessage) : base(errorMessage) 
        {
        }

        /// <summary>
        /// Creates a copy of this validation rule.
        /// </summary>
        public override Rule Clone()
        {
            var rule = new NotJustWhitespaceRule();
            // The fresh instance is passed to the base Clone, which fills in the shared settings.
            return this.Clone(rule);
        }
        #endregion

        /// <summary>
        /// Builds a server-side validator to be added to the input validator collection.
        /// </summary>
        /// <param name="controlToValidate">The control to add this validator to.</param>
        /// <returns>New server-side validator.</returns>
        public override InputValidator BuildServerSideValidator(Control controlToValidate)
        {
            // The server side uses TextValidator, while the client side registers the
            // notjustwhitespace method, so both sides must agree on what counts as whitespace.
            return new TextValidator(controlToValidate, this.ErrorMessage);
        }

        /// <summary>
        /// Builds a client-side validator to be added to the page's client-side processing arrays.
        /// </summary>
        /// <param name="sb">String builder containing all generated client-side validators.</param>
        public override void BuildClientSideValidator(StringBuilder sb)
        {
            // Emits a call like $jallavik("#id").rules("add", {...}); the group string is placed
            // between the selector and .rules.
            sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID, GetClientSideGroupValidationString()));
            sb.AppendLine("{");
            sb.AppendLine("    notjustwhitespace: true,");
            sb.AppendLine("    messages:");
            sb.AppendLine("    {");
            // ErrorMessage is encoded for a double-quoted script string, so a quote in the message
            // does not end the string early.
            sb.AppendLine(string.Format("        notjustwhitespace: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
            sb.AppendLine("    }");
            sb.AppendLine("});");
        }
    }
}
