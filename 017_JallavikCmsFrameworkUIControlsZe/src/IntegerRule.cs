/*
 * Wraps the core integer validation rule as a markup rule. Both constructors put a new core rule
 * into the inherited ValidationRule, which the base class's ErrorMessage and enable flags then
 * read and write, and IntegerValidationRule returns it as the core type.
 */
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public class IntegerRule : AllValidationRules
    {
        #region Properties
        protected Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.IntegerRule IntegerValidationRule
        {
            get
            {
                // Yields null if ValidationRule was replaced with a rule of another type.
                return ValidationRule as Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.IntegerRule;
            }
            set
            {
                ValidationRule = value;
            }
        }
        #endregion


        #region Constructors
        public IntegerRule()
        {
            this.IntegerValidationRule = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.IntegerRule();
        }


        /// <summary>
        /// Passes the message to the core rule; ErrorMessage can later overwrite it.
        /// </summary>
        public IntegerRule(string errorMessage)
        {
            this.IntegerValidationRule = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.IntegerRule(errorMessage);
        }
        #endregion
    }
}
