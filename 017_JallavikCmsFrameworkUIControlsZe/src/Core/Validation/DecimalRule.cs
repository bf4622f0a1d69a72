using System.Text;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Validation for controls that contain decimal values
    /// </summary>
    public class DecimalRule : Rule
    {
        /// <summary>
        /// Initializes a new instance of the DecimalRule class
        /// </summary>
        public DecimalRule()
        { }

        /// <summary>
        /// Initializes a new instance of the DecimalRule class
        /// </summary>
        /// <param name="errorMessage">Message to display when validation fails</param>
        public DecimalRule(string errorMessage)
            : base(errorMessage)
        { }

        /// <summary>
        /// Build a server validator for this class
        /// </summary>
        /// <param name="controlToValidate">Control that contains the value to check</param>
        /// <returns>DecimalValidator instance</returns>
        public override InputValidator BuildServerSideValidator(System.Web.UI.Control controlToValidate)
        {
            return new DecimalValidator(controlToValidate, this.ErrorMessage);
        }

        /// <summary>
        /// Build a client side validator for this class
        /// </summary>
        /// <param name="sb">String builder</param>
        public override void BuildClientSideValidator(StringBuilder sb)
        {
            sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", this.ClientID, GetClientSideGroupValidationString()));
            sb.AppendLine("{");
            // Uses the built-in decimal method name of the client plugin; the key in messages must
            // match this name for the message to show.
            sb.AppendLine("    decimal: true,");
            sb.AppendLine("    messages:");
            sb.AppendLine("    {");
            // The message is encoded for a script string and inserted between double quotes.
            sb.AppendLine(string.Format("        decimal: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(this.ErrorMessage)));
            sb.AppendLine("    }");
            sb.AppendLine("});");
        }

        public override Rule Clone()
        {
            // No state of its own, so the base clone copies everything that matters.
            DecimalRule cloned = new DecimalRule();

            return base.Clone(cloned);
        }
    }
}
