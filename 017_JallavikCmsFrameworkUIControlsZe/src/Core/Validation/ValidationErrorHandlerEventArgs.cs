using System;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// EventArgs for the OnErrorHandler event
    /// </summary>
    public class ValidationErrorHandlerEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the unique id
        /// </summary>
        public string UniqueID { get; set; }

        /// <summary>
        /// Gets or sets the client id
        /// </summary>
        public string ClientID { get; set; }

        /// <summary>
        /// Gets or sets the validation status
        /// </summary>
        public bool IsValid { get; set; }

        /// <summary>
        /// Gets or sets the error message
        /// </summary>
        public string ErrorMessage { get; set; }

        /// <summary>
        /// Gets or sets the control being validated
        /// </summary>
        public Control ControlToValidate { get; set; }

        /// <summary>
        /// Gets or sets the validator type name
        /// </summary>
        public string ValidatorTypeName { get; set; }
    }
}
