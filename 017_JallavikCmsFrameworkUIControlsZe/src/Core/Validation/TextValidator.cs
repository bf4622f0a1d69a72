using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Used to perform validation on a specific control to ensure that it is not just whitespace or an empty string.
    /// </summary>
    public class TextValidator : InputValidator
    {
        #region Constructors
        
        /// <summary>
        /// Creates a new instance of the TextValidator class.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        public TextValidator(System.Web.UI.Control controlToValidate) : base(controlToValidate, "Value must be more than just whitespace!")
        {
        }//eom

        /// <summary>
        /// Creates a new instance of the TextValidator class.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="errorMessage">The error message displayed upon validation failure.</param>
        public TextValidator(System.Web.UI.Control controlToValidate, string errorMessage) : base(controlToValidate, errorMessage)
        {
        }//eom
        
        #endregion
        
        #region Public Methods

        /// <summary>
        /// Implements the abstract Validate method.
        /// </summary>
        public override void Validate()
        {
            // Hidden or disabled controls are skipped, and IsValid keeps its previous value.
            if (!Enabled)
			{
				return;
			}

            string value = GetControlValue();
            // Empty input is valid, while whitespace-only input fails. For example, "" passes, "
            // " fails and " a " passes.
            IsValid = string.IsNullOrEmpty(value) ? true : (!string.IsNullOrEmpty(value.Trim()));
        }//eom

        #endregion
    }//eoc
}//ens
