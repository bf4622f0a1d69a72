using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Args sent to OnCustomValidation event handler
    /// </summary>
    public class CustomRuleValidatorEventArgs : EventArgs
    {
        /// <summary>
        /// The control that is being validated
        /// </summary>
        public System.Web.UI.Control ControlToValidate { get; set; }
        
        /// <summary>
        /// The error message
        /// </summary>
        public string ErrorMessage { get; set; }

        /// <summary>
        /// The local context sent to the rule
        /// </summary>
        public string ContextInfo { get; set; }

        /// <summary>
        /// Whether or not the rule is enabled
        /// </summary>
        public bool Enabled { get; set; }

        /// <summary>
        /// Whether or not the validation succeeded.
        /// </summary>
        public bool IsValid { get; set; }

    }
}
