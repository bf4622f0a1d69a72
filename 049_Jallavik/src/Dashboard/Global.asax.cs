/*
 * Starts the dashboard web application. On application start it registers the query and topic
 * routes on the global Web API configuration, then installs the Unity dependency resolver. The
 * other application and session event handlers are empty.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Web;
using System.Web.Http;
using Jallavik.Cms.UX.Dashboard.Web;

namespace Jallavik.Dashboard
{
    [ExcludeFromCodeCoverage]
    public class Global : HttpApplication
    {
        protected void Application_Start(object sender, EventArgs e)
        {
            // The routes and the resolver both go into GlobalConfiguration.Configuration, the same
            // object used by Bootstrapper.
            WebApiConfig.Register(GlobalConfiguration.Configuration);

            Bootstrapper.Initialize();
        }

        protected void Session_Start(object sender, EventArgs e) {}
        protected void Application_BeginRequest(object sender, EventArgs e) {}
        protected void Application_AuthenticateRequest(object sender, EventArgs e) {}
        protected void Application_Error(object sender, EventArgs e) {}
        protected void Session_End(object sender, EventArgs e) {}
        protected void Application_End(object sender, EventArgs e) {}
    }
}
