/*
 * Contract for preparing a page's rules from a rule lookup delegate, with an enable switch.
 */
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public interface IRuleToJsonTranslator {
        void Initialize(Page page, GetRuleLookupTableHandler ruleLookupTableHandler);
        bool ClientValidationEnabled { get; set; }
    }
}
