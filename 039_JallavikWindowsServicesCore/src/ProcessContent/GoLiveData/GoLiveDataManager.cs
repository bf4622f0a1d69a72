/*
 * Runs the go-live pass for a site. The constructor builds a GoLiveData schedule and registers
 * GoLiveDataService under the name "GoLive" in the shared Unity container, with that schedule as a
 * constructor argument. It then adds transparent-proxy interception and resolves the instance. The
 * callback set as Runnable takes a site configuration, asks the service to publish documents whose
 * go-live time is due, logs each case it skips, and re-arms the site's timer in every outcome.
 */
using System;
using System.Data.Common;
using System.Threading;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;
using Jallavik.Sync.SyncServices;
using static Jallavik.Sync.SyncServices.ActionService;

namespace Jallavik.WindowsServices.Core.ProcessContent.GoLiveData
{
    [Serializable]
    [TagAttribute("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public class GoLiveDataManager : JallavikServiceEventManager
    {
        public GoLiveDataManager(IUnityContainer ewsContainer)
            : base(ewsContainer)
        {
            ConsoleWriter.WriteLine("golive", "Started GoLiveDataManager() construction");
            // Runnable receives the site's ServiceSpecificConfigData as its state object.
            Runnable = new RunProcess(GetContentToGoLiveFromDatabase);

            GoLiveData goLiveData = new GoLiveData()
            {
                Enabled = true,
                AbsoluteTime = "Daily|12:05:00 AM"
            };

            _ewsContainer.RegisterInstance<GoLiveData>(goLiveData);
            _ewsContainer.RegisterType<IJallavikService, GoLiveDataService>("GoLive", new InjectionConstructor(_ewsContainer, goLiveData));
            _ewsContainer.Configure<Interception>().SetInterceptorFor<GoLiveDataService>("GoLive", new TransparentProxyInterceptor());

            // Interception is configured on the line above, before this Resolve, so the instance
            // returned is the intercepted one; the Service property relies on this cast to the
            // concrete type.
            _readService = (GoLiveDataService)_ewsContainer.Resolve<IJallavikService>("GoLive");

            ConsoleWriter.WriteLine("info", "Finished GoLiveDataManager() construction");
        }

        public GoLiveDataService Service
        {
            get
            {
                return (GoLiveDataService)_readService;
            }
        }

        private void GetContentToGoLiveFromDatabase(Object stateInfo)
        {
            ServiceSpecificConfigData siteConfigData = (ServiceSpecificConfigData)stateInfo;
            DebugWriter.WriteLine("golive", "Entered");
            try
            {
                if (_readService != null)
                {
                    // Here the gate is the site configuration's Enabled flag, not the Enabled
                    // value of the GoLiveData registered above.
                    if (siteConfigData.Enabled)
                    {
                        Service.PublishGoLiveDocuments(siteConfigData);
                        DebugWriter.WriteLine("golive", "Published go live documents successfully.");
                    }
                    else
                    {
                        DebugWriter.WriteLine("golive", "siteConfigData is NOT enabled, will not publish go live documents.");
                    }
                }
                else
                {
                    DebugWriter.WriteLine("golive", "GoLiveDataService is NULL, will not publish go live documents.");
                }
            }
            catch (Exception ex)
            {
                // Logs the error with the site configuration as context, then rethrows, so the
                // caller still sees the failure once the finally below has run.
                ConsoleWriter.WriteLine(ex, stateInfo);
                throw;
            }
            finally
            {
                // Re-arming inside finally keeps the site on its polling schedule even after a
                // failed publish.
                if (null != siteConfigData.Timer)
                {
                    siteConfigData.Timer.ContinuePolling();
                }
                else
                {
                    DebugWriter.WriteLine("golive", "Timer is NULL, will not continue polling.");
                }
                DebugWriter.WriteLine("golive", "Completed");
            }
        }
    }
}
