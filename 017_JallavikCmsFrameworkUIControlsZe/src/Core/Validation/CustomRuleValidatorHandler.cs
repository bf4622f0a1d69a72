/*
 * Delegate signature for custom rule validation callbacks, which receive
 * CustomRuleValidatorEventArgs.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public delegate void CustomRuleValidatorHandler(object sender, CustomRuleValidatorEventArgs e);
}
