/*
 * Wires Web API to a Unity container at startup, so that controllers asking for IQueryService or
 * ITopicService are built with the mock implementations registered here.
 */
using System.Diagnostics.CodeAnalysis;
using System.Web.Http;
using Jallavik.Cms.UX.Dashboard.Web.Mocks;
using Microsoft.Practices.Unity;
using Unity.WebApi;

namespace Jallavik.Cms.UX.Dashboard.Web
{
    [ExcludeFromCodeCoverage]
    public static class Bootstrapper
    {
        public static void Initialize()
        {
            var container = BuildUnityContainer();

            // Assigning the resolver to the global configuration makes Web API build every
            // controller through this container.
            GlobalConfiguration.Configuration.DependencyResolver = new UnityDependencyResolver(container);
        }

        private static IUnityContainer BuildUnityContainer()
        {
            var container = new UnityContainer();
            container.RegisterType<IQueryService, MockQueryService>();
			container.RegisterType<ITopicService, MockTopicService>();
            return container;
        }
    }
}
