/*
 * Runs a queued content-sync job. The job's serialized parameter XML becomes a
 * ContentSyncEnvelope, an ESyncRequestHandler synchronizes it, and the job then leaves the queue
 * as Complete.
 */
using Jallavik.FileSync.Common;
using Jallavik.Sync.Common;
using Jallavik.Sync.Entities;
using Jallavik.Sync.Framework;

namespace Jallavik.Sync.Communication
{
	/// <summary>
	/// This is used with exsiting content sync code
	/// </summary>
	public class ContentSyncJobHandler : JobHandler
	{
		public ContentSyncJobHandler(string ConnectionStringName)
			: base(ConnectionStringName)
		{
		}

		public override void Process(Job job)
		{
			ProfileManager pm = new ProfileManager(ConnectionStringName);
			QueueManager qm = new QueueManager(ConnectionStringName);

			long pid = job.ProfileId;
			SyncProfile syncProfile = pm.GetProfile(pid);
			SyncParameters p = job.Parameters;
			ContentSyncEnvelope syncEnv = XmlHelper<ContentSyncEnvelope>.Deserialize(job.Parameters.SerializedParameterXml);

			SyncCommunicationScheduledService sc = new SyncCommunicationScheduledService();
			ESyncRequestHandler eReqHandler = new ESyncRequestHandler(sc);
			eReqHandler.SynchronizeContent(syncEnv);
			// This runs only after SynchronizeContent returns; if that call throws, the job is not
			// marked Complete.
			qm.RemoveJobFromQueue(job.Id, JobState.Complete);
		}
	}
}
