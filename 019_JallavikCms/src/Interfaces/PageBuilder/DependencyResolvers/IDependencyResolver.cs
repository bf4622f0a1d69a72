namespace Jallavik.Cms.Interfaces.PageBuilder.DependencyResolvers
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// This interface is the contract we use to implement a resolver for a CMS widget.
    /// The reason this exists is that we pack from our shell into the Asp.Net Context.
    /// This is a context in which we have no knowledge of the type that we want to handle.
    /// We can circumvent this with Asp.Net, but that assembly is huge and is unnecessary for
    /// Shell to expose the proper prebuilt assemblies to us.
    /// </summary>
    public interface IDependencyResolver
    {
        /// <summary>
        /// Name of the widget type this resolver handles, used to match it to a widget.
        /// </summary>
        string WidgetTypeName { get; }

        /// <summary>
        /// Pack the dependency lists for this widget type.
        /// Placed in a method that will do pack from page to archive.
        /// </summary>
        DependencyResolverData PackWidgetDependencies(ContentBase pageBeingPacked, DependencyResolverData dependencyData);
        /// <summary>
        /// Reverses PackWidgetDependencies, recreating the dependencies under the given container
        /// folder and returning the updated dependency data.
        /// </summary>
        DependencyResolverData UnpackWidgetDependencies(long containerFolderId, DependencyResolverData dependencyData);
    }
}
