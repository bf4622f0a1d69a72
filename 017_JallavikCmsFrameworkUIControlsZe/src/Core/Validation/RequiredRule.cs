using System.Text;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Validation for controls that are required
    /// </summary>
    public class RequiredRule : Rule
    {
        /// <summary>
        /// Initializes a new instance of the RequiredRule class
        /// </summary>
        public RequiredRule()
        { }

        /// <summary>
        /// Initializes a new instance of the RequiredRule class
        /// </summary>
        /// <param name="errorMessage">Message to display when validation fails</param>
        public RequiredRule(string errorMessage) : base(errorMessage)
        { }

        /// <summary>
        /// Build a server validator for this class
        /// </summary>
        /// <param name="controlToValidate">Control that contains the value to check</param>
        /// <returns>RequiredValidator instance</returns>
        public override InputValidator BuildServerSideValidator(System.Web.UI.Control controlToValidate)
        {
            return new RequiredValidator(controlToValidate, this.ErrorMessage);
        }
         
        
        /// <summary>
        /// Build a client side validator for this class
        /// </summary>
        /// <param name="sb">String builder</param>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override void BuildClientSideValidator(StringBuilder sb)
        {
            sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", this.ClientID, GetClientSideGroupValidationString()));
            sb.AppendLine("{");
            // required is the client plugin's own method name and must match the key under
            // messages.
            sb.AppendLine("    required: true,");
            sb.AppendLine("    messages:");
            sb.AppendLine("    {");
            // The message is encoded for a script string and inserted between double quotes.
            sb.AppendLine(string.Format("        required: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(this.ErrorMessage)));
            sb.AppendLine("    }");
            sb.AppendLine("});");
        }

        public override Rule Clone()
        {
            // No state of its own, so the base clone copies everything that matters.
            RequiredRule cloned = new RequiredRule();

            return base.Clone(cloned);
        }
    }
}
