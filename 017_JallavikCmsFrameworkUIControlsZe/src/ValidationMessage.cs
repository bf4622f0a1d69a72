using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Label that renders hidden and empty until the associated control reports a server-side
    /// validation error.
    /// </summary>
    public class ValidationMessage : Label
    {
        #region Ectron UI
        private List<string> _cssClass;
        private string _userCss;

        public ValidationMessage()
        {
            // With view state off, text and class set by the error handler last only for the
            // request that raised the error.
            ViewStateMode = ViewStateMode.Disabled;
            Text = string.Empty;

            _cssClass = new List<string>();
            _cssClass.Add("zenteto-control");
            _cssClass.Add("zenteto-validationMessage");
            _cssClass.Add("zenteto-hidden");

            // Goes through the override below, so the class starts as the three base classes
            // followed by an empty user part.
            CssClass = "";
            _userCss = string.Empty;
        }
        #endregion

        #region World-Editor

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            ConfigServerValidationToShowError();
        }




        /// <summary>
        /// Configure server-side validation to dislay validation error if there is any
        /// </summary>
        private void ConfigServerValidationToShowError()
        {
            // Without an associated control nothing is wired up, and the message stays hidden and
            // empty.
            if (string.IsNullOrEmpty(this.AssociatedControlID))
            {
                return;
            }

            Control controlToValidate = ValidationUtilities.GetAssociatedControl(this, this.AssociatedControlID);
            // Only controls implementing IValidatableObject can report errors; any other
            // associated control is ignored.
            if (controlToValidate is IValidatableObject)
            {
                ValidationAPI.AddControlValidationErrorHandler((controlToValidate as IValidatableObject).ControlToValidate, ControlValidationErrorHandler);
            }

        }

        public void ControlValidationErrorHandler(object sender, ValidationErrorHandlerEventArgs e)
        {
            if ((e != null) && (!string.IsNullOrEmpty(e.ErrorMessage)))
            {
                this.Text = e.ErrorMessage;
                // Replaces the whole class list, dropping only the hidden class. For example, user
                // class "note" gives "zenteto-control zenteto-validationMessage note zenteto-invalid".
                base.CssClass = "zenteto-control zenteto-validationMessage " + (_userCss.Length > 0 ? _userCss + " " : "") + "zenteto-invalid";
            }
        }


        #endregion

        protected override void OnPreRender(EventArgs e)
        {
            //need to deal with dependent css here. This is the only way to get the control to register the css into the packages
            Packages.Jallavik.CssFrameworkBase.Register(this, true);
            base.OnPreRender(e);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            base.Render(writer);
        }

        #region Ectron UI
        /// <summary>
        /// Gets or sets the CSS class of this Jallavik.Cms.Framework.UI.Controls.ZenteTo.ValidationMessage
        /// </summary>
        public override string CssClass 
        {
            get 
            {
                return base.CssClass; 
            }
            set 
            {
                _userCss = value;
                // The base classes always come first. For example, value "note" gives
                // "zenteto-control zenteto-validationMessage zenteto-hidden note".
                base.CssClass = string.Join(" ", _cssClass.ToArray()) + " " + value;
            }
        }
        #endregion
    }
}
