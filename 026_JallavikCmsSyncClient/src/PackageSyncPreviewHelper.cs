/*
 * Fetches a package sync preview from the schedule service and fills it through the base helper's
 * population logic.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
	public class PackageSyncPreviewHelper : BaseSyncPreviewHelper
	{
		public SyncPreviewData GetPreview(PackageSyncEnvelope envelope, JallavikServiceProxy caller)
		{
			SyncPreviewData data = new SyncPreviewData();
			SyncCommunicationScheduleServiceReference.SyncCommunicationScheduleClient client = null;
			try
			{
				client = caller.CreateSyncCommunicationScheduleClient();
				SyncPreviewState state = client.GetPackageSyncPreview(envelope);
				if (state == null)
				{
					// A null state gives an empty preview; the client is still closed in finally.
					return data;
				}

				this.PopulateSyncPreviewData(data, state);
			}
			catch (System.Exception e)
			{
				// Failures are logged with the envelope and proxy and swallowed, so callers get an
				// empty preview.
				ConsoleWriter.WriteLine(e, "c:\\Git\\v920\\CMS\\CoreService\\Jallavik.Cms.Sync.Client\\Helpers\\PackageSyncPreviewHelper.cs", 40, new object[] { envelope, caller });
			}
			finally
			{
				caller.CloseCommunicationObject(client);
			}

			return data;
		}
	}
}
