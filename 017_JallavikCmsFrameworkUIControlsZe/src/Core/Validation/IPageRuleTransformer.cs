/*
 * Contract that turns a Rule for a control into an IValidator; IPageValidationManager holds one.
 */
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public interface IPageRuleTransformer {
        IValidator TransformRule(Control controlToValidate, Rule rule);
    }

}
