/*
 * Wraps the core decimal validation rule for use as a markup rule. Each constructor stores a fresh
 * core rule in the inherited ValidationRule, and DecimaValidationRule reads it back as the core
 * type.
 */
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public class DecimalRule : AllValidationRules
    {
        #region Properties
        protected Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.DecimalRule DecimaValidationRule
        {
            get
            {
                // Returns null, not an exception, when ValidationRule holds a different rule type.
                return ValidationRule as Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.DecimalRule;
            }
            set
            {
                ValidationRule = value;
            }
        }
        #endregion


        #region Constructors
        public DecimalRule()
        {
            this.DecimaValidationRule = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.DecimalRule();
        }


        /// <summary>
        /// The message is held by the core rule that the inherited ErrorMessage property reads.
        /// </summary>
        public DecimalRule(string errorMessage)
        {
            this.DecimaValidationRule = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.DecimalRule(errorMessage);
        }
        #endregion
    }
}
