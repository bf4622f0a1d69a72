using System;
using System.Web.UI;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Maintains the clients control/rule map
    /// </summary>
    public class RuleAggregator : IRuleAggregator
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RuleAggregator"/> class.
        /// </summary>
        public RuleAggregator()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RuleAggregator"/> class.
        /// </summary>
        /// <param name="iRuleToJsonTranslator">rule to json</param>
        public RuleAggregator(IRuleToJsonTranslator iRuleToJsonTranslator)
        {
            // A translator passed in here replaces the lazily fetched factory instance.
            this.IRuleToJsonTranslator = iRuleToJsonTranslator;
        }

        private const string RULE_CACHE_ID = "JALLAVIK_FRAMEWORK_UI_VALIDATION_MANAGER_RULES";
        private IRuleToJsonTranslator _iRuleToJsonTranslator;
        private IDictionary<string,List<Rule>> _ruleLookupTable;
        private Page _page;

        /// <summary>
        /// Gets or sets the I rule to json translator.
        /// </summary>
        /// <value>
        /// The I rule to json translator.
        /// </value>
        public IRuleToJsonTranslator IRuleToJsonTranslator
        {
            // The translator is fetched from the factory on first use and kept for this instance
            // after that.
            get { return _iRuleToJsonTranslator ?? (_iRuleToJsonTranslator = ValidationFactory.GetFactory().IRuleToJsonTranslator); }
            set { _iRuleToJsonTranslator = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [client validation enabled].
        /// </summary>
        /// <value>
        /// <c>true</c> if [client validation enabled]; otherwise, <c>false</c>.
        /// </value>
        public bool ClientValidationEnabled
        {
            get { return this.IRuleToJsonTranslator.ClientValidationEnabled;}
            set { this.IRuleToJsonTranslator.ClientValidationEnabled = value; }
        }

        /// <summary>
        /// Gets or sets the page.
        /// </summary>
        /// <value>
        /// The page.
        /// </value>
        protected Page Page
        {
            get { return _page; }
            // A non-null page is stored. A null page falls to value.Page, which throws a
            // NullReferenceException, so Page can never be set to null.
            set { _page = (value != null) ? value : value.Page; }
        }

        /// <summary>
        /// Gets the rule lookup table.
        /// </summary>
        /// <value>
        /// The rule lookup table.
        /// </value>
        protected IDictionary<string, List<Rule>> RuleLookupTable
        {
            // The first access creates the table and binds the translator to the page, so Page
            // must already be set. The table is assigned before the page check, so if that check
            // throws once, later calls return the empty table and skip binding the translator.
            get
            {
                if (_ruleLookupTable == null)
                {
                    _ruleLookupTable = new Dictionary<string, List<Rule>>();
                    if (Page == null)
                    {
                        throw new InvalidOperationException("Page must be set before accessing rule lookup table");
                    }
                    IRuleToJsonTranslator.Initialize(Page, RuleLookupTableHandler);
                }
                return _ruleLookupTable;
            }
        }

        /// <summary>
        /// Adds the rule to client cache.
        /// </summary>
        /// <param name="control">The control to add the rule to.</param>
        /// <param name="rule">The rule to add.</param>
        public void AddRuleToClientCache(Control control, Rule rule)
        {
            if (control == null || rule == null)
            {
                throw new ArgumentNullException();
            }
            // Page is set first because the first read of RuleLookupTable needs it to initialize
            // the translator.
            this.Page = control.Page;

            List<Rule> rules;
            // Rules are keyed by the control's UniqueID, and several rules can be stored under one
            // key.
            if (RuleLookupTable.TryGetValue(control.UniqueID, out rules) == false)
            {
                rules = new List<Rule>();
                RuleLookupTable.Add(control.UniqueID, rules);
            }
            rules.Add(rule);
        }

        /// <summary>
        /// Removes the rule from client cache.
        /// </summary>
        /// <param name="control">The control to remove the rule from.</param>
        /// <param name="rule">The rule to remove.</param>
        public void RemoveRuleFromClientCache(Control control, Rule rule)
        {
            if (control == null || rule == null)
            {
                throw new ArgumentNullException();
            }

            List<Rule> rules;
            if (RuleLookupTable.TryGetValue(control.UniqueID, out rules) == true)
            {
                foreach (Rule t in rules)
                {
                    // Rules match by type name alone, so only the first stored rule of that type
                    // is removed. Stopping straight after Remove also keeps the foreach from going
                    // on over a list that has just changed.
                    if (t.GetType().Name == rule.GetType().Name)
                    {
                        rules.Remove(t);
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Removes all rules from cache for a control.
        /// </summary>
        /// <param name="control">The control to remove the rules from.</param>
        public void RemoveRulesFromClientCache(Control control)
        {
            if (control == null)
            {
                throw new ArgumentNullException();
            }

            List<Rule> rules;
            if (RuleLookupTable.TryGetValue(control.UniqueID, out rules) == true)
            {
                // The entry is cleared but the key stays, so the translator will still visit the
                // control and find no rules.
                rules.Clear();
            }
        }

        /// <summary>
        /// Gets the rules associated with each control in the lookup table.
        /// </summary>
        /// <param name="page">The page, containing the controls to search.</param>
        public IDictionary<string, List<Rule>> GetRulesForAllControls(Page page)
        {
            if (page == null)
            {
                throw new ArgumentNullException();
            }
            this.Page = page;
            return RuleLookupTable;
        }

        /// <summary>
        /// Gets the rules associated with the specified control.
        /// </summary>
        /// <param name="control">The control for which to find rules.</param>
        /// <returns>list of rules</returns>
        public List<Rule> GetRulesForControl(Control control)
        {
            if (control == null)
            {
                throw new ArgumentNullException();
            }
            // A control with no rules gets a new empty list that is not stored, so adding to it
            // does not reach the cache.
            Page = control.Page;
            List<Rule> rules;
            if (RuleLookupTable.TryGetValue(control.UniqueID, out rules) == false)
            {
                rules = new List<Rule>();
            }
            return rules;
        }

        /// <summary>
        /// Rule lookup table handler.  Bind this to the translator to get information about the rules
        /// associated with a given control. Rules can be added to clients for client side validation.
        /// </summary>
        /// <returns>A rule lookup table</returns>
        protected virtual IDictionary<string, List<Rule>> RuleLookupTableHandler()
        {
            // The translator calls this delegate to read the table, which only exists after a page
            // has been set here.
            return RuleLookupTable;
        }
    }
}
