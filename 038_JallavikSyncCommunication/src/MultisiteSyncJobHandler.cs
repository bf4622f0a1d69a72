/*
 * Runs a queued multisite-sync job. It deserializes the job's parameter XML into
 * MultiSiteSyncParameters and passes them to an ESyncRequestHandler over a new
 * SyncCommunicationScheduledService. It then removes the job from the queue in the Done state.
 */
namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;
    using Jallavik.Sync.Common;
    using Jallavik.Sync.Communication;
    using Jallavik.Sync.Entities;
    using Jallavik.Sync.Framework;

    /// <summary>
    /// This class will handle job of the type Multisite sync.
    /// </summary>
    public class MultisiteSyncJobHandler : JobHandler
    {
        public MultisiteSyncJobHandler(string ConnectionStringName)
            : base(ConnectionStringName)
        {
        }
        public override void Process(Job job)
        {
            // The profile lookup and the queue removal both use the connection string name held by
            // the base class.
            var profileManager = new ProfileManager(this.ConnectionStringName);
            var queueManager = new QueueManager(this.ConnectionStringName);

            long profileId = job.ProfileId;
            SyncProfile currentProfile = profileManager.GetProfile(profileId);
            var parameters = job.Parameters;

            MultiSiteSyncParameters envelope = XmlHelper<MultiSiteSyncParameters>.Deserialize(job.Parameters.SerializedParameterXml);

            SyncCommunicationScheduledService communicationScheduledService = new SyncCommunicationScheduledService();
            var esyncRequestHandler = new ESyncRequestHandler(communicationScheduledService);

            esyncRequestHandler.SynchronizeMultiSite(envelope);

            // Reached only if SynchronizeMultiSite returns normally; an exception skips this
            // removal.
            queueManager.RemoveJobFromQueue(job.Id, JobState.Done);
        }
    }
}
