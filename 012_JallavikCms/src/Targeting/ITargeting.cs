using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Targeting
{
    using ContractRoot = Jallavik.Cms.ICmsObject;

    /// <summary>
    /// Routes rule work to a targeting provider chosen by name. Callers can check HasProvider
    /// first, so they do not pass an unknown name.
    /// </summary>
    public interface ITargeting : ContractRoot
    {
        /// <summary>
        /// Get a list of all registered targetting providers.
        /// </summary>
        List<string> GetProviderList();

        /// <summary>
        /// Checks if there are registered provider(s).
        /// </summary>
        bool HasProviders();

        /// <summary>
        /// Checks if a provider exist.
        /// </summary>
        bool HasProvider(string providerName);

        /// <summary>
        /// Gets a collection of rule templates based on provider name.
        /// </summary>
        /// <param name="providerName">Name of provider.</param>
        List<object> GetRuleTemplatesList(string providerName);

        /// <summary>
        /// Get the evaluated targetting rule(s).
        /// </summary>
        /// <param name="providerName">Name of provider.</param>
        /// <param name="rule">Targetting rule.</param>
        object GetRuleValue(string providerName, object rule);
    }
}
