using System;
using System.Globalization;
using System.Text;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Validation for controls that contain date values
    /// </summary>
    #pragma warning disable CS0419
    public class DateRule : Rule
    {
        /// <summary>
        /// Initializes a new instance of the DateRule class
        /// </summary>
        public DateRule()
        { }

        /// <summary>
        /// Initializes a new instance of the DateRule class
        /// </summary>
        /// <param name="errorMessage">Message to display when validation fails</param>
        public DateRule(string errorMessage) : base(errorMessage)
        { }

        /// <summary>
        /// Build a server validator for this class
        /// </summary>
        /// <param name="controlToValidate">Control that contains the value to check</param>
        /// <returns>DateValidator instance</returns>
        public override InputValidator BuildServerSideValidator(System.Web.UI.Control controlToValidate)
        {
            // The culture handler is passed through so server-side date checks use the same
            // culture source as the rule.
            return new DateValidator(controlToValidate, this.ErrorMessage) { GetCultureInfoHandler = this.GetCultureInfoHandler };
        }

        /// <summary>
        /// Build a client side validator for this class
        /// </summary>
        /// <param name="sb">String builder</param>
        public override void BuildClientSideValidator(StringBuilder sb)
        {
            sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", this.ClientID, GetClientSideGroupValidationString()));
            sb.AppendLine("{");
            // dateByFormat is a method name that the client validation plugin must already have
            // registered; the rule only refers to it.
            sb.AppendLine("    dateByFormat: true,");
            sb.AppendLine("    messages:");
            sb.AppendLine("    {");
            // The message is encoded for a script string and inserted between double quotes.
            sb.AppendLine(string.Format("        dateByFormat: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(this.ErrorMessage)));
            sb.AppendLine("    }");
            sb.AppendLine("});");
        }

        public override Rule Clone()
        {
            DateRule cloned = new DateRule();

            // The culture handler is copied by hand because it is a public field of DateRule and
            // not part of the base clone.
            cloned.GetCultureInfoHandler = this.GetCultureInfoHandler;

            return base.Clone(cloned);
        }

        /// <summary>
        /// Handler that supplies the culture used by the server side validator
        /// </summary>
        public DateRule.GetGetCultureInfo GetCultureInfoHandler;

        /// <summary>
        /// Delegate that returns the culture used for date validation
        /// </summary>
        public delegate CultureInfo GetGetCultureInfo();
    }
    #pragma warning restore CS0419
}
