using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Server side validation of a control
    /// </summary>
    public class CustomValidator : InputValidator
    {
        private CustomRuleValidatorHandler _handler;

        private string ContextInfo
        {
            get;
            set;
        }
        /// <summary>
        /// Initializes a new instance of the CustomValidator class
        /// </summary>
        /// <param name="controlToValidate">Control that contains the value to check</param>
        /// <param name="handler">Event handler for custom server side validation of the control</param>
        /// <param name="errorMessage">Message to display when validation fails</param>
        public CustomValidator(Control controlToValidate, CustomRuleValidatorHandler handler, string errorMessage = "", string contextInfo = "")
            : base(controlToValidate, errorMessage)
        {
            this._handler = handler;
            this.ContextInfo = contextInfo;
        }

        /// <summary>
        /// Do the validation
        /// </summary>
        public override void Validate()
        {
            CustomRuleValidatorEventArgs e = new CustomRuleValidatorEventArgs();
            e.ControlToValidate = this.ControlToValidate;
            e.ErrorMessage = this.ErrorMessage;
            e.Enabled = this.Enabled;
            // IsValid starts false, so a handler that never sets it makes the control fail
            // validation.
            e.IsValid = false;
            e.ContextInfo = this.ContextInfo;

            // The handler is called even when the validator is disabled; it receives Enabled and
            // must decide for itself.
            this._handler(this, e);

            this.IsValid = e.IsValid;
            // The handler may rewrite the error message, and its value replaces the validator's
            // own.
            this.ErrorMessage = e.ErrorMessage;
        }
    }
}
