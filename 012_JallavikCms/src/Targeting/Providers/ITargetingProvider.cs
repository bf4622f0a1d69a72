using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Targeting.Providers
{
    using ContractRoot = Jallavik.Cms.ICmsObject;

    /// <summary>
    /// Rules and their values are typed as object, so each provider has to recognize the shape of
    /// the rules it produced.
    /// </summary>
    public interface ITargetingProvider : ContractRoot
    {
        /// <summary>
        /// Gets the list of rule templates from the targetting provider.
        /// </summary>
        List<object> GetRuleTemplatesList();

        /// <summary>
        /// Evaluates a rule that came from this provider's templates.
        /// </summary>
        object GetRuleValue(object rule);
    }
}
