using System;

using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// A abstract base class to be used as a starting point for all validators that implement IInputValidator.
    /// </summary>
    public abstract class InputValidator : IInputValidator, IValidator
    {
        #region Fields

        /// <summary>
        /// Private backer for the ControlToValidate property.
        /// </summary>
        private Control _controlToValidate;

        #endregion

        #region Constructors
        
        /// <summary>
        /// Creates a new instance of the IInputValidatorClass.
        /// </summary>
        protected InputValidator()
        {
            // Defaults to valid so a validator that is never run, or is skipped while disabled,
            // does not fail the page.
            ErrorMessage = "InputValidator Message!";
            IsValid = true;
        }//eom
        
        /// <summary>
        /// Creates a new instance of the IInputValidatorClass.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        public InputValidator(Control controlToValidate) : this()
        {
            // Goes through the private setter, so construction throws if the control is null or
            // has not been added to a page yet.
            ControlToValidate = controlToValidate;
        }//eom

        /// <summary>
        /// Creates a new instance of the IInputValidatorClass.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="errorMessage">The error messages of the validator if validation fails.</param>
        public InputValidator(Control controlToValidate, string errorMessage) : this(controlToValidate)
        {
            ErrorMessage = errorMessage;
        }//eom

        #endregion

        #region Properties

        /// <summary>
        /// Gets the control to validate.
        /// </summary>
        public Control ControlToValidate
        {
            get
            {
                return _controlToValidate;
            }//eoo

            private set
            {
                if (value == null)
                {
                    // A null control is never stored, so ControlToValidate is non-null once
                    // construction succeeds.
                    throw new ArgumentNullException();
                }

                // Page is required at construction time; creating the validator before the control
                // is added to the page throws.
                if (value.Page == null)
                {
                    throw new InvalidOperationException("Validator cannot be applied until the control has been added to the page!");
                }

                _controlToValidate = value;
            }//eos
        }//eop

        /// <summary>
        /// Implements the ErrorMessage property of the IValidator interface.
        /// Used to retrieve the Validators ErrorMessage if failed while executing the Validate method. 
        /// </summary>
        public string ErrorMessage { get; set; }

        /// <summary>
        /// Implements the IsValid property of the IValidator interface.
        /// Describes the validity of the control whos value is subsequently validated.
        /// Provides the client and server ability to hook into the validation status of the Validator.
        /// </summary>
        public bool IsValid { get; set; }

        /// <summary>
        /// Determines whether the validation should be performed at all.
        /// </summary>
        protected bool Enabled
        {
            get
            {
                // Guards against a missing control so derived Validate methods return early
                // instead of throwing.
                if (ControlToValidate == null)
                {
                    return false;
                }

                var webControlToValidate = ControlToValidate as System.Web.UI.WebControls.WebControl;
				if (webControlToValidate != null)
				{
					// A WebControl must be both visible and enabled to be validated; other
					// controls only need to be visible.
					return webControlToValidate.Visible && webControlToValidate.Enabled;
				}

				return ControlToValidate.Visible;
            }//eoo
        }//eop
        
        #endregion

        #region Public Methods

        /// <summary>
		/// Gets the value of the control to validate.
        /// </summary>
        /// <returns><see cref="Control"/>Text property's value</returns>
        public string GetControlValue(Control control = null)
        {
            //use the passed-in control if non-null; otherwise attempt to use the internal ControlToValidate; if that's null too, throw an exception;
            Control controlToValidate = control ?? ControlToValidate;
            // A null argument falls back to ControlToValidate; if that is also null, the method
            // throws.
            if (controlToValidate == null)
            {
                throw new InvalidOperationException("Control to validate must be specified and not null!");
            }

            // TextBox is checked first and a null Text is read as an empty string.
            var textBox = controlToValidate as TextBox;
            if (textBox != null)
            {
                return textBox.Text ?? string.Empty;
            }

            var validatableObject = controlToValidate as IValidatableObject;
            if (validatableObject != null)
            {
                // Unlike the other branches, this returns Text as given, so a null can reach the
                // caller.
                return validatableObject.Text;
            }

            // Falls back to the property named by ValidationPropertyAttribute; a ListItem yields its
            // Value and any other value is converted to a string.
            string attributeName = ValidationUtilities.GetAttributePropertyName<System.Web.UI.ValidationPropertyAttribute>(controlToValidate);
            if (!string.IsNullOrEmpty(attributeName))
            {
                object propertyValue = ValidationUtilities.GetProperty(controlToValidate, attributeName);
                var listItem = propertyValue as ListItem;
                return listItem != null ? listItem.Value ?? string.Empty : Convert.ToString(propertyValue) ?? string.Empty;
            }

            // Controls that match none of the three forms cannot be validated, and Validate throws
            // rather than passing them.
            throw new InvalidOperationException("Control to validate must either be a TextBox or implement the ValidationProperty Attribute!");
        }//eom

		/// <summary>
		/// Implements the abstract Validate method of the IInputValidator interface. 
		/// Each instance of the InputValidator implements this method and uses it to provide the logic needed to validate the targeted control.
		/// </summary>
		public abstract void Validate();

		#endregion
	}//eoc
}//ens
