using System;

using System.Globalization;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Used to perform validation on a specific control to ensure entered input is a valid System.Decimal object.
    /// </summary>
    public class DecimalValidator : InputValidator
    {
        #region Constructors
        
        /// <summary>
        /// Creates a new instance of the DecimalValidator class.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        public DecimalValidator(System.Web.UI.Control controlToValidate) : base(controlToValidate, "Value must be a Decimal!")
        {
        }//eom

        /// <summary>
        /// Creates a new instance of the DecimalValidator class.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="errorMessage">The error message displayed upon validation failure.</param>
        public DecimalValidator(System.Web.UI.Control controlToValidate, string errorMessage) : base(controlToValidate, errorMessage)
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

            string valueToValidate = GetControlValue();

            decimal number;
            NumberStyles numberStyle = NumberStyles.Number;
            // Builds a specific culture from the current culture name, so a neutral culture such
            // as "fr" becomes a concrete regional culture before parsing.
            CultureInfo culture = CultureInfo.CreateSpecificCulture(CultureInfo.CurrentCulture.ToString());

            // Empty input is valid. NumberStyles.Number allows a sign, group separators and a
            // decimal point for that culture, so "1,234.5" passes under an English culture.
            IsValid = string.IsNullOrEmpty(valueToValidate) ? true : decimal.TryParse(valueToValidate, numberStyle, culture, out number);
        }//eom

        #endregion
    }//eoc
}//ens
