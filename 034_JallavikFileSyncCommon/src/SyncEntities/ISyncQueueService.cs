using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Sync.Entities
{
    /// <summary>
    /// The sync queue of a site, as the sync service offers it (SyncQueueService.svc): each call
    /// names the site by its connection string and site path.
    /// </summary>
    [ServiceContract(Namespace = "http://jallavik.com/syncqueueservice")]
    public interface ISyncQueueService
    {
        [OperationContract]
        List<Job> GetList(string connectionString, string sitePath);

        [OperationContract]
        void RemoveJobFromQueue(Guid id, JobState state, string connectionString, string sitePath);

        [OperationContract]
        void ChangePositionOfJob(Guid id, long position, string connectionString, string sitePath);

        [OperationContract]
        void UpdateJobItem(Guid id, int retrycount, JobState state, string connectionString, string sitePath);

        [OperationContract]
        Job GetItem(Guid id, string connectionString, string sitePath);

        [OperationContract]
        bool IsQueueEnabledAtEWSLevel();
    }

    /// <summary>The client channel of the sync queue service.</summary>
    public interface ISyncQueueServiceChannel : ISyncQueueService, IClientChannel
    {
    }
}
