using System;
using System.Collections.Generic;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Validates one control against another control;
    /// supports, lessThan, lessThanOrEquals, equals, 
    /// greaterThanOrEqual, and greaterThan 
    /// </summary>
    public class CompareValidator : InputValidator
    {
        private CompareString _comparer = null;

        #region Public Properties

        /// <summary>
        /// How the value should be compared
        /// </summary>
        public ValidationCompareMode CompareMode { get; set; }

        /// <summary>
        /// The control to compare on
        /// </summary>
        public string AssociatedControlID { get; set; }

        /// <summary>
        /// The comparer to use
        /// </summary>
        internal CompareString Comparer
        {
            get { return (_comparer) ?? (_comparer = new CompareString()); }
            set { _comparer = value; }
        }
        #endregion

        #region Constructors

        /// <summary>
        ///  Instantiates a new CompareValidator 
        /// </summary>
        /// <param name="controlToValidate">The control to validate</param>
        /// <param name="compareMode">How to compare the control</param>
        /// <param name="associatedControlID">The id of the control to compare it against</param>
        /// <param name="errorMessage">The error to render</param>
        public CompareValidator(Control controlToValidate, ValidationCompareMode compareMode, string associatedControlID, string errorMessage = "")
            : base(controlToValidate, errorMessage)
        {
            this.CompareMode = compareMode;
            this.AssociatedControlID = associatedControlID;
        }

        #endregion

        /// <summary>
        /// Performs the validation against associated control
        /// </summary>
        public override void Validate()
        {
            //Ensure we have a ControlToValidate
            if (ControlToValidate == null)
            {
                // These checks run before any lookup, so a misconfigured validator fails loudly
                // instead of reporting the field as invalid.
                throw new ArgumentNullException("ControlToValidate cannot be null!");
            }

            //Ensure we have an associated control
            if (String.IsNullOrEmpty(AssociatedControlID))
            {
                throw new ArgumentNullException("AssociatedControlID cannot be null");
            }

            //Get the associated control
            Control associatedControl = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.ValidationUtilities.GetAssociatedControl(ControlToValidate, AssociatedControlID);

            //Ensure we found the associated control
            if (associatedControl == null)
            {
                // A missing partner control is treated as a configuration error and throws, rather
                // than passing or failing the field.
                throw new InvalidOperationException("Could not find AssociatedControlID control: " + AssociatedControlID);
            }

            //Select appropriate comparer
            SelectComparer(ControlToValidate);

            //Perform validation on the selected comparer
            string value = GetControlValue(null) ?? string.Empty;
            // An empty associated value is passed as an empty string, not null, so every comparer
            // receives non-null input.
            string valueToCompare = GetControlValue(associatedControl) ?? string.Empty;

            // Comparer is CompareString unless SelectComparer found a date, decimal or integer
            // base control, so the same two strings can compare as text or as numbers depending on
            // the field type.
            Compare(value, valueToCompare);     
        }

        private void SelectComparer(Control control)
        {
            //WE need to identify what that basic control
            Control baseControl = ValidationUtilities.GetBaseControl(control);

            // A control outside an IValidatableTemplate has no base control and is compared as
            // text.
            if(baseControl == null)
            {
                //We don't have a base control, so leave the comparer at it's default: CompareString
                return;
            }

            var mappings = new Dictionary<string, Type>();
            mappings.Add(typeof(DateField).Name, typeof(CompareDate));
            mappings.Add(typeof(DecimalField).Name, typeof(CompareDecimal));
            mappings.Add(typeof(IntegerField).Name, typeof(CompareInteger));

            // Matching is by simple type name only, so a subclass of DateField with its own name
            // falls back to string comparison.
            string name = baseControl.GetType().Name;
            if (mappings.ContainsKey(name))
            {
                // Once set, the comparer stays on this instance; a later Validate call on a
                // control that has no base control keeps the comparer chosen earlier.
                Comparer = Activator.CreateInstance(mappings[name]) as CompareString;
            }
        }

        private void Compare(string value, string valueToCompare)
        {
            switch (CompareMode)
            {
                case ValidationCompareMode.lessThan:
                    IsValid = Comparer.CompareIsLessThan(value, valueToCompare);
                    break;
                case ValidationCompareMode.lessThanOrEquals:
                    IsValid = Comparer.CompareIsLessThanOrEqual(value, valueToCompare);
                    break;
                case ValidationCompareMode.equals:
                    IsValid = Comparer.CompareIsEqual(value, valueToCompare);
                    break; 
                case ValidationCompareMode.greaterThanOrEqual:
                    IsValid = Comparer.CompareIsGreaterThanOrEqual(value, valueToCompare);                        
                    break;
                case ValidationCompareMode.greaterThan:
                    IsValid = Comparer.CompareIsGreaterThan(value, valueToCompare);
                    break;
                default:
                    // This is reached only for an enum value outside the five handled modes;
                    // Enum.GetName gives null for such a value.
                    throw new InvalidOperationException("unknown CompareMode: " + Enum.GetName(typeof(ValidationCompareMode), CompareMode));
            }
        }
    }
}
