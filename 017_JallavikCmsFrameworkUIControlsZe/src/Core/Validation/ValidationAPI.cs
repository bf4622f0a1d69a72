using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Central class that provides an interface to the functions of the Easy Validation system.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class ValidationAPI
    {
        /// <summary>
        /// Adds a rule to a control.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="validationRule">The validation rule to add to the control.</param>
        public static void AddRule(Control controlToValidate, Rule validationRule)
        {
            // Every call resolves the rule manager through the cached factory, so a replaced
            // manager or factory takes effect on the next call.
            ValidationAPI.IRuleManager.AddRule(controlToValidate, validationRule);
        }

        /// <summary>
        /// Removes a rule from a control.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="validationRule">The validation rule to remove from the control.</param>
        public static void RemoveRule(Control controlToValidate, Rule validationRule)
        {
            ValidationAPI.IRuleManager.RemoveRule(controlToValidate, validationRule);
        }

        /// <summary>
        /// Removes all the rules by control
        /// </summary>
        /// <param name="controlToValidate">Control to remove the rules from</param>
        public static void RemoveRules(Control controlToValidate)
        {
            ValidationAPI.IRuleManager.RemoveRules(controlToValidate);
        }

        /// <summary>
        /// Gets a validation error string from the input control.
        /// </summary>
        /// <param name="control">The control to validate.</param>
        /// <returns>Returns a string with the control validation error message. </returns>
        public static string GetValidationError(Control control)
        {
            return ValidationAPI.IRuleManager.GetValidationError(control);
        }

        /// <summary>
        /// Associates a named validation group to an input control.
        /// </summary>
        /// <param name="control">The control to validate.</param>
        /// <param name="validationGroup">The validation group name.</param>
        public static void SetValidationGroup(Control control, string validationGroup)
        {
            ValidationAPI.IRuleManager.SetValidationGroup(control, validationGroup);
        }

        /// <summary>
        /// Enables or disables clientside validation.
        /// </summary>
        /// <remarks>If clientside validation is disabled and a clientside event occurs, the 
        /// code will post back to the server, where server side validation will then be performed.</remarks>
        public static Boolean ClientValidationEnabled
        {
           // This reads and writes a setting on the shared rule manager, so it applies to every
           // page using that manager, not to one request.
           get { return ValidationAPI.IRuleManager.ClientValidationEnabled; }
           set { ValidationAPI.IRuleManager.ClientValidationEnabled = value; }
        }
        /// <summary>
        /// Adds a global validation error handler.
        /// </summary>
        /// <remarks>Binding the handler multiple times at any level (global or control) is supported,  though this is inadvisable because it can lead to not being able to unbind/remove a handler if unscrupulous ways were used to bind multiple
        /// instances of it. While control level handlers are fired before the higher-level ancestor (i.e. control page) handlers, it is not advised that handlers be designed so 
        /// that they determine if they should be run by whether or not some other handler was bound. This can lead to unintended scenarios where handlers are bound and run at the wrong time.
        /// </remarks>
        /// <param name="page">The page that the handler is being added to. This allows for multiple validation setups/error handlers on a given 
        /// Web Page.</param>
        /// <param name="handler">A validation error handler that will produce a global error message (e.g. a box at the top of the web page that scrolls to the top when shown).</param>
        public static void AddGlobalValidationErrorHandler(Page page, ValidationErrorHandler handler)
        {
            ValidationAPI.IRuleManager.AddGlobalValidationErrorHandler(page, handler);
        }

        /// <summary>
        /// Removes a global validation error handler.
        /// </summary>
        /// <param name="page">The page that the validation handler is being removed from.</param>
        /// <param name="handler">The validation handler that is removed from the page.</param>
        /// <remarks>Multiple instances of handlers can be added, and when removing one, each instance currently bound
        /// will be removed.</remarks>
        public static void RemoveGlobalValidationErrorHandler(Page page, ValidationErrorHandler handler)
        {
            ValidationAPI.IRuleManager.RemoveGlobalValidationErrorHandler(page, handler);
        }
        
        /// <summary>
        /// Adds a validation error handler to an input control.
        /// </summary>
        /// <param name="control">The control to validate that will use the error handler.</param>
        /// <param name="handler">A validation error handler that will produce a error message near the control that failed its validation.</param>
        /// <remarks>Binding the handler multiple times at any level (global or control) is supported, though this is inadvisable because it can lead to not being able to unbind/remove a 
        /// handler if unscrupulous ways were used to bind multiple
        /// instances of it. 
        /// While control level handlers are fired before the higher-level ancestor (i.e. control page) 
        /// handlers, it is not advised that handlers be designed so that they determine if they should be run by whether or not some other handler was bound. This can lead 
        /// to unintended scenarios where handlers are bound and run at the wrong time.
        /// </remarks>
        public static void AddControlValidationErrorHandler(Control control, ValidationErrorHandler handler)
        {
            ValidationAPI.IRuleManager.AddControlValidationErrorHandler(control, handler);
        }

        /// <summary>
        /// Removes a validation error handler that was added to a control.
        /// </summary>
        /// <param name="control">The control that the validation handler is being removed from.</param>
        /// <param name="handler">The validation handler that is removed from the input control.</param>
        /// <remarks>Multiple instances of handlers can be added, and when removing one, each instance currently bound
        /// will be removed.</remarks>
        public static void RemoveControlValidationErrorHandler(Control control, ValidationErrorHandler handler)
        {
            ValidationAPI.IRuleManager.RemoveControlValidationErrorHandler(control, handler);
        }
        
        /// <summary>
        /// Checks for valid input in a Web Control.
        /// </summary>
        /// <param name="control">The control to validate.</param>
        /// <param name="errorMessage">If errorMessage is supplied as a non-null value, then the reason that the validation failed will
        /// be added to the List.</param>
        /// <param name="resetAfterTest">If true, after validation has occurred, if validation failed the control will be updated to not 
        /// indicate invalid input. (i.e. remove error messages, reset CSS class names, etc.). If false,
        /// after failed validation the control validation error indicators will remain in place.</param>
        /// <returns>Returns TRUE if the input control passed the validation and FALSE if the input control failed the the validation.</returns>
        public static Boolean IsValid(Control control, List<string> errorMessage = null, Boolean resetAfterTest = false)
        {
            // Passing a non-null list collects failure messages; null skips collecting them.
            return ValidationAPI.IRuleManager.IsValid(control, errorMessage, resetAfterTest);
        }

        /// <summary>
        /// Checks for valid input in a Web Page.
        /// </summary>
        /// <param name="page">The page to validate.</param>
        /// <param name="validationGroupName">The validation group name.</param>
        /// <param name="failureInfo">If failureInfo is supplied as a non-null value, then the reason that the validation failed will
        /// be added to the List.</param>
        /// <param name="resetAfterTest">If true, after validation has occurred, if validation failed the controls will be updated to not 
        /// indicate invalid input. (i.e. remove error messages, reset CSS class names, etc.). If false,
        /// after failed validation the control validation error indicators will remain in place.</param>
        /// <returns>Returns TRUE if the page passed the validation and FALSE if the page failed the the validation.</returns>
        public static Boolean IsValid(Page page, string validationGroupName = "", List<ValidationFailureInfo> failureInfo = null, Boolean resetAfterTest = false)
        {
            return ValidationAPI.IRuleManager.IsValid(page, validationGroupName, failureInfo, resetAfterTest);
        }

        /// <summary>
        /// Given a button that performs an AJAX or Postback that uses validation, this function sets up client validation to prevent postback when the page is not valid.
        /// </summary>
        /// <param name="control">The button.</param>
        /// <param name="validationGroupName">The validation group name. </param>
        public static void SetupOnClientClick(Control control, string validationGroupName)
        {
            ValidationUtilities.SetupOnClientClick(control, validationGroupName);
        }

        /// <summary>
        /// Gets or sets the IRuleManager implementation for this ValidationAPI
        /// </summary>
        public static IRuleManager IRuleManager 
        {
            get
            {
                // The factory is fetched with the default cache service on every access, so this
                // always reflects the factory currently cached at application level.
                return ValidationFactory.GetFactory().IRuleManager;
            }

            set
            {
                // Setting null clears the cached manager; the next read builds and wires a new
                // one.
                ValidationFactory.GetFactory().IRuleManager = value;
            }
        }
    }
}
