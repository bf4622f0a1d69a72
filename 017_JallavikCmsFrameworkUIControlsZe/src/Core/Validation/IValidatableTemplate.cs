using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// A template that holds a validated input; validators find it as the input's naming container.
    /// </summary>
    public interface IValidatableTemplate
    {
        /// <summary>
        /// The control that stands for the templated field.
        /// </summary>
        Control Container { get; }
    }
}
