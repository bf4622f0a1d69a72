using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Description;
using System.Threading;
using Jallavik.DbSync.Service;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.Sync.Communication;
using Jallavik.Sync.SyncServices;
using Jallavik.WindowsServices.Core.Sync;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;

namespace Jallavik.WindowsServices.Core
{
    /// <summary>
    /// The start of the sync service as a console program: the startup checks, then the service
    /// classes created (those that take the service's container get it) and their hosts opened
    /// with the endpoints of the configuration; it runs until Ctrl+C. The arguments /installer
    /// and /upgrade tell it that the installer started it, for a new installation or an upgrade.
    /// </summary>
    public static class SyncServiceProgram
    {
        /// <summary>The services the sync service hosts; their endpoints are in the configuration.</summary>
        internal static readonly Type[] ServiceTypes =
        {
            typeof(SyncDiagnosticsService),
            typeof(SiteCommunicationService),
            typeof(DrareZa),
            typeof(EkFileHelperSyncService),
            typeof(SyncQueueService),
            typeof(DataSyncService),
            typeof(ScheduleService),
            typeof(SyncCommunicationScheduledService),
            typeof(SyncLoadBalanceService),
        };

        public static int Main(string[] args)
        {
            EWSStartupHelper.InstallerFlagDetected = args.Contains("/installer", StringComparer.OrdinalIgnoreCase);
            EWSStartupHelper.InstallerUpgradeFlagDetected = args.Contains("/upgrade", StringComparer.OrdinalIgnoreCase);

            var stopped = new ManualResetEvent(false);
            Console.CancelKeyPress += (sender, e) => { e.Cancel = true; stopped.Set(); };

            List<ServiceHost> hosts = Start();
            ConsoleWriter.WriteLine("startup", string.Format("Sync service started: {0} of {1} hosts open. Ctrl+C stops it.", hosts.Count, ServiceTypes.Length));
            stopped.WaitOne();
            Stop(hosts);
            return 0;
        }

        /// <summary>
        /// Runs the startup checks and opens the hosts; a host that does not open is logged with
        /// its reason and the others open all the same. A service that cannot be fully functional
        /// (installed, not upgraded, by the installer that started it) opens none.
        /// </summary>
        public static List<ServiceHost> Start()
        {
            var hosts = new List<ServiceHost>();
            if (!EWSStartupHelper.CanEWSBeFullyFunctional())
            {
                ConsoleWriter.WriteLine("startup", "Started by the installer of a new installation: the service opens no hosts until it is started again.");
                return hosts;
            }

            if (!EWSStartupHelper.CertificatesInEwsFolder())
            {
                ConsoleWriter.WriteLine("startup", "No certificates: the hosts keep the credentials of their configuration.");
            }

            try
            {
                new ReadCMSConfigInfo().SaveCMSConfigInfo();
                EWSStartupHelper.IConfigurationHandlerInitialized = true;
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine("startup", "The sites' configuration was not read: " + e.Message);
            }

            IUnityContainer container = new UnityContainer();
            container.AddNewExtension<Interception>();
            new SyncQueueService().Init(container);
            new ScheduleService().Init(container);
            new SyncCommunicationScheduledService().Init(container);
            new SyncLoadBalanceService().Init(container);
            new ServiceEventHandler().Start();
            ServiceWideTimer.Start();

            foreach (Type serviceType in ServiceTypes)
            {
                ServiceHost host = null;
                try
                {
                    host = new SecureSyncServiceHost(serviceType);
                    host.Open();
                    hosts.Add(host);
                    foreach (ServiceEndpoint endpoint in host.Description.Endpoints)
                    {
                        ConsoleWriter.WriteLine("startup", string.Format("{0} listens at {1} ({2}).", serviceType.Name, endpoint.Address.Uri, endpoint.Binding.Name));
                    }
                }
                catch (Exception e)
                {
                    if (host != null)
                    {
                        host.Abort();
                    }
                    ConsoleWriter.WriteLine("startup", string.Format("{0} not opened: {1}", serviceType.Name, e.Message));
                }
            }

            EwsMemoryState.NonSecureServicesInitialized = hosts.Count == ServiceTypes.Length;
            if (EWSStartupHelper.IConfigurationHandlerInitialized)
            {
                StartContentSchedules(container);
            }
            return hosts;
        }

        /// <summary>Starts the scheduled content jobs: the weekly CMS job, the daily expiry and go-live passes.</summary>
        private static void StartContentSchedules(IUnityContainer container)
        {
            try
            {
                lock (ScheduleService.ContentScheduleManagers)
                {
                    ScheduleService.ContentScheduleManagers.Add(new ProcessContent.RunCMSJobManager.JobManager(container));
                    ScheduleService.ContentScheduleManagers.Add(new ProcessContent.ExpiredContent.ExpiredDataManager(container));
                    ScheduleService.ContentScheduleManagers.Add(new ProcessContent.GoLiveData.GoLiveDataManager(container));
                    foreach (JallavikServiceEventManager manager in ScheduleService.ContentScheduleManagers)
                    {
                        manager.StartService();
                    }
                }
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine("startup", "The content schedules did not start: " + e.Message);
            }
        }

        /// <summary>Closes the hosts that Start opened.</summary>
        public static void Stop(List<ServiceHost> hosts)
        {
            ServiceWideTimer.Stop();
            lock (ScheduleService.ContentScheduleManagers)
            {
                foreach (JallavikServiceEventManager manager in ScheduleService.ContentScheduleManagers)
                {
                    manager.StopService();
                }
            }
            foreach (ServiceHost host in hosts)
            {
                try
                {
                    host.Close(TimeSpan.FromSeconds(5));
                }
                catch (Exception)
                {
                    host.Abort();
                }
            }
        }
    }
}
