/*
 * Runs a recurring job for a site through JobService. The constructor registers a JobData schedule
 * and the service under the name "Job" in the shared Unity container, sets transparent-proxy
 * interception, and resolves the service. DoRunJob, set as Runnable, forwards the site
 * configuration to the service when the site is enabled and then re-arms the site's timer.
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

namespace Jallavik.WindowsServices.Core.ProcessContent.RunCMSJobManager
{
    public class JobManager : JallavikServiceEventManager
    {
        public JobManager(IUnityContainer ewsContainer)
            : base(ewsContainer)
        {
            Runnable = new RunProcess(DoRunJob);
            JobData jobData = new JobData()
            {
                Enabled = true,
                AbsoluteTime = "Weekly|5, 2:27:00 AM"
            };

            _ewsContainer.RegisterInstance<JobData>(jobData);
            _ewsContainer.RegisterType<IJallavikService, JobService>("Job", new InjectionConstructor(_ewsContainer, jobData));
            _ewsContainer.Configure<Interception>().SetInterceptorFor<JobService>("Job", new TransparentProxyInterceptor());

            // Resolve comes after interception is configured, so the returned instance is the
            // intercepted one.
            _readService = (JobService)_ewsContainer.Resolve<IJallavikService>("Job");
        }

        public JobService Service
        {
            get
            {
                return (JobService)_readService;
            }
        }

        /// <summary>
        /// stateInfo must be a ServiceSpecificConfigData; any other type throws
        /// InvalidCastException before the try is entered, so the finally that re-arms the timer
        /// does not run.
        /// </summary>
        public void DoRunJob(Object stateInfo)
        {
            ServiceSpecificConfigData siteConfigData = (ServiceSpecificConfigData)stateInfo;
            DebugWriter.WriteLine("dynamic", "Entered");
            try
            {
                if ((null != _readService) &&
                    (true == siteConfigData.Enabled))
                {
                    Service.DoRunJob((ServiceSpecificConfigData)stateInfo);
                }
            }
            catch (Exception ex)
            {
                // Failures here are only logged, not rethrown, so the caller sees a normal return.
                ConsoleWriter.WriteLine(ex, stateInfo);
            }
            finally
            {
                // Re-arms the site's timer after every attempt, whether it succeeded or not.
                if (null != siteConfigData.Timer)
                {
                    siteConfigData.Timer.ContinuePolling();
                }
            }
        }
    }
}
