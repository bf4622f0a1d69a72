using System;
using System.Web;
using System.Web.Http;

namespace Jallavik.Cms.UX.Site.Web
{
    public class Global : HttpApplication
    {
        /// <summary>
        /// Routes are registered before the dependency resolver is swapped. Both act on the same
        /// GlobalConfiguration instance.
        /// </summary>
        protected void Application_Start(object sender, EventArgs e)
        {
            // Traditional Web API routes
            WebApiConfig.Register(GlobalConfiguration.Configuration);

            // Jallavik.Cms.DependencyResolution is used to hook up this DLL into Web API
            Bootstrapper.Initialize();
        }
    }
}
