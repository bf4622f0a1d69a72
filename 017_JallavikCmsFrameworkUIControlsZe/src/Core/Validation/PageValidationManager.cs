using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Server page validation-manager - the server-side validation interface
    /// </summary>
    public class PageValidationManager : IPageValidationManager
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PageValidationManager"/> class.
        /// </summary>
        public PageValidationManager()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PageValidationManager"/> class.
        /// </summary>
        /// <param name="iPageRuleTransformer">rule to asp.net validator transformer</param>
        /// <param name="iValidationPackageResolver">page validation manager</param>
        public PageValidationManager(IPageRuleTransformer iPageRuleTransformer, IValidationPackageResolver iValidationPackageResolver)
        {
            this.IPageRuleTransformer = iPageRuleTransformer;
            this.IValidationPackageResolver = iValidationPackageResolver;
        }

        private IPageRuleTransformer _iPageRuleTransformer;
        private IValidationPackageResolver _iValidationPackageResolver;

        /// <summary>
        /// Gets or sets the I page rule transformer.
        /// </summary>
        /// <value>
        /// The I page rule transformer.
        /// </value>
        public IPageRuleTransformer IPageRuleTransformer
        {
            get { return _iPageRuleTransformer ?? (_iPageRuleTransformer = ValidationFactory.GetFactory().IPageRuleTransformer); }
            set { _iPageRuleTransformer = value; }
        }

        /// <summary>
        /// Gets or sets the I validation package resolver.
        /// </summary>
        /// <value>
        /// The I validation package resolver.
        /// </value>
        public IValidationPackageResolver IValidationPackageResolver
        {
            get { return _iValidationPackageResolver ?? (_iValidationPackageResolver = ValidationFactory.GetFactory().IValidationPackageResolver); }
            set { _iValidationPackageResolver = value; }
        }

        /// <summary>
        /// Adds the rule to page.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="rule">The rule to add to the control.</param>
        public void AddRuleToPage(Control controlToValidate, Rule rule)
        {
            IValidator validator = IPageRuleTransformer.TransformRule(controlToValidate, rule);
            if (validator != null)
            {
                var baseValidator = validator as BaseValidator;
                if (baseValidator != null)
                {
                    // The page is set on the validator before it is used, because the validator is
                    // never added to the control tree.
                    baseValidator.Page = controlToValidate.Page;
                }
                // A package is created only when the control has none, and creating one adds it to
                // the parent's Controls collection.
                IValidationPackage validationPackage = IValidationPackageResolver.GetValidationPackage(controlToValidate) ?? AddNewValidationPackageToPage(controlToValidate);
                if (validationPackage != null)
                {
                    // Rules with server validation disabled are not added to the package, but the
                    // package is still created and still takes the rule's validation group.
                    if (rule.ServerValidationEnabled)
                    {
                        validationPackage.Add(validator);
                    }
                    // A non-empty group replaces the package's group, so the package ends up with
                    // the group of the last rule that set one.
                    if (!string.IsNullOrEmpty(rule.ValidationGroup))
                    {
                        validationPackage.ValidationGroup = rule.ValidationGroup;
                    }
                }
            }
        }

        /// <summary>
        /// Removes the rule from page.
        /// </summary>
        /// <param name="controlToValidate">control containing the rule to be removed</param>
        /// <param name="validationRule">rule to be removed</param>
        public void RemoveRuleFromPage(Control controlToValidate, Rule validationRule)
        {
            // A new validator is built only to get its type, because the package removes by type
            // name and not by reference.
            IValidator validator = validationRule.BuildServerSideValidator(controlToValidate);
            if (validator != null)
            {
                IValidationPackage validationPackage = IValidationPackageResolver.GetValidationPackage(controlToValidate);
                if (validationPackage != null)
                {
                    validationPackage.Remove(validator);
                }
            }
        }

        /// <summary>
        /// Removes all rules from page for a given control.
        /// </summary>
        /// <param name="controlToValidate">control containing rules to be removed</param>
        public void RemoveRulesFromPage(Control controlToValidate)
        {
            var validationPackage = IValidationPackageResolver.GetValidationPackage(controlToValidate);
            if (validationPackage != null)
            {
                validationPackage.RemoveAllValidators();
            }
        }

        /// <summary>
        /// Gets the validation package for a given control.
        /// </summary>
        /// <param name="controlToValidate">control which contains the package to be gotten</param>
        /// <returns>validation package for given control</returns>
        public IValidationPackage GetValidationPackage(Control controlToValidate)
        {
            return IValidationPackageResolver.GetValidationPackage(controlToValidate);
        }

        /// <summary>
        /// Adds a global validation error handler to all controls on the indicated page.
        /// </summary>
        /// <param name="page">The page containing the controls to receive the validation error handler.</param>
        /// <param name="handler">The validation error handler to be added.</param>
        public void AddGlobalValidationErrorHandler(Page page, ValidationErrorHandler handler)
        {
            // Only packages that already exist get the handler, so controls that receive rules
            // later do not get this global handler.
            foreach (var package in IValidationPackageResolver.GetAllValidationPackages(page))
            {
                package.ErrorHandler += handler;
            }
        }

        /// <summary>
        /// Removes a global validation error handler from all controls on the indicated page.
        /// </summary>
        /// <param name="page">The page containing the controls to have the validation error handler removed from.</param>
        /// <param name="handler">The global validation error handler to remove.</param>
        public void RemoveGlobalValidationErrorHandler(Page page, ValidationErrorHandler handler)
        {
            foreach (var package in IValidationPackageResolver.GetAllValidationPackages(page))
            {
                package.ErrorHandler -= handler;
            }
        }

        /// <summary>
        /// Addes an error handler to a specific control.
        /// </summary>
        /// <param name="control">The control.</param>
        /// <param name="handler">The handler.</param>
        public void AddControlValidationErrorHandler(Control control, ValidationErrorHandler handler)
        {
            var package = IValidationPackageResolver.GetValidationPackage(control);
            if (package != null)
            {
                package.ErrorHandler += handler;
            }
        }

        /// <summary>
        ///  Removes an error handler from a specific control.
        /// </summary>
        /// <param name="control">The control.</param>
        /// <param name="handler">The handler.</param>
        public void RemoveControlValidationErrorHandler(Control control, ValidationErrorHandler handler)
        {
            var package = IValidationPackageResolver.GetValidationPackage(control);
            if (package != null)
            {
                package.ErrorHandler -= handler;
            }
        }

        /// <summary>
        /// Gets the control validation errors.
        /// </summary>
        /// <param name="page">The page to search for errors</param>
        /// <returns>
        /// List of errors as strings
        /// </returns>
        public List<string> GetValidationErrors(Page page)
        {
            if (page == null)
            {
                throw new ArgumentNullException("Page cannot be null!");
            }
            List<string> errorMessages = new List<string>();
            foreach (var validatorObject in page.Validators)
            {
                IValidator validator = (IValidator)validatorObject;
                if (validator.IsValid == false)
                {
                    errorMessages.Add(validator.ErrorMessage);
                }
            }
            return errorMessages;
        }

        /// <summary>
        /// Determines whether the the specified control has a valid state.
        /// </summary>
        /// <param name="controlToValidate">the control to check for a valid state</param>
        /// <param name="errorMessage">a list to hold any error messages found</param>
        /// <param name="resetAfterTest">This reset the page level error after a test only (does not reset sub-errors, only the error that could probably be seen by the client)</param>
        /// <returns>if the specified control is valid</returns>
        public bool IsValid(Control controlToValidate, List<string> errorMessage, bool resetAfterTest = false)
        {
            if (controlToValidate == null)
            {
                throw new ArgumentNullException();
            }
            IValidationPackage validationPackage = GetValidationPackage(controlToValidate);
            if (validationPackage != null)
            {
                validationPackage.Validate();
                bool isValid = validationPackage.IsValid;
                // The result is read before any reset, so clearing the page-level error afterwards
                // does not change what is returned.
                if (validationPackage.IsValid == false && errorMessage != null)
                {
                    errorMessage.Add(validationPackage.ErrorMessage);
                }
                if (resetAfterTest)
                {
                    validationPackage.ClearPageLevelError();
                }

                return isValid;
            }
            return true; //Note!!!  This returns valid, because there is no package to test, and no package means everything is valid.
        }

        /// <summary>
        /// Determines whether the specified page is valid.
        /// Use the failure information to disect what Validation or Validator on the page had and issue, if any.
        /// </summary>
        /// <param name="page">The page containing the controls to check for validity</param>
        /// <param name="validationGroupName">Name of the validation group.</param>
        /// <param name="failureInfo">if last based, this holds information about the cause of a validation failure</param>
        /// <param name="resetAfterTest">This reset the page level error after a test only (does not reset sub-errors, only the error that could probably be seen by the client)</param>
        /// <returns>
        ///   <c>true</c> if the specified page is valid; otherwise, <c>false</c>.
        /// </returns>
        public bool IsValid(Page page, string validationGroupName = "", List<ValidationFailureInfo> failureInfo = null, bool resetAfterTest = false)
        {
            if (page == null)
            {
                throw new ArgumentNullException("Page cannot be null!");
            }

            // Despite its name, this flag means valid. It starts true and is set to false on the
            // first failing package, and checking still goes on so that failureInfo lists every
            // failure.
            bool anyErrors = true;
            // Only validators that are packages and whose group equals the given name are checked,
            // so the default "" matches only packages with no group set.
            foreach (var validatorObject in page.Validators)
            {
                //We use the Experimental IValidationPackages, allowing for full-control of all interactions
                IValidationPackage iValidationPackage = ((IValidator)validatorObject) as IValidationPackage;
                if (iValidationPackage != null && iValidationPackage.ValidationGroup == validationGroupName)
                {
                    iValidationPackage.Validate();
                    if (iValidationPackage.IsValid == false)
                    {
                        anyErrors = false; 
                        if (failureInfo != null)
                        {
                            ValidationFailureInfo val = new ValidationFailureInfo();
                            val.ErrorMessage = iValidationPackage.ErrorMessage;
                            val.UniqueID = iValidationPackage.ControlToValidateUniqueID;
                            failureInfo.Add(val);
                        }
                        if (resetAfterTest)
                        {
                            iValidationPackage.ClearPageLevelError();
                        }
                    }
                }
            }
            return anyErrors;
        }

        /// <summary>
        /// Adds a new validation package to the indicated page.
        /// </summary>
        /// <param name="control">The control.</param>
        /// <returns>the new IValidationPackage</returns>
        protected IValidationPackage AddNewValidationPackageToPage(Control control)
        {
            if (control == null)
            {
                throw new ArgumentNullException();
            }
            if (control.Parent == null)
            {
                throw new InvalidOperationException("Cannot add ValidationPackage to " + control.ID + ".Parent.Controls: Parent control is null!");
            }
            // The package is added to the parent's Controls, so a parent whose collection is
            // read-only is turned away here with a clear message.
            if (control.Parent.Controls.IsReadOnly == true)
            {
                throw new InvalidOperationException("Cannot add ValidationPackage to " + control.ID + ".Parent.Controls: Parent.Controls currently set to Read-Only!");
            }
            return new ValidationPackage(control);
        }
    }
}
