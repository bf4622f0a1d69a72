using System.Web.UI;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Extensions for the Control class.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class ControlExtensions
    {
        /// <summary>
        /// Adds a validation rule to the given control.
        /// </summary>
        /// <param name="control">The control to add the validation rule too.</param>
        /// <param name="rule">The rule to add.</param>
        public static void AddValidationRule(this Control control, Rule rule)
        {
            // This is a shorthand that hands the work to ValidationAPI.AddRule; its behavior is
            // defined there.
            ValidationAPI.AddRule(control, rule);
        }
    }
}
