/*
 * Builds file and database previews for a sync profile by calling the schedule service in preview
 * mode. GetFilePreview turns the profile into plain or multi-site action parameters and narrows
 * them to the one file category named by PreviewType. It passes the returned change map to the
 * populator. GetDBPreview fills explicit local and remote site settings and splits the two
 * returned data sets across the preview's change sets. Both methods create a schedule client per
 * call and close it in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
	using SyncDirection = Jallavik.FileSync.Common.SyncDirection;
	internal static class ProfileSyncPreviewHelper
	{
		#region Methods

		/// <summary>
		/// Returns a file-only preview. Exceptions inside the try are logged and an empty preview
		/// is returned, but a failure while creating the client happens before the try and
		/// propagates.
		/// </summary>
		internal static SyncPreviewData GetFilePreview(Profile profile, JallavikServiceProxy caller)
		{
			long userId = Jallavik.Cms.Common.EkConstants.AdminUser;
			SyncPreviewData data = new SyncPreviewData();
			SyncCommunicationScheduleServiceReference.SyncCommunicationScheduleClient client = caller.CreateSyncCommunicationScheduleClient();
			Dictionary<string, Dictionary<string, string>> result = new Dictionary<string, Dictionary<string, string>>();
			try
			{
				profile.ClearStatus();

				// Plain profiles use SyncProfileActions; multi-site ones use
				// MultiSiteSyncParameters, which also carries the multi-site folder and common
				// folder data.
				if (!profile.Parent.MultiSite.IsMultiSite)
				{
					SyncProfileActions profileActions = new SyncProfileActions();

					// Translation copies the profile's own category flags first; the assignments
					// below overwrite them, so the preview follows PreviewType rather than the
					// profile's settings.
					ProfileTranslator.TranslateToProfileActions(profileActions, profile);

					profileActions.UserId = userId;
					profileActions.UserTimeZone = profile.UserTimeZone;
					profileActions.PreviewMode = true;
					// Database sync is always off here; database previews come from GetDBPreview.
					profileActions.SyncDatabase = false;
					// Exactly one of these seven flags is true when PreviewType names one of them;
					// for example Templates sets only SyncTemplates. Any other PreviewType leaves
					// all seven false. SyncUGCVirtualScope is not reset and keeps the profile's
					// value.
					profileActions.SyncAssetLibrary = (profile.PreviewType == SyncPreviewType.AssetLibrary);
					profileActions.SyncAssets = (profile.PreviewType == SyncPreviewType.Assets);
					profileActions.SyncPrivateAssets = (profile.PreviewType == SyncPreviewType.PrivateAssets);
					profileActions.SyncTemplates = (profile.PreviewType == SyncPreviewType.Templates);
					profileActions.SyncUploadedImages = (profile.PreviewType == SyncPreviewType.UploadedImages);
					profileActions.SyncUploadedFiles = (profile.PreviewType == SyncPreviewType.UploadedFiles);
					profileActions.SyncWorkArea = (profile.PreviewType == SyncPreviewType.WorkArea);
					// Only Up and PassiveDown are mapped specially; Down and any other value fall
					// to Both, so a Down profile previews changes both ways.
					switch (profile.Direction)
					{
						case SyncClientSyncDirection.Up:
							profileActions.SyncDirection = SyncDirection.LocalOnly;
							break;
						case SyncClientSyncDirection.PassiveDown:
							profileActions.SyncDirection = SyncDirection.RemoteOnly;
							break;
						default:
							profileActions.SyncDirection = SyncDirection.Both;
							break;
					}

					// The service returns file changes keyed by side, the same dictionary shape
					// BaseSyncPreviewHelper builds for the populator.
					result = client.GetFilePreview861(profileActions);
				}
				else
				{
					MultiSiteSyncParameters parameter = new MultiSiteSyncParameters();

					// MultiSiteSyncParameters is accepted where SyncProfileActions is expected, so
					// it gets the same base translation.
					ProfileTranslator.TranslateToProfileActions(parameter, profile);

					parameter.UserId = userId;
					parameter.UserTimeZone = profile.UserTimeZone;
					parameter.PreviewMode = true;
					parameter.SyncDatabase = false;
					parameter.SyncAssetLibrary = (profile.PreviewType == SyncPreviewType.AssetLibrary);
					parameter.SyncAssets = (profile.PreviewType == SyncPreviewType.Assets);
					parameter.SyncPrivateAssets = (profile.PreviewType == SyncPreviewType.PrivateAssets);
					parameter.SyncTemplates = (profile.PreviewType == SyncPreviewType.Templates);
					parameter.SyncUploadedImages = (profile.PreviewType == SyncPreviewType.UploadedImages);
					parameter.SyncUploadedFiles = (profile.PreviewType == SyncPreviewType.UploadedFiles);
					parameter.SyncWorkArea = (profile.PreviewType == SyncPreviewType.WorkArea);
					switch (profile.Direction)
					{
						case SyncClientSyncDirection.Up:
							parameter.SyncDirection = SyncDirection.LocalOnly;
							break;
						case SyncClientSyncDirection.PassiveDown:
							parameter.SyncDirection = SyncDirection.RemoteOnly;
							break;
						default:
							parameter.SyncDirection = SyncDirection.Both;
							break;
					}

					// The folder path, folder id and common folder lists come from the parent's
					// MultiSite settings; the lists become arrays for the service call.
					parameter.MultiSiteFolderPath = profile.Parent.MultiSite.FolderPath;
					parameter.MultiSiteId = profile.Parent.MultiSite.FolderId;
					parameter.CommonFolderIds = profile.Parent.MultiSite.CommonFolderIds.ToArray();
					parameter.CommonFolderPaths = profile.Parent.MultiSite.CommonFolderPaths.ToArray();

					result = client.GetMultiSiteFilePreview861(parameter);
				}

				// Reached only when a service call returned; an exception skips population and
				// leaves data empty.
				SyncPreviewDataPopulator.PopulateFileSyncPreviewData(data, result);
			}
			catch (Exception exception)
			{
				ConsoleWriter.WriteLine(exception, "c:\\Git\\v920\\CMS\\CoreService\\Jallavik.Cms.Sync.Client\\Helpers\\ProfileSyncPreviewHelper.cs", 115, new object[] { profile, caller });
			}
			finally
			{
				caller.CloseCommunicationObject(client);
			}
			return data;
		}

		/// <summary>
		/// Returns a database preview. Unlike GetFilePreview, it bypasses ProfileTranslator and has
		/// no catch, so a service failure reaches the caller after the client is closed.
		/// </summary>
		internal static SyncPreviewData GetDBPreview(Profile profile, JallavikServiceProxy caller)
		{
			SyncPreviewData data = new SyncPreviewData();
			// Both sides start with an empty change set and an empty database change list before
			// the populator is given them.
			data.LocalChanges = new ChangeSet();
			data.RemoteChanges = new ChangeSet();
			data.LocalChanges.databaseChanges = new List<DBChange>();
			data.RemoteChanges.databaseChanges = new List<DBChange>();

			PreviewSyncParameters previewSyncParameters = new PreviewSyncParameters();
			previewSyncParameters.AssetLibraryPath = profile.Parent.LocalSite.AssetLibraryPath;
			previewSyncParameters.AssetsPath = profile.Parent.LocalSite.AssetsPath;
			previewSyncParameters.IsDomain = profile.Parent.MultiSite.IsMultiSite;
			previewSyncParameters.FolderId = profile.Parent.MultiSiteFolderId;
			previewSyncParameters.LocalSiteConnString = profile.Parent.LocalSite.ConnectionString;
			previewSyncParameters.PrivateAssetsPath = profile.Parent.LocalSite.PrivateAssetsPath;
			previewSyncParameters.RemoteAssetLibraryPath = profile.Parent.RemoteSite.AssetLibraryPath;
			previewSyncParameters.RemoteAssetsPath = profile.Parent.RemoteSite.AssetsPath;
			previewSyncParameters.RemotePrivateAssetsPath = profile.Parent.RemoteSite.PrivateAssetsPath;
			previewSyncParameters.RemoteScheduleId = profile.Parent.RemoteRelationshipId;
			previewSyncParameters.RemoteSiteConnString = profile.Parent.RemoteSite.ConnectionString;
			previewSyncParameters.RemoteSitePath = profile.Parent.RemoteSite.SitePath;
			previewSyncParameters.RemoteUploadedFilesPath = profile.Parent.RemoteSite.UploadedFilesPath;
			previewSyncParameters.RemoteUploadedImagesPath = profile.Parent.RemoteSite.UploadedImagesPath;
			previewSyncParameters.RemoteUrl = profile.Parent.RemoteSite.ServiceEndpoint;
			previewSyncParameters.RemoteWebSitePath = profile.Parent.RemoteSite.SitePath;
			previewSyncParameters.RemoteWorkareaPath = profile.Parent.RemoteSite.WorkareaPath;
			previewSyncParameters.LocalSiteConnString = profile.Parent.LocalSite.ConnectionString;
			previewSyncParameters.SitePath = profile.Parent.LocalSite.SitePath;
			previewSyncParameters.SiteUrl = profile.Parent.LocalSite.ServiceEndpoint;
			previewSyncParameters.SyncID = profile.Id.ToString();
			previewSyncParameters.UploadedFilesPath = profile.Parent.LocalSite.UploadedFilesPath;
			previewSyncParameters.UploadedImagesPath = profile.Parent.LocalSite.UploadedImagesPath;
			previewSyncParameters.WebSitePath = profile.Parent.LocalSite.SitePath;
			previewSyncParameters.WorkareaPath = profile.Parent.LocalSite.WorkareaPath;

			// Same mapping as TranslateToBasicSyncProfile: site A winning means local wins, site B
			// means remote wins, anything else means no policy.
			switch (profile.ConflictResolution)
			{
				case CmsConflictResolutionPolicy.SiteAWins:
					previewSyncParameters.ConflictResolutionPolicy = ConflictResolution.LocalWins;
					break;
				case CmsConflictResolutionPolicy.SiteBWins:
					previewSyncParameters.ConflictResolutionPolicy = ConflictResolution.RemoteWins;
					break;
				default:
					previewSyncParameters.ConflictResolutionPolicy = ConflictResolution.None;
					break;
			}

			// Same direction mapping as GetFilePreview: Up is LocalOnly, PassiveDown RemoteOnly,
			// all others Both.
			switch (profile.Direction)
			{
				case SyncClientSyncDirection.Up:
					previewSyncParameters.SyncDirection = SyncDirection.LocalOnly;
					break;
				case SyncClientSyncDirection.PassiveDown:
					previewSyncParameters.SyncDirection = SyncDirection.RemoteOnly;
					break;
				default:
					previewSyncParameters.SyncDirection = SyncDirection.Both;
					break;
			}

			SyncCommunicationScheduleServiceReference.SyncCommunicationScheduleClient client = caller.CreateSyncCommunicationScheduleClient();
			try
			{
				System.Data.DataSet localPreview;
				System.Data.DataSet remotePreview;
				// The return value is the remote data set and the out parameter is the local one.
				remotePreview = client.GetPreviewData861(out localPreview, previewSyncParameters);

				// Data sets are crossed: remote data fills LocalChanges and local data fills
				// RemoteChanges, as BaseSyncPreviewHelper does with file changes.
				SyncPreviewDataPopulator.PopulateDBSyncPreviewData(remotePreview, data.LocalChanges);
				SyncPreviewDataPopulator.PopulateDBSyncPreviewData(localPreview, data.RemoteChanges);
			}
			finally
			{
				caller.CloseCommunicationObject(client);
			}

			return data;
		}

		#endregion
	}
}
