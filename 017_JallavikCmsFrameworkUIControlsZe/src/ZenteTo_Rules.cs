/*
 * Lets markup rules hand their core validation rules to the validation API. AllValidationRules
 * holds the core rule in ValidationRule, and ErrorMessage and the enable flags pass through to it,
 * so a subclass must set ValidationRule first. RuleAdder registers the required rules first, then
 * the others in list order, and finally a default rule only if no listed rule shares its type
 * name.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    [ParseChildren(ChildrenAsProperties = true)]
    public abstract class AllValidationRules
    {
        #region Properties
        /// <summary>
        /// Subclass constructors set this; if it is null, the pass-through properties throw.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public Rule ValidationRule { get; set; }

        /// <summary>
        /// Gets or sets the error message displayed when validation fails. 
        /// </summary>
        public string ErrorMessage
        {
            get
            {
                return this.ValidationRule.ErrorMessage;
            }
            set
            {
                this.ValidationRule.ErrorMessage = value;
            }
        }

        public virtual bool ClientValidationEnabled
        {
            get
            {
                return this.ValidationRule.ClientValidationEnabled;
            }
            set
            {
                this.ValidationRule.ClientValidationEnabled = value;
            }
        }

        public virtual bool ServerValidationEnabled
        {
            get
            {
                return this.ValidationRule.ServerValidationEnabled;
            }
            set
            {
                this.ValidationRule.ServerValidationEnabled = value;
            }
        }
        #endregion
    }

    internal static class RuleAdder<K> where K : AllValidationRules
    {
        /// <summary>
        /// Every registered rule, including the default, receives the given validation group.
        /// </summary>
        public static void AddRules(List<K> rules, System.Web.UI.Control controlToValidate, string validationGroup, Rule defaultValidationRule = null)
        {
            bool AddDefaultValidationRule = false;
            // When there is no default rule the name stays empty, which no type name matches, so
            // the flag remains false.
            string defaultValidationRuleName = defaultValidationRule != null ? defaultValidationRule.GetType().Name : "";

            AddRequiredRules(rules, controlToValidate, validationGroup);
            foreach (K rule in rules)
            {
                // Matching is by simple type Name, so a listed rule of the same class name
                // suppresses the default.
                AddDefaultValidationRule |= (rule.ValidationRule.GetType().Name == defaultValidationRuleName);
                // Required rules are skipped here because AddRequiredRules has already registered
                // them.
                if (rule.ValidationRule.GetType().Name != (typeof(RequiredRule).Name))
                {
                    AddRule(rule, controlToValidate, validationGroup);
                }
            }

            // With a default IntegerRule and a list holding only a RequiredRule, the default is
            // still added, after the required rule.
            if ((!AddDefaultValidationRule) && (defaultValidationRule != null))
            {
                defaultValidationRule.ValidationGroup = validationGroup;
                ValidationAPI.AddRule(controlToValidate, defaultValidationRule);
            }
        }

        private static void AddRequiredRules(List<K> rules, System.Web.UI.Control controlToValidate, string validationGroup)
        {
            foreach (K rule in rules)
            {
                // Matching is by type name, so any class named RequiredRule counts.
                if (rule.ValidationRule.GetType().Name == (typeof(RequiredRule).Name))
                {
                    AddRule(rule, controlToValidate, validationGroup);
                }
            }
        }

        private static void AddRule(K rule, System.Web.UI.Control controlToValidate, string validationGroup)
        {
            // Overwrites any group the rule already had.
            rule.ValidationRule.ValidationGroup = validationGroup;
            ValidationAPI.AddRule(controlToValidate, rule.ValidationRule);
        }
    }
}
