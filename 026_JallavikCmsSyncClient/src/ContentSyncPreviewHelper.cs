/*
 * Fetches a content sync preview from the schedule service and converts it with the base helper's
 * population logic.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
	public class ContentSyncPreviewHelper : BaseSyncPreviewHelper
	{
		public SyncPreviewData GetPreview(ContentSyncEnvelope contentSyncParameter, JallavikServiceProxy caller)
		{
			SyncPreviewData data = new SyncPreviewData();
			SyncCommunicationScheduleServiceReference.SyncCommunicationScheduleClient client = null;
			try
			{
				client = caller.CreateSyncCommunicationScheduleClient();
				SyncPreviewState state = client.GetContentSyncPreview861(contentSyncParameter);
				if (state == null)
				{
					// A null state gives an empty preview rather than an error, and the finally
					// block still closes the client.
					return data;
				}

				this.PopulateSyncPreviewData(data, state);
			}
			catch (System.Exception e)
			{
				// Errors are logged with the call's arguments and swallowed, so the caller gets an
				// empty preview.
				ConsoleWriter.WriteLine(e, "c:\\Git\\v920\\CMS\\CoreService\\Jallavik.Cms.Sync.Client\\Helpers\\ContentSyncPreviewHelper.cs", 40, new object[] { contentSyncParameter, caller });
			}
			finally
			{
				caller.CloseCommunicationObject(client);
			}

			return data;
		}
	}
}
