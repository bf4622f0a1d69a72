using System.Web.Http;

namespace Jallavik.Cms.UX.Dashboard.Web
{
    public static class WebApiConfig
    {
        public static void Register(HttpConfiguration config)
        {
            // The route names are looked up by name elsewhere, so renaming "DashboardQueryApi"
            // breaks link building in QueryController.
            // Neither template names a controller, so each route gives its own.
            config.Routes.MapHttpRoute("DashboardQueryApi", "api/ux/dashboard/query/{query}", new { controller = "Query", Query = RouteParameter.Optional});
            config.Routes.MapHttpRoute("DashboardTopicApi", "api/ux/dashboard/topics/{id}", new { controller = "Topics", id = RouteParameter.Optional});
        }
    }
}
