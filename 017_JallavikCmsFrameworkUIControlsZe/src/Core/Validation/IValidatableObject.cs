/*
 * Contract for a validatable widget; InputValidator.GetControlValue reads its Text property as the
 * value to validate.
 */
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public interface IValidatableObject {
        Control Container { get; }
        Control ControlToValidate { get; }
        string ValidationGroup { get; set; }

        string Text { get; set; }
    }
}
