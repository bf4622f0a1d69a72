/*
 * Contract for registering a control's dependencies for a given Rule; IRuleManager and
 * IValidationFactory expose one.
 */
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public interface IClientDependencyService {
        void RegisterDependenciesForValidation(Control control, Rule rule);
    }
}
