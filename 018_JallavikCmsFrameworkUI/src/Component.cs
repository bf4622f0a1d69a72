namespace Jallavik.Cms.Framework.UI
{
    using System.ComponentModel;
    using System.Web.UI;

    /// <summary>
    ///     Provides logic for registering a component.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public abstract class Component
    {
        /// <summary>
        ///     Registers the component with a control.
        /// </summary>
        /// <param name="control">The control with which to register the component.</param>
        public abstract void Register(Control control);
    }
}
