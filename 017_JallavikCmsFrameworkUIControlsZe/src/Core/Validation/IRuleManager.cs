/*
 * Top-level rule contract for controls: it adds and removes rules, sets a control's validation
 * group, reports validity and a control's error, and manages error handlers. Its validity and
 * handler members have the same shapes as those on IPageValidationManager. Its add and remove
 * members parallel those on IRuleAggregator. It exposes both, plus an IClientDependencyService, as
 * settable collaborators. ClientValidationEnabled also appears on IRuleAggregator and
 * IRuleToJsonTranslator.
 */
using System.Collections.Generic;

using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public interface IRuleManager {
        void AddRule(Control controlToValidate, Rule validationRule);

        bool ClientValidationEnabled { get; set; }

        void RemoveRule(Control controlToValidate, Rule validationRule);
        void RemoveRules(Control controlToValidate);
        bool IsValid(Control control, List<string> errorMessage, bool resetAfterTest);
        bool IsValid(Page page, string validationGroupName, List<ValidationFailureInfo> failureInfo, bool resetAfterTest);

        void AddGlobalValidationErrorHandler(Page page, ValidationErrorHandler handler);
        void RemoveGlobalValidationErrorHandler(Page page, ValidationErrorHandler handler);
        void AddControlValidationErrorHandler(Control control, ValidationErrorHandler handler);
        void RemoveControlValidationErrorHandler(Control control, ValidationErrorHandler handler);
        void SetValidationGroup(Control control, string validationGroup);
        string GetValidationError(Control control);

        IPageValidationManager IPageValidationManager { get; set; }
        IRuleAggregator IRuleAggregator { get; set; }
        IClientDependencyService IClientDependencyService { get; set; }
    }

}
