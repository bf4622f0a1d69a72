using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Markup wrapper around the core custom rule. It exposes the client script function name, the
    /// context info and the server-side handler.
    /// </summary>
    public class CustomRule : CoreValidationRules
    {
        #region Properties
        /// <summary>
        /// Typed view of ValidationRule. It is null if ValidationRule holds another rule type, and
        /// the properties below would then throw.
        /// </summary>
        protected Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.CustomRule CustomValidationRule
        {
            get
            {
                return ValidationRule as Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.CustomRule;
            }
            set
            {
                ValidationRule = value;
            }
        }

        /// <summary>
        /// Gets or sets the Custom Validation Rule's Javascript function name to perform validation on the client.
        /// </summary>
        /// <value>
        /// This function should not be wrapped by another function, because the name must be exactly matched when the script
        /// is generated to call the function.
        /// </value>
        public string JavascriptFunctionName
        {
            get
            {
                return CustomValidationRule.JavascriptFunctionName;
            }
            set
            {
                CustomValidationRule.JavascriptFunctionName = value;
            }
        }

        /// <summary>
        /// Gets or sets the context information string that will be passed to the custom server-side validation event handler and the
        /// client-side JavaScript function.
        /// </summary>
        /// <value>The default is an empty string.</value>
        public string ContextInfo
        {
            get
            {
                return CustomValidationRule.ContextInfo;
            }
            set
            {
                CustomValidationRule.ContextInfo = value;
            }
        }
        #endregion


        #region Constructors
        public CustomRule()
        {
            // Parameterless form for markup parsing. It has no handler, message or script and
            // empty context info; a handler can be attached later through Validating.
            this.CustomValidationRule = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.CustomRule(null, null, null, "");
        }


        /// <summary>
        /// Creates a Custom Rule instance.
        /// </summary>
        /// <param name="handler">The method responsible for delegating custom server-side validation.</param>        
        /// <param name="errorMessage">The error message if the validation fails.</param>
        /// <param name="javascript">The JavaScript code to perform custom validation on the client. Code that contains any values other than empty string will enable client-side validation whether a Javascript function name is defined or not.
        /// For example, if the technique to delegate client-side validation is to use the existing modal <code>OnClientPopulating</code> event, no customer javascript function is required. For more information see {@link MODAL_TELLARA_UI}.
        /// No function wrapper is needed for this parameter.
        /// The code will be wrapped automatically.
        /// </param>
        /// <param name="contextInfo">The context information string that will be passed to the validation event handler and the script code. The default is an empty string.</param>
        public CustomRule(CustomRuleValidatorHandler handler, string errorMessage, string javascript = "", string contextInfo = "")
        {
            this.CustomValidationRule = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.CustomRule(handler, errorMessage, javascript, contextInfo);
        }


        /// <summary>
        /// The rule holds a single handler. Adding replaces any earlier handler rather than
        /// chaining to it, and removing clears the handler whatever delegate is passed.
        /// </summary>
        public event Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.CustomRuleValidatorHandler Validating
        {
            add
            {
                CustomValidationRule.Handler = value;
            }
            remove
            {
                CustomValidationRule.Handler = null;
            }
        }
        #endregion
    }
}
