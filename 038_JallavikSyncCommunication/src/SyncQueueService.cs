/*
 * Exposes queue operations to remote callers: listing, fetching, reordering, updating and removing
 * jobs, plus reporting whether queuing is enabled in configuration. Each job operation resolves a
 * connection string name from the caller's connection string and site path, then works through a
 * new QueueManager for that name. Init stores a shared Unity container once and sets up
 * transparent-proxy interception. After that, each new instance registers itself in that
 * container.
 */
using System;
using System.Collections.Generic;
using Jallavik.Sync.Entities;
using Microsoft.Practices.Unity;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
using Microsoft.Practices.Unity.InterceptionExtension;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Common;

namespace Jallavik.Sync.Communication
{
    [Tag("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public class SyncQueueService : MarshalByRefObject, ISyncQueueService, IDisposable
    {
        /// <summary>
        /// Shared by all instances and set by the first Init call; while it is null, new instances
        /// are not registered.
        /// </summary>
        public static IUnityContainer _ewsContainer;
        private static bool _initCalled = false;

        public SyncQueueService()
        {
            if (_ewsContainer != null)
            {
                _ewsContainer.RegisterInstance<SyncQueueService>(this, new TransientLifetimeManager());
            }

            DebugWriter.WriteLine("Created new instance of SyncQueueService");
        }

        public void Init(IUnityContainer container)
        {
            // Only the first call has effect. The flag is set in finally, so even a call whose
            // interception setup throws blocks every later attempt.
            if (_initCalled) return;
            try
            {
                _ewsContainer = container;
                //set interceptor for exception 
                _ewsContainer.Configure<Interception>().SetInterceptorFor<SyncQueueService>(new TransparentProxyInterceptor());

                DebugWriter.WriteLine("Init() called");
            }
            finally
            {
                _initCalled = true;
            }
        }

        public System.Collections.Generic.List<Job> GetList(string connectionString, string sitePath)
        {
            string connection = "";
            List<Job> jobs = new List<Job>();          

            // The resolved name comes back through the out parameter and replaces the empty
            // initial value; the same lookup precedes each queue operation below.
            ConnStringHelper.GetConnStringName(SiteDBCommonData.GetInstance(), connectionString, sitePath, out connection);

            QueueManager qm = new QueueManager(connection);
            jobs = qm.GetList();

            return jobs;            
        }
              
        public void RemoveJobFromQueue(Guid id, JobState state, string connectionString, string sitePath)
        {
            string connection = "";

            ConnStringHelper.GetConnStringName(SiteDBCommonData.GetInstance(), connectionString, sitePath, out connection);

            QueueManager qm = new QueueManager(connection);
            qm.RemoveJobFromQueue(id, state);
        }

        public void ChangePositionOfJob(Guid id, long position, string connectionString, string sitePath)
        {
            string connection = "";

            ConnStringHelper.GetConnStringName(SiteDBCommonData.GetInstance(), connectionString, sitePath, out connection);

            QueueManager qm = new QueueManager(connection);
            qm.ChangePositionOfJob(id, position);
        }

        public void UpdateJobItem(Guid id, int retrycount, JobState state, string connectionString, string sitePath)
        {
            string connection = "";

            ConnStringHelper.GetConnStringName(SiteDBCommonData.GetInstance(), connectionString, sitePath, out connection);

            QueueManager qm = new QueueManager(connection);
            qm.UpdateJobItem(id, retrycount, state);
        }

        public Job GetItem(Guid id, string connectionString, string sitePath)
        {
            string connection = "";
            // The empty Job created here is replaced by whatever GetItem returns.
            Job job = new Job();

            ConnStringHelper.GetConnStringName(SiteDBCommonData.GetInstance(), connectionString, sitePath, out connection);

            QueueManager qm = new QueueManager(connection);
            job = qm.GetItem(id);

            return job;
        }

        /// <summary>
        /// Reads the service-wide configuration setting, independent of any site or connection
        /// string.
        /// </summary>
        public bool IsQueueEnabledAtEWSLevel()
        {
            return Jallavik.FileSync.Common.CommonConfig.EnableSyncQueue();
        }
        public void Dispose()
        {
            DebugWriter.WriteLine("Disposed Instance.");
        }
    }
}
