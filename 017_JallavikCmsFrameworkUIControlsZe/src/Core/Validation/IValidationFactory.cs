/*
 * Container contract for the validation services, with eight settable properties. They cover
 * caching, client dependencies, rule management, page validation, rule transformation, package
 * resolution, JSON translation and client-side rule aggregation.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public interface IValidationFactory {
        ICacheService ICacheService { get; set; }
        IClientDependencyService IClientDependencyService { get; set; }
        IRuleManager IRuleManager { get; set; }
        IPageValidationManager IPageValidationManager { get; set; }
        IPageRuleTransformer IPageRuleTransformer { get; set; }
        IValidationPackageResolver IValidationPackageResolver { get; set; }
        IRuleToJsonTranslator IRuleToJsonTranslator { get; set; }
        IRuleAggregator IRuleAggregator { get; set; }
    }
}
