using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;
using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Input base with validation
    /// </summary>
    public abstract class ValidatingInputBase<T,K,V> 
        : InputBase<T,K,V>        
        where T : class 
        where K : AllValidationRules 
    {
        public ValidatingInputBase() : base()
        {
        }

        /// <summary>
        /// Adds the rules.
        /// </summary>
        protected override void AddRules()
        {
            // The shared ErrorMessage is copied onto the default rule just before the rules are
            // added, so the rule carries the latest message. When there is no default rule, only
            // ValidationRules are added.
            if (DefaultValidationRule != null)
            {
                DefaultValidationRule.ErrorMessage = ErrorMessage;
            }

            RuleAdder<K>.AddRules(ValidationRules, ControlToValidate, ValidationGroup, DefaultValidationRule);
        }

        /// <summary>
        /// Gets or sets the error message.
        /// </summary>
        /// <value>
        /// The error message.
        /// </value>
        public string ErrorMessage
        {
            get;
            set;            
        }

        /// <summary>
        /// Gets or sets the default validation rule.
        /// </summary>
        /// <value>
        /// The default validation rule.
        /// </value>
        protected Rule DefaultValidationRule
        {
            get; 
            set;
        }
    }
}
