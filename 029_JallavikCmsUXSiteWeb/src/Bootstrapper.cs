using Jallavik.Cms.DependencyResolution;
using Microsoft.Practices.Unity;
using System.Web.Http;

namespace Jallavik.Cms.UX.Site.Web
{
    /// <summary>
    /// Provides a static method for initializing this DLL in Web API's dependency resolver.
    /// </summary>
    public static class Bootstrapper
    {
        /// <summary>
        /// Initialize this DLL in Web API's dependency resolver.
        /// Processes [Export] attributes and Unity container registrations.
        /// </summary>
        public static void Initialize()
        {
            // The container is built before the resolver is replaced, so the registrations are
            // available as soon as the resolver is assigned.
            var container = BuildUnityContainer();

            // The resolver that was already configured is passed into the new one rather than
            // dropped, so types the container does not register can still come from it.
            GlobalConfiguration.Configuration.DependencyResolver =
                new JallavikDependencyResolver(
                new JallavikUnityResolver(GlobalConfiguration.Configuration.DependencyResolver, container)
                );
        }

        private static IUnityContainer BuildUnityContainer()
        {
            var container = new UnityContainer();

            // Every IDevicePreviewService request gets the fixed sample list. To use real data,
            // register a different implementation here.
            container.RegisterType<IDevicePreviewService, Mocks.DevicePreview.MockDevicePreviewService>();

            return container;
        }
    }
}
