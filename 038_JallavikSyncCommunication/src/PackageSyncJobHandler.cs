/*
 * Runs a queued package-sync job. It deserializes the job's parameter XML into a
 * PackageSyncEnvelope and passes it to an ESyncRequestHandler over a new
 * SyncCommunicationScheduledService. It then removes the job from the queue in the Done state.
 */
namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Common;
    using Jallavik.Sync.Entities;
    using Jallavik.Sync.Framework;

    /// <summary>
    /// This class will handle job of the type Package sync.
    /// </summary>
    public class PackageSyncJobHandler : JobHandler
    {
        public PackageSyncJobHandler(string ConnectionStringName)
            : base(ConnectionStringName)
        {
        }

        public override void Process(Job job)
        {
            var profileManager = new ProfileManager(ConnectionStringName);
            var queueManager = new QueueManager(ConnectionStringName);

            long profileId = job.ProfileId;
            SyncProfile currentProfile = profileManager.GetProfile(profileId);
            var parameters = job.Parameters;

            // The XML must deserialize as a PackageSyncEnvelope; JobHandlerFactory picks this
            // handler for PackageSyncJobParams jobs.
            PackageSyncEnvelope envelope = XmlHelper<PackageSyncEnvelope>.Deserialize(job.Parameters.SerializedParameterXml);

            SyncCommunicationScheduledService communicationScheduledService = new SyncCommunicationScheduledService();
            var esyncRequestHandler = new ESyncRequestHandler(communicationScheduledService);

            esyncRequestHandler.SynchronizePackage(envelope);

            // Runs only after SynchronizePackage returns; if it throws, this removal is skipped.
            queueManager.RemoveJobFromQueue(job.Id, JobState.Done);
        }
    }
}
