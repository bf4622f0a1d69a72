using System;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// First applied branch of an experiment, to allow for a variety of validation non-package methodology which may eventually replace the bundled 
    /// validation-package based mechanism, which is currently one of the main-thread's key services to user-created controls of this framework.
    /// </summary>
    [ToolboxItem(false)]
    public class ValidationPackage : System.Web.UI.WebControls.CustomValidator, IValidationPackage, IValidator
    {
        private List<IValidator> _validators;
        private List<ValidationErrorHandler> _errorHandlers;
        private Boolean _inHandler = false;
        private string _controlToValidateUniqueID;
        private Boolean _initFired = false;

        /// <summary>
        /// Initializes a new instance of the <see cref="ValidationPackage"/> class.
        /// </summary>
        protected ValidationPackage()
        {
            // A new package starts valid with an empty message until Validate runs.
            ClearPageLevelError();
            ClientValidationFunction = "$jallavik.clientValidationManager";
            // ValidateEmptyText makes the package run even when the input is empty, so its inner
            // rules, such as a required check, still fire.
            ValidateEmptyText = true;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ValidationPackage"/> class.
        /// </summary>
        /// <param name="control">a control located on the server, currently on a page</param>
        public ValidationPackage(Control control)
            : this()
        {
            if (control == null)
            {
                throw new ArgumentNullException();
            }
            if (control.Page == null)
            {
                throw new InvalidOperationException("Control must exist on the page before a validation-rule can be assigned to it! ValidationPackage requires that you add the control to the page (or to the target parent control controls-collection) before adding a validation-rule to it.");
            }
            this.Page = control.Page;
            ControlToValidateUniqueID = control.UniqueID;
            // The package sits next to the control in the parent's Controls. Setting
            // ControlToValidateUniqueID first gives it its ID before it joins the tree.
            control.Parent.Controls.Add(this);
            // The package registers itself with the page only when it is built after Init, because
            // OnInit removes it from that list.
            if (_initFired == false && Page != null && Page.Validators.IsReadOnly == false && Page.Validators.Contains(this) == false)
            {
                Page.Validators.Add(this);
            }

        }

        public event ValidationErrorHandler ErrorHandler
        {
            add
            {
                // The handler list cannot change while ErrorHandledExternally is looping over it,
                // since changing a List inside a foreach would throw.
                if (_inHandler == true)
                {
                    throw new InvalidOperationException("An event cannot be added while processing events!");
                }
                ErrorHandlers.Add(value);
            }
            remove
            {
                if (_inHandler == true)
                {
                    throw new InvalidOperationException("An event cannot be removed while processing events!");
                }
                ErrorHandlers.Remove(value);
            }
        }

        /// <summary>
        /// Gets or sets the control unique ID.
        /// Note: "UniqueID" is protected in a number of the asp.net controls, so we can't use it.
        /// </summary>
        /// <value>
        /// The control unique ID.
        /// </value>
        public string ControlToValidateUniqueID
        {
            get
            {
                return _controlToValidateUniqueID;
            }
            set
            {
                SetControlIDFromUniqueId(_controlToValidateUniqueID = value);
            }
        }

        /// <summary>
        /// Gets or sets the error message.
        /// </summary>
        /// <value>
        /// The error message.
        /// </value>
        public string ErrorMessage { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is valid.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is valid; otherwise, <c>false</c>.
        /// </value>
        public bool IsValid { get; set; }

        /// <summary>
        /// Gets the validators.
        /// </summary>
        /// <value>
        /// The validators.
        /// </value>
        public List<IValidator> Validators
        {
            get { return _validators ?? (_validators = new List<IValidator>()); }
        }
        
        /// <summary>
        /// Gets the error handlers.
        /// </summary>
        /// <value>
        /// The error handlers.
        /// </value>
        protected List<ValidationErrorHandler> ErrorHandlers
        {
            get { return _errorHandlers ?? (_errorHandlers = new List<ValidationErrorHandler>()); }
        }

        /// <summary>
        /// Adds a validator to this package.
        /// </summary>
        /// <param name="validator">validator to add</param>
        public void Add(IValidator validator)
        {
            Validators.Add(validator);
        }

        /// <summary>
        /// Removes a validator from this package.
        /// </summary>
        /// <param name="validator">validator to remove</param>
        public void Remove(IValidator validator)
        {
            // Only the first validator with the same type name is removed, and returning at once
            // keeps the loop from going on over the changed list.
            foreach (var t in Validators)
            {
                if (t.GetType().Name == validator.GetType().Name)
                {
                    Validators.Remove(t);
                    return;
                }
            }
        }

        /// <summary>
        /// Removes all validators from this package.
        /// </summary>
        public void RemoveAllValidators()
        {
            Validators.Clear();
        }

        /// <summary>
        /// Runs validation against this control.  This method is to be used for sever-side validation, if you need it.
        /// It updates the package's validity and error-message state.  Note that IsValid is not read-only.
        /// </summary>
        public void Validate()
        {
            // Each run starts from a valid state, so an earlier failure does not carry over into
            // this run.
            ClearPageLevelError();
            if (Enabled == false)
            {
                return;
            }
            foreach (var validator in Validators)
            {
                validator.Validate();
                if (validator.IsValid == false)
                {
                    IsValid = false;
                    ErrorMessage = validator.ErrorMessage;

                    // The first failure not cleared by a handler ends the run and keeps that
                    // validator's message. A failure a handler accepts is cleared, and checking
                    // moves on to the next validator.
                    if (ErrorHandledExternally(validator) == false)
                    {
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Clears the page level error.
        /// </summary>
        public void ClearPageLevelError()
        {
            IsValid = true;
            ErrorMessage = string.Empty;
        }

        /// <summary>
        /// Determines whether this instance has an error handler set.
        /// </summary>
        /// <returns>True if an error handler has been found, and received error data</returns>
        protected Boolean ErrorHandledExternally(IValidator validator)
        {
            try
            {
                _inHandler = true;
                foreach (var handler in ErrorHandlers)
                {
                    // Each handler gets fresh arguments, so one handler's changes are not seen by
                    // the next. The first handler to set IsValid clears the error and stops the
                    // loop.
                    ValidationErrorHandlerEventArgs args = GetArgsFromValidator(validator);
                    handler(this, args);
                    if (args.IsValid)
                    {
                        ClearPageLevelError();
                        return true;
                    }
                }
                return false;
            }
            finally
            {
                _inHandler = false;
            }

        }

        /// <summary>
        /// Gets the validation error handler event arguments from a validator.
        /// </summary>
        /// <param name="validator">The validator to receive from.</param>
        /// <returns>arguments for ValidationErrorHandler</returns>
        protected ValidationErrorHandlerEventArgs GetArgsFromValidator(IValidator validator)
        {
            ValidationErrorHandlerEventArgs args = new ValidationErrorHandlerEventArgs();
            args.UniqueID = ControlToValidateUniqueID;
            // The message passed on is the failing validator's, because Validate sets ErrorMessage
            // just before this call.
            args.ErrorMessage = ErrorMessage;
            InputValidator myValidator = validator as InputValidator;
            if (myValidator != null)
            {
                args.ValidatorTypeName = myValidator.GetType().Name;
                args.ControlToValidate = myValidator.ControlToValidate;
                if (args.ControlToValidate != null)
                {
                    args.ClientID = args.ControlToValidate.ClientID;
                }
            }
            return args;
        }

        /// <summary>
        /// Called at asp.net validation-cycle evaluation-time to determine if a condition is valid.
        /// </summary>
        /// <returns>
        /// True if condition has passed validation
        /// </returns>
        protected override Boolean EvaluateIsValid()
        {
            // On the standard ASP.NET validation pass, the bundled validators run through
            // Validate, so error handlers still apply.
            Validate();
            return IsValid;
        }

        /// <summary>
        /// Sets the ControlID from the UniqueId.
        /// </summary>
        /// <param name="uniqueId">The unique ID.</param>
        protected void SetControlIDFromUniqueId(string uniqueId)
        {
            if (string.IsNullOrEmpty(uniqueId) == false)
            {
                string id = null;
                if (Page != null)
                {
                    var controlCandidate = Page.FindControl(uniqueId);
                    if (controlCandidate != null)
                    {
                        id = controlCandidate.ID;
                    }
                }
                if (id == null)
                {
                    id = uniqueId;
                    // Without a control to ask, the ID falls back to the last segment of the
                    // UniqueID. For example, "ctl00$Main$Name" gives "Name_ValidationPackage".
                    int lastId = uniqueId.LastIndexOf(IdSeparator);
                    if (lastId >= 0 && lastId < uniqueId.Length)
                    {
                        id = uniqueId.Substring(lastId + 1);
                    }
                }
                base.ID = id + "_ValidationPackage";
            }
        }

        /// <summary>
        /// Raises the <see cref="E:Init"/> event.
        /// </summary>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        protected override void OnInit(EventArgs e)
        {
            // The package takes itself off the page's validator list at Init, which undoes the
            // registration made in the constructor.
            if (Page != null 
                && Page.Validators.IsReadOnly == false 
                && Page.Validators.Contains(this))
            {
                Page.Validators.Remove(this);
            }
            base.OnInit(e);
            // Once Init has fired, the constructor's condition is false and it no longer registers
            // the package.
            _initFired = true;
        }
    }
}
