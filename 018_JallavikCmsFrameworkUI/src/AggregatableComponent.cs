namespace Jallavik.Cms.Framework.UI
{
    using System.ComponentModel;
    using System.Web.UI;

    /// <summary>
    ///     Provides logic for registering a component that can be aggregated.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public abstract class AggregatableComponent : Component
    {
        /// <summary>
        ///     Registers the component with a control, specifying whether to aggregate the component.
        /// </summary>
        /// <param name="control">The control with which to register the component.</param>
        /// <param name="aggregate">Whether the component can be aggregated.</param>
        public abstract void Register(Control control, bool aggregate = true);

        /// <summary>
        ///     Registers the component with a control, specifying whether to aggregate the component.
        /// </summary>
        /// <param name="control">The control with which to register the component.</param>
        /// <param name="aggregate">Whether the component can be aggregated.</param>
        /// <param name="prepend">Whether to prepend the component.</param>
        internal abstract void Register(System.Web.UI.Control control, bool aggregate, bool prepend);
    }
}
