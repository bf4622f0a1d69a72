/*
 * Page-level validation contract that adds and removes rules per control and attaches error
 * handlers either to a whole page or to one control. It reports validity for a single control or
 * for a page filtered by validation group, and lists a page's validation errors. The
 * IPageRuleTransformer and IValidationPackageResolver it works with are settable properties.
 */
using System.Collections.Generic;

using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public interface IPageValidationManager {
        void AddRuleToPage(Control controlToValidate, Rule rule);
        void RemoveRuleFromPage(Control controlToValidate, Rule validationRule);
        void RemoveRulesFromPage(Control controlToValidate);

        void AddGlobalValidationErrorHandler(Page page, ValidationErrorHandler handler);
        void RemoveGlobalValidationErrorHandler(Page page, ValidationErrorHandler handler);
        void AddControlValidationErrorHandler(Control control, ValidationErrorHandler handler);
        void RemoveControlValidationErrorHandler(Control control, ValidationErrorHandler handler);
        List<string> GetValidationErrors(Page page);
        IValidationPackage GetValidationPackage(Control controlToValidate);
        bool IsValid(Control control, List<string> errorMessage, bool resetAfterTest);
        /// <summary>
        /// The page overload filters by validation group name and reports failures as
        /// ValidationFailureInfo entries rather than plain strings.
        /// </summary>
        bool IsValid(Page page, string validationGroupName, List<ValidationFailureInfo> failureInfo, bool resetAfterTest);

        IPageRuleTransformer IPageRuleTransformer { get; set; }
        IValidationPackageResolver IValidationPackageResolver { get; set; }
    }
}
