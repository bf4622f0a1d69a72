namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Used to perform validation on a specific control to ensure that it is not null or an empty string.
    /// </summary>
    public class RequiredValidator : InputValidator
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance of the RequiredValidator class.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        public RequiredValidator(System.Web.UI.Control controlToValidate) : base(controlToValidate, "Value is Required!")
        {
        }//eom

        /// <summary>
        /// Creates a new instance of the RequiredValidator class.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="errorMessage">The error message displayed upon validation failure.</param>
        public RequiredValidator(System.Web.UI.Control controlToValidate, string errorMessage) : base(controlToValidate, errorMessage)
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

            // Only null or empty fails; whitespace such as "  " passes here, and TextValidator is
            // the one that checks for it.
            IsValid = !string.IsNullOrEmpty(GetControlValue());
        }//eom

        #endregion
    }//eoc
}//ens
