using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Web.UI;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Utility methods to simplify development of validation controls.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class ValidationUtilities
    {
        #region Binding Property

        /// <summary>
        /// Sets up validation controls to use the OnClientClick
        /// </summary>
        /// <param name="control">The control to set it up for</param>
        public static void SetupOnClientClick(
            Control control,
            string validationGroupName)
        {
            if (control == null)
            {
                throw new ArgumentNullException("The control cannot be null!");
            }

            //Get existing OnClientClick
            string onClickValue = ((string)GetProperty(control, "OnClientClick")) ?? string.Empty;

            //Set the OnClientClick
            SetProperty(control, "OnClientClick", onClickValue);

            //Also set the validation group
            SetProperty(control, "ValidationGroup", (validationGroupName) ?? string.Empty);

            //Ensure causes validation is set
            SetProperty(control, "CausesValidation", true);
        }

        /// <summary>
        /// Gets the property with the specified name using reflection
        /// </summary>
        /// <param name="obj">Object containing propery</param>
        /// <param name="propertyName">Property to get</param>
        /// <returns>Value of property</returns>
        public static object GetProperty(object obj, string propertyName)
        {
            if (obj == null)
            {
                throw new ArgumentNullException("The object to retrieve the property from cannot be null!");
            }

            if (String.IsNullOrEmpty(propertyName))
            {
                throw new ArgumentNullException("The property-name cannot be null!");
            }

            // This finds public instance properties only. When the name is missing or has no
            // getter, it returns null rather than throwing, so callers cannot tell a missing
            // property from a null value.
            PropertyInfo property = obj.GetType().GetProperty(propertyName);
            if (property == null
                || !property.CanRead)
            {
                return null;
            }

            // A getter that throws surfaces as TargetInvocationException.
            return property.GetValue(obj, null);
        }

        /// <summary>
        /// Sets the value on the property provided
        /// </summary>
        /// <param name="obj">Object to set property on!</param>
        /// <param name="propertyName">property to set</param>
        /// <param name="value">value to set</param>
        /// <returns>TRUE if set, FALSE otherwise</returns>
        public static bool SetProperty(object obj, string propertyName, object value)
        {
            if (obj == null)
            {
                throw new ArgumentNullException("The object to set the property on cannot be null!");
            }

            if (String.IsNullOrEmpty(propertyName))
            {
                throw new ArgumentNullException("The property-name cannot be null!");
            }

            PropertyInfo property = obj.GetType().GetProperty(propertyName);
            // It returns false instead of throwing when the property is absent or read-only, so
            // the calls above silently do nothing on controls without these properties.
            if (property == null
                || !property.CanWrite)
            {
                return false;
            }

            property.SetValue(obj, value, null);
            return true;
        }
        #endregion

        #region Attribute Support

        /// <summary>
        /// Gets the name of the attribute for the object. Valid for any Attribute of type T that has a "Name" property attribute.
        /// </summary>
        /// <typeparam name="T">Attribute type</typeparam>
        /// <param name="obj">Object to get attribute name from</param>
        /// <returns>Name of attribute</returns>
        public static string GetAttributePropertyName<T>(object obj)
        {
            if (obj == null)
            {
                throw new ArgumentNullException("The object to get the attribute property name from cannot be null!");
            }

            // TypeDescriptor includes type attributes and any attributes added at runtime; only
            // the first attribute of type T is used.
            IEnumerable<T> att = TypeDescriptor.GetAttributes(obj).OfType<T>();

            if ((att != null) && (att.Count() > 0))
            {
                T attFirst = att.First();
                if (attFirst != null)
                {
                    // The cast expects the attribute's Name to be a string, and it yields null
                    // when the attribute has no Name property.
                    return (string)GetProperty(attFirst, "Name");
                }
            }

            //Fall back to having no attribute!
            return null;
        }

        /// <summary>
        /// Gets the property value associated with the attribute name
        /// </summary>
        /// <typeparam name="T">Attribute type</typeparam>
        /// <param name="obj">Object to retrieve property value from</param>
        /// <returns>Value of property</returns>
        public static object GetAttributePropertyValue<T>(object obj)
        {
            if (obj == null)
            {
                throw new ArgumentNullException("The object to get the attribute property value from cannot be null!");
            }

            string propName = GetAttributePropertyName<T>(obj);
            if (!String.IsNullOrEmpty(propName))
            {
                // Two-step lookup: the attribute names a property, and that property's value is
                // returned.
                return GetProperty(obj, propName);
            }

            return null;
        }
        #endregion

        #region Control Container

        /// <summary>
        /// Gets all validatable controls that are tied to the containing control
        /// </summary>
        /// <param name="containerControl">The control container</param>
        /// <returns>A list of InputValdiator controls</returns>
        public static List<Control> GetAllValidatingChildControls(Control containerControl)
        {
            if (containerControl == null)
            {
                throw new ArgumentNullException("The control cannot be null!");
            }
            if (containerControl.Page == null)
            {
                throw new ArgumentNullException("The control must exist on the page!");
            }


            var page = containerControl.Page;
            List<Control> validatableControls = new List<Control>();

            if (page.Validators != null)
            {
                // Only items in page.Validators that implement IValidationPackage are considered.
                foreach (IValidationPackage validator in page.Validators.OfType<IValidationPackage>())
                {
                    // This matches the container's UniqueID or IDs nested beneath it, so a sibling
                    // such as "Form10" is not included for the container "Form1".
                    if (validator.ControlToValidateUniqueID == containerControl.UniqueID
                        || validator.ControlToValidateUniqueID.StartsWith(containerControl.UniqueID + "$"))
                    {
                        // The search starts at page.Form, so it never finds controls that lie
                        // outside the form.
                        Control matchingControl = page.Form.FindControl(validator.ControlToValidateUniqueID);

                        if (matchingControl != null)
                        {
                            // A control with several validators is added once per validator, so it
                            // is checked and reported several times.
                            validatableControls.Add(matchingControl);
                        }
                    }
                }
            }

            return validatableControls;
        }

        /// <summary>
        /// Returns whether or not all child control of the common parent control are valid
        /// </summary>
        /// <param name="containerControl">Common parent container</param>
        /// <param name="errorMessages">List of error messages</param>
        /// <param name="resetAfterTest">Whether or not to reset the control after testing</param>
        /// <returns>TRUE if valid, FALSE otherwise</returns>
        public static bool AreChildrenValid(Control containerControl, List<string> errorMessages = null, bool resetAfterTest = false)
        {
            if (containerControl == null)
            {
                throw new ArgumentNullException("The control cannot be null!");
            }
            if (containerControl.Page == null)
            {
                throw new ArgumentNullException("The control must exist on the page!");
            }
                        
            //Get all validatable controls
            List<Control> validatableControls = GetAllValidatingChildControls(containerControl);

            bool allValid = true;
            foreach (Control control in validatableControls)
            {
                // Every control is checked even after a failure, so errorMessages gathers all
                // failures and not only the first.
                bool isValid = ValidationAPI.IsValid(control, errorMessages, resetAfterTest);
                if (!isValid)
                {
                    allValid = false;
                }
            }

            return allValid;
        }
        #endregion

        #region Groups/Pages
        /// <summary>
        /// Checks if the group of rules is valid (currently only for page-level testing)
        /// </summary>
        /// <param name="validationGroup">The validation group to check</param>
        /// <param name="page">The page holding the validators</param>
        /// <param name="errorMessages">List receiving the error messages</param>
        /// <param name="resetAfterTest">Whether or not to clear the page-level error after testing</param>
        /// <returns>TRUE if valid, FALSE otherwise</returns>
        public static bool IsGroupValid(string validationGroup, System.Web.UI.Page page, List<string> errorMessages, bool resetAfterTest = false)
        {
            if (string.IsNullOrEmpty(validationGroup))
            {
                throw new ArgumentNullException("The validation group must be specified!");
            }
            if (page == null)
            {
                throw new ArgumentNullException("The page cannot be null!");
            }

            bool valid = true;

            if (page.Validators != null)
            {
                foreach (IValidationPackage validator in page.Validators)
                {
                    // The group comparison is exact and case-sensitive; validators with a null
                    // group throw here.
                    if (validator.ValidationGroup.Equals(validationGroup))
                    {
                        validator.Validate();
                        valid &= validator.IsValid;

                        if (!validator.IsValid)
                        {
                            errorMessages.Add(validator.ErrorMessage);
                            if (resetAfterTest)
                            {
                                validator.ClearPageLevelError();
                            }
                            // Stops at the first failing validator, so only one message is added
                            // and later validators in the group are not run. errorMessages must
                            // not be null once a failure occurs.
                            return false;
                        }
                    }
                }
            }
            return valid;
        }

        /// <summary>
        /// Gets all error messages from the validators used on the page.
        /// </summary>
        /// <param name="page">The page to get the error messages for.</param>
        /// <returns>A collection of error messages.</returns>
        public static List<string> GetValidationErrors(Page page)
        {
            if (page == null)
            {
                throw new ArgumentNullException("Page cannot be null!");
            }

            List<string> errors = new List<string>();

            // This reads IsValid as it stands and does not run Validate, so it should be called
            // after validation has run.
            foreach (IValidator validator in page.Validators)
            {
                if (!validator.IsValid)
                {
                    errors.Add(validator.ErrorMessage);
                }
            }

            return errors;
        }
        #endregion

        #region Association Support

        /// <summary>
        /// Attempts to find an associated control by looking up the Composite hierarchy from the control to validate.
        /// </summary>
        /// <param name="controlToValidate">The current control, regardless of what type it is.</param>
        /// <param name="associatedControlID">The Control ID of the control we are looking for.</param>
        /// <returns>If found, the Control instance. Else returns NULL.</returns>
        public static Control GetAssociatedControl(Control controlToValidate, string associatedControlID)
        {
            //Ensure we have a ControlToValidate
            if (controlToValidate == null)
            {
                throw new ArgumentNullException("ControlToValidate cannot be null!");
            }

            //Ensure we have an associated control
            if (String.IsNullOrEmpty(associatedControlID))
            {
                throw new ArgumentNullException("AssociatedControlID cannot be null");
            }

            //Get the parent container for the input field
            Control controlContainer = controlToValidate.NamingContainer ?? controlToValidate.Parent;

            //Determine if this is a field in a template.
            if (controlContainer is IValidatableTemplate)
            {
                //It is a field in a template!

                //We need to back up one control container in order to FindControl using the AssociatedControlID.
                controlContainer = controlContainer.NamingContainer ?? controlContainer.Parent;

                //We should have a controlContainer!
                if (controlContainer != null)
                {
                    // A template field whose outer container is null falls through to the final
                    // search below.
                    return ValidationUtilities.FindSiblingControl(controlContainer, associatedControlID);
                }
            }
            else
            {
                //If it isn't a field in a template, the code will fall out of this if and then get caught by FindSiblingControl(controlToValidate)

                //Try to find the control by looking at the sibling control of the sibling controls
                Control control = ValidationUtilities.FindSiblingControl(controlContainer, associatedControlID);
                if (control != null)
                {
                    return control;
                }
            }

            //If the code has fallen out of the ifs, then the control is not a field within a template, try to just find the control.
            return FindSiblingControl(controlToValidate, associatedControlID);
        }

        /// <summary>
        /// Gets the parent control's container.
        /// </summary>
        /// <param name="controlToValidate">Control to get parent from.</param>
        /// <returns>Parent control.</returns>
        public static Control GetBaseControlContainer(Control controlToValidate)
        {
            var control = GetBaseControl(controlToValidate);

            if(control == null)
            {
                return null;
            }

            return control.NamingContainer ?? control.Parent;
        }

        /// <summary>
        /// Gets the parent control.
        /// </summary>
        /// <param name="controlToValidate">Control to get parent for.</param>
        /// <returns>Parent control.</returns>
        public static Control GetBaseControl(Control controlToValidate)
        {
            var template = GetTemplate(controlToValidate);
            if(template != null)
            {
                // It returns the template's Container, not the control passed in.
                return template.Container;
            }
            return null;
        }

        /// <summary>
        /// Gets the given control's template
        /// </summary>
        /// <param name="controlToValidate">Control to get template for.</param>
        /// <returns>The template.</returns>
        public static IValidatableTemplate GetTemplate(Control controlToValidate)
        {
            // It returns null when the naming container, or the parent if there is none, is not an
            // IValidatableTemplate.
            return (controlToValidate.NamingContainer ?? controlToValidate.Parent) as IValidatableTemplate;
        }

        /// <summary>
        /// Attempts to find a control on a hierarchy.
        /// </summary>
        /// <param name="control">A control anywhere on the hierarchy you are trying to look in.</param>
        /// <param name="id">The ID of the control you are trying to get.</param>
        /// <returns>If found, the Control instance. Else returns NULL.</returns>
        public static Control FindSiblingControl(Control control, string id)
        {
            if (control == null || String.IsNullOrEmpty(id))
            {
                return null;
            }

            // A control with no container searches its own children.
            var parent = control.NamingContainer ?? control.Parent ?? control as Control;

            if (parent == null)
            {
                return null;
            }

            // FindControl searches only within parent's naming scope and does not go up to
            // enclosing containers.
            return parent.FindControl(id);
        }
        #endregion

        #region Client-side management

        /// <summary>
        /// Compiles the client id of the associated control
        /// </summary>
        /// <param name="uniqueID">The controls unique id</param>
        /// <param name="associatedControlID">The associated control's id</param>
        /// <returns>The associated controls client id</returns>
        public static string GetAssociatedValidatableControlClientID(string uniqueID, string associatedControlID)
        {
            // This relies on HttpContext.Current, so it works only while a page request is being
            // handled.
            Page page = System.Web.HttpContext.Current.Handler as Page;

            if (page == null)
            {
                throw new InvalidOperationException("This rule can only be applied to controls on a Page.");
            }


            Control controlToValidate = page.FindControl(uniqueID);

            if (controlToValidate == null)
            {
                throw new InvalidOperationException("The control to be validated could not be found.");
            }

            Control associatedControl = GetAssociatedControl(controlToValidate, associatedControlID);

            if (associatedControl == null)
            {
                throw new ArgumentNullException("The associated control could not be found.");
            }

            string clientID = string.Empty;

            var validatable = associatedControl as IValidatableObject;

            // A validatable wrapper is replaced by the inner input it validates, so client scripts
            // target the real input element.
            if(validatable != null)
            {
                clientID = validatable.ControlToValidate.ClientID;
            }
            else
            {

                clientID = associatedControl.ClientID;
            }

            return clientID;
        }
        #endregion
    }
}
