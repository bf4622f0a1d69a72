/*
 * Asks a site's content web service to start the link-checker job. The caller passes the site's
 * configuration, and the call is made with the process's default Windows credentials.
 */
using System.Net;
using System.Threading;

using Jallavik.Sync.Framework;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.Sync.SyncServices;

using Jallavik.WindowsServices.Core.localhost;

namespace Jallavik.WindowsServices.Core.ProcessContent.RunCMSJobManager
{
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.InterceptionExtension;

    [ExceptionCallHandlerAttribute("Log Policy"), Tag("Logger")]
    public class JobService : JallavikService
    {
        public JobService(IUnityContainer container, JobData linkData) : base(container, linkData) { }

        public void DoRunJob(ServiceSpecificConfigData siteConfigData)
        {
            try
            {
                ContentWS contentWS = new ContentWS();
                contentWS.Credentials = CredentialCache.DefaultCredentials;
                // The endpoint is the configured site path with the shared content service path
                // appended directly, and no separator is added between them.
                contentWS.Url = siteConfigData.SitePath + SiteDBCommonData._contentWSUrl;
                // Timeout is in milliseconds, so 1200000 ms allows 20 minutes for this synchronous
                // call.
                contentWS.Timeout = 1200000;
                contentWS.DoRunJob(JobType.JobType_LinkChecker);
            }
            catch
            {
                throw;
            }
        }
    }
}
