/*
 * Adds the single Web API route that sends api/ux/site/DevicePreviews requests to
 * DevicePreviewsController.
 */
using System.Web.Http;

namespace Jallavik.Cms.UX.Site.Web
{
    public static class WebApiConfig
    {
        public static void Register(HttpConfiguration config)
        {
            // Global.Application_Start and RegistrationModule both register; the route goes in once.
            if (config.Routes.ContainsKey("DevicePreviewApi")) return;

            // Because id is optional, the bare path without an id still matches and reaches the
            // parameterless Get.
            config.Routes.MapHttpRoute(
               name: "DevicePreviewApi",
               routeTemplate: "api/ux/site/DevicePreviews/{id}",
               defaults: new { controller = "DevicePreviews", id = RouteParameter.Optional });
        }
    }
}
