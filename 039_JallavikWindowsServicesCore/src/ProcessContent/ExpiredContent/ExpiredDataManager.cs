/*
 * Runs the expiry pass for a site. The constructor puts an ExpiredData schedule and a named
 * ExpiredService into the shared Unity container, sets up transparent-proxy interception for that
 * service, and resolves it. The callback stored in Runnable takes a site configuration, asks the
 * service to archive expired content, and then re-arms the site's timer.
 */
using System;
using System.Threading;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.Sync.SyncServices;
using static Jallavik.Sync.SyncServices.ActionService;
using Jallavik.FileSync.Common;

namespace Jallavik.WindowsServices.Core.ProcessContent.ExpiredContent
{
    [TagAttribute("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public class ExpiredDataManager : JallavikServiceEventManager
    {
        public ExpiredDataManager(IUnityContainer ewsContainer)
            : base(ewsContainer)
        {
            // Runnable receives a ServiceSpecificConfigData as its state object, as the callback's
            // cast requires.
            Runnable = new RunProcess(GetContentToExpireFromDatabase);

            ExpiredData expireData = new ExpiredData()
            {
                Enabled = true,
                AbsoluteTime = "Daily|1:05:00 AM"
            };

            _ewsContainer.RegisterInstance<ExpiredData>(expireData);
            _ewsContainer.RegisterType<IJallavikService, ExpiredService>("Expired", new InjectionConstructor(_ewsContainer, expireData));
            // Interception has to be configured before the Resolve below, or the resolved instance
            // would not be intercepted.
            _ewsContainer.Configure<Interception>().SetInterceptorFor<ExpiredService>("Expired", new TransparentProxyInterceptor());

            _readService = (ExpiredService)_ewsContainer.Resolve<IJallavikService>("Expired");
        }

        public ExpiredService Service
        {
            get
            {
                return (ExpiredService)_readService;
            }
        }

        private void GetContentToExpireFromDatabase(Object stateInfo)
        {
            ServiceSpecificConfigData siteConfigData = (ServiceSpecificConfigData)stateInfo;
            DebugWriter.WriteLine("dynamic", "Entered");
            try
            {
                // The enabled flag checked here belongs to the service's own ExpiredData, which is
                // set to true above, not to the site configuration.
                if ((_readService != null) &&
                    true == _readService.ConfigurationData.Enabled)
                {
                    Service.ArchiveExpiredContent(siteConfigData);
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                // This runs whether archiving succeeds or throws, so the site keeps polling after
                // a failed pass; a null Timer only skips the re-arming.
                if (null != siteConfigData.Timer)
                {
                    siteConfigData.Timer.ContinuePolling();
                }
            }
        }
    }
}
