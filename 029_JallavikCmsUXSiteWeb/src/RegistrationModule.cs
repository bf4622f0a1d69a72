using Jallavik.Cms.Common;
using System.Linq;
using System.Web;
using System.Web.Http;
using System.Web.Mvc;

namespace Jallavik.Cms.UX.Site.Web
{
    /// <summary>
    /// This module runs once per HttpApplication instance, and ASP.NET may create several of these.
    /// Route and area setup is shared state, so it must happen only once.
    /// </summary>
    public class RegistrationModule : IHttpModule
    {
        static volatile bool initialized = false;
        static object initializedUpdateLock = new object();

        /// <summary>
        /// Initializes areas and routes from each class library's own registration class.
        /// </summary>
        /// <param name="context">An HttpApplication that provides access to the methods, properties, and events
        /// common to all application objects within an ASP.NET application.</param>
        public void Init(HttpApplication context)
        {
            // This is double-checked locking. The volatile flag lets later instances skip the
            // lock, and the second check inside the lock stops two concurrent instances from both
            // registering.
            if (!initialized)
            {
                lock (initializedUpdateLock)
                {
                    if (!initialized)
                    {
                        AreaRegistration.RegisterAllAreas();
                        WebApiConfig.Register(GlobalConfiguration.Configuration);

                        // The flag is set only after registration finishes. If registration
                        // throws, a later Init call tries again.
                        initialized = true;
                    }
                }

                // Set and initialize EkFunction PhysicalAppPath, ApplicationPath, CurrentHost parameter.
                InitGlobalWhiteListParameterForEkXml(context);
            }
        }

        /// <summary>
        /// This method set and initialize EkFunction PhysicalAppPath, ApplicationPath, CurrentHost parameter.
        /// </summary>
        private void InitGlobalWhiteListParameterForEkXml(HttpApplication context)
        {
            // Each value is filled only while it is blank, so the first instance to arrive sets it
            // and later instances leave it unchanged.
            if (string.IsNullOrWhiteSpace(EkFunctions.PhysicalAppPath))
            {
                EkFunctions.PhysicalAppPath = context.Context.Request.PhysicalApplicationPath;
            }

            if (string.IsNullOrWhiteSpace(EkFunctions.ApplicationPath))
            {
                // This falls back to "/" and "WorkArea/" when the app settings are missing or
                // empty, then combines the site path and app path into ApplicationPath.
                string sitePath = EkFunctions.QualifyURL(GetConfigString("ek_sitePath", "/"), "/");
                string appPath = EkFunctions.QualifyURL(GetConfigString("ek_appPath", "WorkArea/"), "/");
                EkFunctions.ApplicationPath = EkFunctions.QualifyURL(sitePath, appPath);
            }

            // The host is copied only when the request actually carries an HTTP_HOST server
            // variable; otherwise CurrentHost stays blank for a later attempt.
            if (string.IsNullOrWhiteSpace(EkFunctions.CurrentHost) && context.Context.Request.ServerVariables.AllKeys.Contains("HTTP_HOST"))
            {
                EkFunctions.CurrentHost = context.Context.Request.ServerVariables["HTTP_HOST"];
            }

        }

        /// <summary>
        /// This returns defaultValue for a null or empty key, and for a setting that is absent or
        /// empty.
        /// </summary>
        private static string GetConfigString(string key, string defaultValue)
        {
            string val = "";
            if (!string.IsNullOrEmpty(key))
            {
                val = System.Configuration.ConfigurationManager.AppSettings[key];
                if (string.IsNullOrEmpty(val))
                    return defaultValue;
                else
                    return val;
            }
            else
            {
                return defaultValue;
            }
        }

        public void Dispose() { }
    }
}
