/*
 * Copies a SyncPreviewState returned by the sync service into SyncPreviewData for the content and
 * package preview helpers. File changes from both providers go to the populator together in one
 * dictionary. Each database change set is then populated into its side of the preview.
 */
using System.Collections.Generic;
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
	public abstract class BaseSyncPreviewHelper
	{
		protected BaseSyncPreviewHelper()
		{
		}

		public void PopulateSyncPreviewData(SyncPreviewData previewData, SyncPreviewState state)
		{
			Dictionary<string, Dictionary<string, string>> fileChanges = new Dictionary<string, Dictionary<string, string>>();
			// Remote provider file changes are keyed as LocalChanges and local provider ones as
			// RemoteChanges; a null or empty map adds no key.
			if (state.RemoteProviderFileChanges != null && state.RemoteProviderFileChanges.Count > 0)
			{
				fileChanges.Add("LocalChanges", state.RemoteProviderFileChanges);
			}

			if (state.LocalProviderFileChanges != null && state.LocalProviderFileChanges.Count > 0)
			{
				fileChanges.Add("RemoteChanges", state.LocalProviderFileChanges);
			}

			SyncPreviewDataPopulator.PopulateFileSyncPreviewData(previewData, fileChanges);

			if (state.LocalProviderDBChanges != null && state.LocalProviderDBChanges.Count > 0)
			{
				// Database changes are not crossed: local provider sets go into
				// previewData.LocalChanges.
				for (int i = 0; i < state.LocalProviderDBChanges.Count; i++)
				{
					SyncPreviewDataPopulator.PopulateDBSyncPreviewData(state.LocalProviderDBChanges[i], previewData.LocalChanges);
				}
			}

			if (state.RemoteProviderDBChanges != null && state.RemoteProviderDBChanges.Count > 0)
			{
				for (int i = 0; i < state.RemoteProviderDBChanges.Count; i++)
				{
					SyncPreviewDataPopulator.PopulateDBSyncPreviewData(state.RemoteProviderDBChanges[i], previewData.RemoteChanges);
				}
			}
		}
	}
}
