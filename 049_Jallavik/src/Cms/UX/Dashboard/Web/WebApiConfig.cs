using System.Web.Http;

namespace Jallavik.Cms.UX.Dashboard.Web
{
    public static class WebApiConfig
    {
        public static void Register(HttpConfiguration config)
        {
            // The route names are looked up by name elsewhere, so renaming "DashboardQueryApi"
            // breaks link building in QueryController.
            config.Routes.MapHttpRoute("DashboardQueryApi", "api/ux/dashboard/query/{query}", new { Query = RouteParameter.Optional});
            config.Routes.MapHttpRoute("DashboardTopicApi", "api/ux/dashboard/topics/{id}", new { Topics = RouteParameter.Optional});
        }
    }
}
