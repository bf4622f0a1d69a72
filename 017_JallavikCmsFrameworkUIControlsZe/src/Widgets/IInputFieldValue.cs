/*
 * Typed value contract; IValidatableControl extends it with the value type of the control.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public interface IInputFieldValue<T>
    {
        T Value { get; set; }
    }
}
