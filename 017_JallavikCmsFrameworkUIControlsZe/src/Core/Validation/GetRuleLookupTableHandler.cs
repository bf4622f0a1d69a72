/*
 * Delegate that supplies a string-keyed table of rule lists; IRuleToJsonTranslator.Initialize
 * takes one.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public delegate IDictionary<string, List<Rule>> GetRuleLookupTableHandler();
}
