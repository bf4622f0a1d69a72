/*
 * Runs a queued profile job: the job's serialized parameter XML becomes SyncProfileActions, which
 * an ESyncRequestHandler built around a new SyncCommunicationScheduledService then synchronizes.
 */
using Jallavik.Sync.Entities;
using Jallavik.Sync.Common;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    public class ProfileSyncJobHandler : JobHandler
    {

        public ProfileSyncJobHandler(string ConnectionStringName) 
            : base(ConnectionStringName)
        {
            
        }

        public override void Process(Job job)
        {
            ProfileManager pm = new ProfileManager(ConnectionStringName);
            QueueManager qm = new QueueManager(ConnectionStringName);

            long profileId = job.ProfileId;

            ProfileEntity profile = pm.GetProfile(profileId);

            // Exceptions from deserializing or synchronizing are not caught here and reach the
            // caller of Process.
            SyncProfileActions actions = Jallavik.Sync.Framework.XmlHelper<SyncProfileActions>.Deserialize(job.Parameters.SerializedParameterXml);
            
            SyncCommunicationScheduledService service = new SyncCommunicationScheduledService();
            ESyncRequestHandler eSync = new ESyncRequestHandler(service);

            eSync.Synchronize(actions);
        }
    }
}
