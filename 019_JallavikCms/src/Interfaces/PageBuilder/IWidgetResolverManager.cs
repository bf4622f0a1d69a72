namespace Jallavik.Cms.Interfaces.PageBuilder
{
    using Jallavik.Cms.Interfaces.PageBuilder.DependencyResolvers;

    /// <summary>
    /// Our interface for finding the appropriate Dependency Resolver.
    /// </summary>
    public interface IWidgetResolverManager
    {
        /// <summary>
        /// Get the instance of our IDependencyResolver using the supplied control URl.
        /// Returns null if not found.
        /// </summary>
        IDependencyResolver GetResolverInstance(string widgetControlURL);
    }
}
