/*
 * Registers all MVC areas and the Web API configuration once per AppDomain, the first time any
 * HttpApplication instance calls Init; later calls see the static volatile flag and skip the work.
 */
using System.Web.Mvc;
using System.Web.Http;
using System.Diagnostics.CodeAnalysis;

namespace Jallavik.Cms.UX.Dashboard.Web
{
    [ExcludeFromCodeCoverage]
    public class RegistrationModule : System.Web.IHttpModule
    {
        static volatile bool initialized = false;
        static object initializedUpdateLock = new object();

        public void Dispose()
        {
        }

        public void Init(System.Web.HttpApplication context)
        {
            if (!initialized)
            {
                lock (initializedUpdateLock)
                {
                    // Rechecked under the lock because another thread may have registered while
                    // this one waited; the flag is set only after both calls return.
                    if (initialized)
                    {
                        return;
                    }
                    AreaRegistration.RegisterAllAreas();
                    WebApiConfig.Register(GlobalConfiguration.Configuration);
                    initialized = true;
                }
            }
        }
    }
}
