/*
 * Client-side rule cache contract: rules are added or removed per control and read back per
 * control or for a whole page as a string-keyed table. They are translated through an
 * IRuleToJsonTranslator.
 */
using System.Collections.Generic;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public interface IRuleAggregator {
        void AddRuleToClientCache(Control controlToValidate, Rule rule);
        void RemoveRuleFromClientCache(Control controlToValidate, Rule validationRule);
        void RemoveRulesFromClientCache(Control controlToValidate);

        bool ClientValidationEnabled { get; set; }
        IDictionary<string, List<Rule>> GetRulesForAllControls(Page page);
        List<Rule> GetRulesForControl(Control control);
        IRuleToJsonTranslator IRuleToJsonTranslator { get; set; }
    }
}
