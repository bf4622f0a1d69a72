/*
 * Wraps the core date validation rule so it can be declared as a markup rule. Both constructors
 * store a core rule in the shared ValidationRule, and DateValidationRule reads it back as the core
 * type.
 */
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public class DateRule : AllValidationRules
    {
        #region Properties
        protected Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.DateRule DateValidationRule
        {
            get
            {
                // The as cast yields null if ValidationRule holds a rule of another type.
                return ValidationRule as Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.DateRule;
            }
            set
            {
                ValidationRule = value;
            }
        }
        #endregion


        #region Constructors
        public DateRule()
        {
            this.DateValidationRule = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.DateRule();
        }


        /// <summary>
        /// Passes the message on to the core rule; ErrorMessage can change it later.
        /// </summary>
        public DateRule(string errorMessage)
        {
            this.DateValidationRule = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.DateRule(errorMessage);
        }
        #endregion
    }
}
