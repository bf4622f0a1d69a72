using ValidationCompareMode = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.ValidationCompareMode;
using ValidationCompareRule = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.CompareRule;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A JavaScript Validation Rule that validates a control passes a Compare.
    /// </summary>
    internal class CompareRule : CoreValidationRules
    {
        /// <summary>
        /// Returns null if ValidationRule holds a rule of another type, which would make the
        /// properties below throw.
        /// </summary>
        protected ValidationCompareRule CompareValidationRule
        {
            get { return this.ValidationRule as ValidationCompareRule; }
            set { this.ValidationRule = value; }
        }

        /// <summary>
        /// Initializes a new instance of the CompareRule class.
        /// </summary>
        public CompareRule()
            : base()
        {
            // The default compares for equality against no control, so AssociatedControlID must be
            // set before it is useful.
            CompareValidationRule = new ValidationCompareRule(ValidationCompareMode.equals, null, null);
        }

        /// <summary>
        /// Initializes a new instance of the CompareRule class.
        /// </summary>
        /// <param name="compareMode">The compare operator used when validating the control, e.g:  equals.</param>
        /// <param name="associatedControlID">The ID associated with the control that's being compared to.</param>
        /// <param name="errorMessage">The error message to display if the control is invalid.</param>
        public CompareRule(ValidationCompareMode compareMode, string associatedControlID, string errorMessage = "")
        {
            // The error message defaults to empty when not given.
            CompareValidationRule = new ValidationCompareRule(compareMode, associatedControlID, errorMessage);
        }

        /// <summary>
        /// Gets or sets a value indicating how to compare the value of the input control being validated with the value of 
        /// the control specified by the Operator and ControlID properties. For example, to check if 
        /// the value in the <see cref="AssociatedControlID" /> is equal to this control's field, set the Operator property to Equal.
        /// </summary>
        public ValidationCompareMode CompareMode
        {
            // Both properties read and write straight through to the wrapped rule, so changes
            // after construction take effect on it.
            get { return CompareValidationRule.CompareMode; }
            set { CompareValidationRule.CompareMode = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating the ID of the control to compare when performing a validation check. 
        /// </summary>
        public string AssociatedControlID
        {
            get { return CompareValidationRule.AssociatedControlID; }
            set { CompareValidationRule.AssociatedControlID = value; }
        }
    }
}
