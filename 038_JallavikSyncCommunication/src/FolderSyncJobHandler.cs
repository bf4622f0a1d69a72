/*
 * Runs a queued folder-sync job. It deserializes the job's parameter XML into a FolderSyncEnvelope
 * and passes it to an ESyncRequestHandler built on a new SyncCommunicationScheduledService. It
 * then removes the job from the queue in the Done state.
 */
namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Common;
    using Jallavik.Sync.Entities;
    using Jallavik.Sync.Framework;

    /// <summary>
    /// This class will handle job of the type Folder sync.
    /// </summary>
    public class FolderSyncJobHandler : JobHandler
    {
        public FolderSyncJobHandler(string ConnectionStringName) 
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

            FolderSyncEnvelope envelope = XmlHelper<FolderSyncEnvelope>.Deserialize(job.Parameters.SerializedParameterXml);

            SyncCommunicationScheduledService communicationScheduledService = new SyncCommunicationScheduledService();
            var esyncRequestHandler = new ESyncRequestHandler(communicationScheduledService);

            // The queue removal below runs only after this call returns; if it throws, the
            // exception propagates and the removal is skipped.
            esyncRequestHandler.SynchronizeFolder(envelope);

            queueManager.RemoveJobFromQueue(job.Id, JobState.Done);
        }
    }
}
