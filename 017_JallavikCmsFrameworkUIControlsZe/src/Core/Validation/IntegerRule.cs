using System.Text;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Validation for controls that contain integer values
    /// </summary>
    public class IntegerRule : Rule
    {
        /// <summary>
        /// Initializes a new instance of the IntegerRule class
        /// </summary>
        public IntegerRule()
        { }

        /// <summary>
        /// Initializes a new instance of the IntegerRule class
        /// </summary>
        /// <param name="errorMessage">Message to display when validation fails</param>
        public IntegerRule(string errorMessage) : base(errorMessage)
        { }

        /// <summary>
        /// Build a server validator for this class
        /// </summary>
        /// <param name="controlToValidate">Control that contains the value to check</param>
        /// <returns>IntegerValidator instance</returns>
        public override InputValidator BuildServerSideValidator(System.Web.UI.Control controlToValidate)
        {
            return new IntegerValidator(controlToValidate, this.ErrorMessage);
        }

        /// <summary>
        /// Build a client side validator for this class
        /// </summary>
        /// <param name="sb">String builder</param>
        public override void BuildClientSideValidator(StringBuilder sb)
        {
            sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", this.ClientID, GetClientSideGroupValidationString()));
            sb.AppendLine("{");
            // The key integer must match the method registered on the client and the key in
            // messages below.
            sb.AppendLine("    integer: true,");
            sb.AppendLine("    messages:");
            sb.AppendLine("    {");
            // The message is encoded for a script string and inserted between double quotes.
            sb.AppendLine(string.Format("        integer: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(this.ErrorMessage)));
            sb.AppendLine("    }");
            sb.AppendLine("});");
        }

        public override Rule Clone()
        {
            // No state of its own, so the base clone copies everything that matters.
            IntegerRule cloned = new IntegerRule();

            return base.Clone(cloned);
        }
    }
}
