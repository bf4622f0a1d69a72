namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    using System.Text;

    /// <summary>
    /// Jallavik Email List Rule
    /// </summary>
    public class EmailListRule : Rule
    {
        /// <summary>
        /// Defaults to a semicolon when no delimiter is given.
        /// </summary>
        private string delimitor = ";";

        /// <summary>
        /// Initializes a new instance of the <see cref="EmailListRule"/> class with default values.
        /// </summary>
        public EmailListRule() 
        { 
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="EmailListRule"/> class with a specified delimitor for the list of email addresses.
        /// </summary>
        /// <param name="listDelimitor">The delimitor for the list of emails</param>
        public EmailListRule(string listDelimitor)
        {
            this.ListDelimitor = listDelimitor;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="EmailListRule"/> class with a specified delimitor for the list of email addresses and a specific error message.
        /// </summary>
        /// <param name="listDelimitor">The delimitor for the list of emails</param>
        /// <param name="errorMessage">The error message to display</param>
        public EmailListRule(string listDelimitor, string errorMessage) 
            : base(errorMessage)
        {
            this.ListDelimitor = listDelimitor;
        }

        /// <summary>
        /// Gets or sets the email list delimitor
        /// </summary>
        public string ListDelimitor
        {
            get
            {
                return this.delimitor;
            }
            set
            {
                // A null assignment is ignored and the previous delimiter kept, so the delimiter
                // is never null.
                if (value != null)
                {
                    this.delimitor = value;
                }
            }
        }

        /// <summary>
        /// Builds the server side validator for this rule
        /// </summary>
        /// <param name="controlToValidate">The control to perform server side validation on.</param>
        /// <returns>the validator</returns>
        public override Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.InputValidator BuildServerSideValidator(
            System.Web.UI.Control controlToValidate)
        {
            return new EmailListValidator(controlToValidate, this.ListDelimitor, this.ErrorMessage);
        }

        /// <summary>
        /// Builds the client side validator for this rule.
        /// </summary>
        /// <param name="sb">The string Builder instance to build the validator on.</param>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override void BuildClientSideValidator(StringBuilder sb)
        {
            // The delimiter is inserted into a JavaScript string literal without escaping; the
            // error message is encoded for a script string.
            sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", this.ClientID, this.GetClientSideGroupValidationString()));
            sb.AppendLine("{");
            sb.AppendLine(string.Format("    emaillist: \"{0}\", ", this.ListDelimitor));
            sb.AppendLine("    messages:");
            sb.AppendLine("    {");
            sb.AppendLine(string.Format("        emaillist: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(this.ErrorMessage)));
            sb.AppendLine("    }");
            sb.AppendLine("});");
        }

        /// <summary>
        /// Clones the Validation Rule.
        /// </summary>
        /// <returns>The EmailList Rule</returns>
        public override Rule Clone()
        {
            // The delimiter is copied explicitly because the base Clone(Rule) is given a fresh
            // default instance.
            EmailListRule emailListRule = new EmailListRule();
            emailListRule.ListDelimitor = this.ListDelimitor;
            return this.Clone(emailListRule);
        }
    }
}
