using System;
using System.Linq;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Used to perform validation on a specific control to ensure entered input is a valid System.Int32 object.
    /// </summary>
    public class IntegerValidator : InputValidator
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance of the IntegerValidator class.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        public IntegerValidator(System.Web.UI.Control controlToValidate) : base(controlToValidate, "Value must be an Integer!")
        {
        }//eom

        /// <summary>
        /// Creates a new instance of the IntegerValidator class.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="errorMessage">The error message displayed upon validation failure.</param>
        public IntegerValidator(System.Web.UI.Control controlToValidate, string errorMessage) : base(controlToValidate, errorMessage)
        {
        }//eom

        #endregion
        
        #region Public Methods

        /// <summary>
        /// Implemenets the abstract Validate method.
        /// </summary>
        public override void Validate()
        {
            // Hidden or disabled controls are skipped, and IsValid keeps its previous value.
            if (!Enabled)
			{
				return;	
			}
            
            string value = GetControlValue();

            int number;
            // Empty input is valid. A "." is rejected outright, so "5.0" fails even though it is a
            // whole number. int.TryParse also rejects values beyond Int32, such as "3000000000".
            IsValid = string.IsNullOrEmpty(value) ? true : (!value.Contains(".") && int.TryParse(value, out number));
        }//eom

        #endregion
    }//eoc
}//ens
