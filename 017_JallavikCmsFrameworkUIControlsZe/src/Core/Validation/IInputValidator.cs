using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// A validator of one input control.
    /// </summary>
    public interface IInputValidator : IValidator
    {
        /// <summary>
        /// The control whose value is validated.
        /// </summary>
        Control ControlToValidate { get; }
    }
}
