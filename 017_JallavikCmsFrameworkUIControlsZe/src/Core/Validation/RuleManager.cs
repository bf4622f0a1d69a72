using System;
using System.Web.UI;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Controls interaction with all rules.
    /// Setting up and determining validity are done overall, page-wide or form-wide.
    /// </summary>
    public class RuleManager : IRuleManager
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RuleManager"/> class.
        /// </summary>
        public RuleManager()
        {
        }
        
        /// <summary>
        /// Initializes a new instance of the <see cref="RuleManager"/> class.
        /// </summary>
        /// <param name="iPageValidationManager"></param>
        /// <param name="iRuleAggregator"></param>
        /// <param name="iClientDependencyService"></param>
        public RuleManager(IPageValidationManager iPageValidationManager, IRuleAggregator iRuleAggregator, IClientDependencyService iClientDependencyService)
        {
            this.IPageValidationManager = iPageValidationManager;
            this.IRuleAggregator = iRuleAggregator;
            this.IClientDependencyService = iClientDependencyService;
        }


        private IPageValidationManager _iPageValidationManager;
        private IRuleAggregator _iRuleAggregator;
        private IClientDependencyService _iClientDependencyService;
        private Dictionary<string, Dictionary<string, bool>> _controlRulesLookupTable;

        /// <summary>
        /// Gets or sets the I page validation manager.
        /// </summary>
        /// <value>
        /// The I page validation manager.
        /// </value>
        public IPageValidationManager IPageValidationManager
        {
            // The factory instance is fetched on first access through the setter and kept for this
            // manager after that.
            get { return _iPageValidationManager ?? (IPageValidationManager = ValidationFactory.GetFactory().IPageValidationManager); }
            set { _iPageValidationManager = value; }
        }

        /// <summary>
        /// Gets or sets the I rule aggregator.
        /// </summary>
        /// <value>
        /// The I rule aggregator.
        /// </value>
        public IRuleAggregator IRuleAggregator
        {
            get { return _iRuleAggregator ?? (IRuleAggregator = ValidationFactory.GetFactory().IRuleAggregator); }
            set { _iRuleAggregator = value; }
        }

        /// <summary>
        /// Gets or sets the I client dependency service.
        /// </summary>
        /// <value>
        /// The I client dependency service.
        /// </value>
        public IClientDependencyService IClientDependencyService
        {
            get { return _iClientDependencyService ?? (IClientDependencyService = ValidationFactory.GetFactory().IClientDependencyService); }
            set { _iClientDependencyService = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether client validation is enabled.
        /// </summary>
        /// <value>
        /// <c>true</c> if [client validation enabled]; otherwise, <c>false</c>.
        /// </value>
        public bool ClientValidationEnabled
        {
            // This setting goes through to the aggregator and from there to the translator, so all
            // three share one flag.
            get { return this.IRuleAggregator.ClientValidationEnabled; }
            set { this.IRuleAggregator.ClientValidationEnabled = value; }
        }

        /// <summary>
        /// Adds a rule to a control.
        /// </summary>
        /// <param name="controlToValidate">The control to add the rule to.</param>
        /// <param name="validationRule">The validation rule to add to the control.</param>
        public void AddRule(Control controlToValidate, Rule validationRule)
        {
            if (validationRule == null || controlToValidate == null)
            {
                throw new ArgumentNullException();
            }
            // A page is required because the rule's client ID, the validation package and the
            // client cache all depend on the control already being on the page.
            if (controlToValidate.Page == null)
            {
                throw new InvalidOperationException("Rule cannot be applied until the control has been added to the page!");
            }
            // IsDuplicate also records the rule's type name for this control. Rules that allow
            // copies are recorded too, so RemoveRule and RemoveRules, which check that table, find
            // them.
            if (IsDuplicate(controlToValidate, validationRule) && validationRule.PreventCopiesOfThisTypeOnAControl)
            {
                throw new InvalidOperationException("Only one of this type of rule is allowed per control: " + validationRule.GetType().Name);
            }
            // The work is done on a clone, so the caller's rule object is never tied to this
            // control.
            Rule rule = validationRule.Clone();
            // The clone gets its UniqueID and ClientID before it is added to the page and cached,
            // because both the server validator and the client-side check look up the control
            // through those values.
            RegisterClientDependencies(controlToValidate, rule);
            AssignRuleToControl(controlToValidate, rule);
            AddRuleToPage(controlToValidate, rule);
            AddRuleToClientCache(controlToValidate, rule);
        }

        /// <summary>
        /// Removes a rule from a control.
        /// </summary>
        /// <param name="controlToValidate">The control to remove the rule from.</param>
        /// <param name="validationRule">The validation rule to remove from the given control.</param>
        public void RemoveRule(Control controlToValidate, Rule validationRule)
        {
            if (controlToValidate == null || validationRule == null)
            {
                throw new ArgumentNullException();
            }

            // Only rules found in the control table are removed, so a rule whose type name was
            // never recorded is left in place on both the page and the client.
            if (RulesTableHasRuleForControl(controlToValidate, validationRule))
            {
                IPageValidationManager.RemoveRuleFromPage(controlToValidate, validationRule);
                IRuleAggregator.RemoveRuleFromClientCache(controlToValidate, validationRule);
                RemoveRuleFromControlTable(controlToValidate, validationRule);
            }
        }

        /// <summary>
        /// Removes all rules from a control.
        /// </summary>
        /// <param name="controlToValidate">The control to remove rules from.</param>
        public void RemoveRules(Control controlToValidate)
        {
            if (controlToValidate == null)
            {
                throw new ArgumentNullException();
            }
            // Removal works only for controls that have an entry in the control table.
            if (RulesTableHasRulesForControl(controlToValidate))
            {
                IPageValidationManager.RemoveRulesFromPage(controlToValidate);
                IRuleAggregator.RemoveRulesFromClientCache(controlToValidate);
                RemoveRulesFromControlTable(controlToValidate);
            }
        }

        /// <summary>
        /// Determines whether the specified control has a valid state.
        /// </summary>
        /// <param name="controlToValidate">The control to check.</param>
        /// <param name="errorMessage">Holds validation failure error messages</param>
        /// <param name="resetAfterTest">resets failure states after test</param>
        /// <returns>
        ///   <c>true</c> if valid; otherwise, <c>false</c>.
        /// </returns>
        public bool IsValid(Control controlToValidate, List<string> errorMessage, bool resetAfterTest = false)
        {
            if (controlToValidate == null)
            {
                throw new ArgumentNullException();
            }
            // Throws here on a null control before the call reaches the page validation manager.
            return IPageValidationManager.IsValid(controlToValidate, errorMessage, resetAfterTest);
        }

        /// <summary>
        /// Determines whether all controls associated with given group are valid.
        /// </summary>
        /// <param name="page">all controls on a page</param>
        /// <param name="validationGroupName">name to match in the group test</param>
        /// <param name="failureInfo">if not null, this holds failure info</param>
        /// <param name="resetAfterTest">resets errors after test</param>
        /// <returns>True if valid</returns>
        public bool IsValid(Page page, string validationGroupName = "", List<ValidationFailureInfo> failureInfo = null, bool resetAfterTest = false)
        {
            if (page == null)
            {
                throw new ArgumentNullException("Page cannot be null!");
            }
            return IPageValidationManager.IsValid(page, validationGroupName, failureInfo, resetAfterTest);
        }

        /// <summary>
        /// Gets the validation error for the given control
        /// </summary>
        /// <param name="controlToValidate">control on which check for validation error.</param>
        /// <returns>validation error message</returns>
        public string GetValidationError(Control controlToValidate)
        {
            if (controlToValidate == null)
            {
                throw new ArgumentNullException("Control cannot be null!");
            }
            var package = IPageValidationManager.GetValidationPackage(controlToValidate);
            // The result is empty when the control has no package or when the package is valid;
            // otherwise it is the package's error message.
            return (package != null) ? ((package.IsValid == false) ? package.ErrorMessage : string.Empty) : string.Empty;
        }

        /// <summary>
        /// Sets the validation group for the control and its rules.
        /// </summary>
        /// <param name="control">The control.</param>
        /// <param name="validationGroup">The validation group.</param>
        public void SetValidationGroup(Control control, string validationGroup)
        {
            // Throws here on a null control instead of letting the page validation manager handle
            // it.
            if (control == null)
            {
                throw new ArgumentNullException("Control cannot be null!");
            }
            if (control.Page == null)
            {
                throw new InvalidOperationException("ValidationGroup cannot be applied until the control has been added to the page!");
            }
            // The group is set on both the server package and the cached rules, so the server
            // check and the client script see the same group.
            var validationPackage = IPageValidationManager.GetValidationPackage(control);
            if (validationPackage != null)
            {
                validationPackage.ValidationGroup = validationGroup;
            }
            foreach (var rule in IRuleAggregator.GetRulesForControl(control))
            {
                rule.ValidationGroup = validationGroup;
            }
        }

        /// <summary>
        /// Adds a global validation error handler.
        /// </summary>
        /// <param name="page">The page.</param>
        /// <param name="handler">The event to add.</param>
        public void AddGlobalValidationErrorHandler(Page page, ValidationErrorHandler handler)
        {
            IPageValidationManager.AddGlobalValidationErrorHandler(page, handler);
        }

        /// <summary>
        /// Removes a global validation error handler.
        /// </summary>
        /// <param name="page">The page.</param>
        /// <param name="handler">The event to remove.</param>
        public void RemoveGlobalValidationErrorHandler(Page page, ValidationErrorHandler handler)
        {
            IPageValidationManager.RemoveGlobalValidationErrorHandler(page, handler);
        }

        /// <summary>
        /// Adds a control specific validation error handler.
        /// </summary>
        /// <param name="control">The control.</param>
        /// <param name="handler">The handler.</param>
        public void AddControlValidationErrorHandler(Control control, ValidationErrorHandler handler)
        {
            IPageValidationManager.AddControlValidationErrorHandler(control, handler);
        }

        /// <summary>
        /// Removes a control specific validation error handler.
        /// </summary>
        /// <param name="control">The control.</param>
        /// <param name="handler">The handler.</param>
        public void RemoveControlValidationErrorHandler(Control control, ValidationErrorHandler handler)
        {
            IPageValidationManager.RemoveControlValidationErrorHandler(control, handler);
        }
        
        /// <summary>
        /// Gets the control rules lookup table.
        /// </summary>
        /// <value>
        /// The control rules lookup table.
        /// </value>
        protected Dictionary<string, Dictionary<string, bool>> ControlRulesLookupTable
        {
            get
            {
                // The table maps a control UniqueID to the set of rule type names recorded for
                // that control. The bool values are always true and are not used.
                return _controlRulesLookupTable ?? (_controlRulesLookupTable = new Dictionary<string, Dictionary<string, bool>>());
            }
        }

        /// <summary>
        /// Determines whether the rule is a duplicate
        /// </summary>
        /// <param name="controlToValidate">The ASP.NET validation control to be applied</param>
        /// <param name="validationRule">rule to test for duplication.</param>
        /// <returns>
        /// True if this is a duplicate (didn't apply the rule, due to lack of replacement functionality) 
        /// False if this is not a duplicate (means the rule could have been added)
        /// </returns>
        protected bool IsDuplicate(Control controlToValidate, Rule validationRule)
        {
            // When the table is empty, the rule cannot be a duplicate, so it is recorded at once
            // and false is returned.
            if (ControlRulesLookupTable.Count == 0)
            {
                AddRuleToControlTable(controlToValidate, validationRule);
                return false;
            }
            if (RulesTableHasRulesForControl(controlToValidate))
            {
                Dictionary<string, bool> ruleDictionary = ControlRulesLookupTable[controlToValidate.UniqueID];
                // Rules are told apart by their simple type name, so two rule types with the same
                // name in different namespaces count as duplicates.
                bool ruleIsAlreadyListed = ruleDictionary.ContainsKey(validationRule.GetType().Name);
                if (ruleIsAlreadyListed == false)
                {
                    // A rule that is not a duplicate is recorded here, so checking it marks that
                    // type as taken for later calls.
                    AddRuleEntry(validationRule, ruleDictionary);
                }
                return ruleIsAlreadyListed;
            }
            AddRuleToControlTable(controlToValidate, validationRule);
            return false;
        }

        /// <summary>
        /// Does the rule table have any rules associated with the given control?
        /// </summary>
        /// <param name="controlToValidate">control to test</param>
        /// <returns>True if it has any rules</returns>
        protected bool RulesTableHasRulesForControl(Control controlToValidate)
        {
            return ControlRulesLookupTable.ContainsKey(controlToValidate.UniqueID);
        }

        /// <summary>
        /// Does the rule table have this specific indicated rule for the given control?
        /// </summary>
        /// <param name="controlToValidate">control to test for the existence of the rule</param>
        /// <param name="validationRule">validation rule type to test for</param>
        /// <returns>True if it has the rule</returns>
        protected bool RulesTableHasRuleForControl(Control controlToValidate, Rule validationRule)
        {
            // A rule counts as present only when the control has an entry and that entry contains
            // the rule's type name.
            return RulesTableHasRulesForControl(controlToValidate) && ControlRulesLookupTable[controlToValidate.UniqueID].ContainsKey(validationRule.GetType().Name);
        }

        /// <summary>
        /// Adds a rule to the control table.
        /// </summary>
        /// <param name="controlToValidate">control to add the rule to</param>
        /// <param name="validationRule">rule to add</param>
        protected void AddRuleToControlTable(Control controlToValidate, Rule validationRule)
        {
            Dictionary<string, bool> rulesDictionary = AddRuleEntry(validationRule);
            // Dictionary.Add throws if the control already has an entry, so this is called only
            // after RulesTableHasRulesForControl returns false.
            ControlRulesLookupTable.Add(controlToValidate.UniqueID, rulesDictionary);
        }

        /// <summary>
        /// Removes a rule from the control table.
        /// </summary>
        /// <param name="controlToValidate">control to remove the rule from</param>
        /// <param name="validationRule">rule to remove</param>
        protected void RemoveRuleFromControlTable(Control controlToValidate, Rule validationRule)
        {
            if (RulesTableHasRuleForControl(controlToValidate, validationRule))
            {
                ControlRulesLookupTable[controlToValidate.UniqueID].Remove(validationRule.GetType().Name);
            }
        }

        /// <summary>
        /// Removes all rules from the control table for a control.
        /// </summary>
        /// <param name="controlToValidate">control to remove all rules from</param>
        protected void RemoveRulesFromControlTable(Control controlToValidate)
        {
            if (RulesTableHasRulesForControl(controlToValidate))
            {
                ControlRulesLookupTable.Remove(controlToValidate.UniqueID);
            }
        }

        /// <summary>
        /// Removes all rules from the control table for all controls.
        /// </summary>
        protected void RemoveAllRulesFromControlTable()
        {
            ControlRulesLookupTable.Clear();
        }

        /// <summary>
        /// Adds the rule entry for a given control to the given dictionary,
        /// and returns that dictionary.
        /// </summary>
        /// <param name="validationRule">rule to look for</param>
        /// <param name="entry">dictionary entry to searc in</param>
        /// <returns>dictionary</returns>
        protected Dictionary<string, bool> AddRuleEntry(Rule validationRule, Dictionary<string, bool> entry = null)
        {
            if (entry == null)
            {
                entry = new Dictionary<string, bool>();
            }
            // Adding a type name that is already in the entry throws an ArgumentException.
            entry.Add(validationRule.GetType().Name, true);
            return entry;
        }

        /// <summary>
        /// Registers the client dependencies.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="rule">The rule.</param>
        protected void RegisterClientDependencies(Control controlToValidate, Rule rule)
        {
            IClientDependencyService.RegisterDependenciesForValidation(controlToValidate, rule);
        }

        /// <summary>
        /// Assigns the rule to control.
        /// </summary>
        /// <param name="controlToValidate">control containing the rule to be added</param>
        /// <param name="validationRule">rule to be added</param>
        protected void AssignRuleToControl(Control controlToValidate, Rule validationRule)
        {
            validationRule.UniqueID = controlToValidate.UniqueID;
            SetupRuleClientID(controlToValidate, validationRule);
        }

        /// <summary>
        /// Adds the rule to page.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="rule">The rule.</param>
        protected void AddRuleToPage(Control controlToValidate, Rule rule)
        {
            IPageValidationManager.AddRuleToPage(controlToValidate, rule);
        }

        /// <summary>
        /// Adds the rule to client cache.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <param name="rule">The rule.</param>
        protected void AddRuleToClientCache(Control controlToValidate, Rule rule)
        {
            IRuleAggregator.AddRuleToClientCache(controlToValidate, rule);
        }
        

        /// <summary>
        /// Sets up client ID value in the given rule.
        /// </summary>
        /// <param name="controlToValidate">control containing the rule to be added</param>
        /// <param name="validationRule">rule to be added</param>
        protected void SetupRuleClientID(Control controlToValidate, Rule validationRule)
        {
            // The first non-null source wins, in this order: an IValidatableObject's inner
            // control, a property named by ValidationClientIDPropertyAttribute, a
            // ValidatingClientID property, and finally the control's own ClientID.
            validationRule.ClientID = GetClientIDFromIValidatableObject(controlToValidate)
                                      ?? GetValidationAttributeProperty(controlToValidate)
                                      ?? (string)ValidationUtilities.GetProperty(controlToValidate, "ValidatingClientID")
                                      ?? controlToValidate.ClientID;
        }

        /// <summary>
        /// Gets the client ID from IV alidatable object.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <returns>client id</returns>
        protected string GetClientIDFromIValidatableObject(Control controlToValidate)
        {
            // If the control is an IValidatableObject whose ControlToValidate is null, this throws
            // instead of falling back to the next source.
            return (controlToValidate is IValidatableObject) ? (controlToValidate as IValidatableObject).ControlToValidate.ClientID : null;
        }

        /// <summary>
        /// Gets the validation attribute property.
        /// </summary>
        /// <param name="controlToValidate">The control to validate.</param>
        /// <returns>property value</returns>
        protected string GetValidationAttributeProperty(Control controlToValidate)
        {
            var propertyName = ValidationUtilities.GetAttributePropertyName<ValidationClientIDPropertyAttribute>(controlToValidate);
            return string.IsNullOrEmpty(propertyName) ? null : (string)ValidationUtilities.GetProperty(controlToValidate, propertyName);
        }
    }
}
