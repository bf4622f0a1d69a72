using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    /// <summary>
    /// Classes implementing IValidatableControl should also implement IValidatableObject, IInputFieldValue<V>, and IAddEventListener, as well as extend WebControl.
    /// Classes implementing IValidatableControl must set their default validation template(s) in their constructor or Shared Constructor:
    /// ValidatingTemplate = new ValidatingTemplate<ControlType>();
    /// </summary>
    /// <typeparam name="T">The type of Control implementing the interface.</typeparam>
    /// <typeparam name="V">The value of data T contains.</typeparam>
    public interface IValidatableControl<T, V> : IValidatableObject, IInputFieldValue<V> where T : class {
        /// <summary>
        /// Gets or sets the ValidatingTemplateBase object used to manage validation events, error handlers, and more.
        /// </summary>
        ValidatingTemplateBase<T> ValidatingTemplate { get; set; }
    }
}
