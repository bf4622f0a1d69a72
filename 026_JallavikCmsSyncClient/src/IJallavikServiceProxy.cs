using Jallavik.Cloud.Common;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Client
{
	#region IJallavikServiceProxy
	/// <summary>
	/// Service proxy interface. Defines the synchronization operations
	/// available to the client.
	/// </summary>
	public interface IJallavikServiceProxy
	{
		#region Profile operations

		/// <summary>
		/// Cancels the schedule of the profile.
		/// </summary>
		/// <param name="profile">The profile.</param>
		void CancelSchedule(Profile profile);

		/// <summary>
		/// Allows changing the Client Service's schedule on the fly.
		/// </summary>
		/// <param name="profile">The profile.</param>
		void SetSchedule(Profile profile);
		/// <summary>
		/// Sets a profile for content deployment.
		/// </summary>
		/// <param name="profile">A <see cref="Profile" /> object.</param>
		void SetDeployment(Profile profile);

		#endregion

		#region Status Operations
		/// <summary>
		/// Gets the synchronization status.
		/// </summary>
		/// <param name="profile">The profile.</param>
		SynchronizationStatus GetSynchronizationStatus(Profile profile);
		#endregion

		#region Synchronization Operations
		/// <summary>
		/// Synchronize Dynamic Content Assets based on the sync profile.
		/// </summary>
		/// <param name="profile">A <see cref="Profile" /> object.</param>
		/// <param name="userId">The user id.</param>
		void Synchronize(Profile profile, Int64 userId);


		/// <summary>
		/// Forces initial synchronize.
		/// </summary>
		/// <param name="profile">The profile.</param>
		/// <param name="userId">The user id.</param>
		void ForceInitialSync(Profile profile, Int64 userId);

		/// <summary>
		/// Synchronizes Templates based on the D/T/XSLT/QD sync profile.
		/// </summary>
		/// <param name="profile">A <see cref="Profile" /> object.</param>
		/// <param name="files">The files.</param>
		/// <param name="userId">The user id.</param>
		/// <param name="profileId">The profile id.</param>
		void SynchronizeTemplates(Profile profile, List<string> files, Int64 userId, Int64 profileId);
		/// <summary>
		/// Synchronizes a folder.
		/// </summary>
		/// <param name="profile">The profile.</param>
		/// <param name="folderId">The folder id.</param>
		/// <param name="folderPath">The folder path.</param>
		/// <param name="userId">The user id.</param>
		/// <param name="profileId">The profile id.</param>
		void Synchronize(Profile profile, long folderId, string folderPath, Int64 userId, Int64 profileId);
		/// <summary>
		/// Synchronizes the content.
		/// </summary>
		/// <param name="profile">The profile.</param>
		/// <param name="contentId">The content id.</param>
		/// <param name="languageId">The language id.</param>
		/// <param name="folderPath">The folder path.</param>
		/// <param name="userId">The user id.</param>
		/// <param name="profileId">The profile id.</param>
		void SynchronizeContent(Profile profile, long contentId, int languageId, string folderPath, Int64 userId, Int64 profileId);
		/// <summary>
		/// Synchronizes asset content.
		/// </summary>
		/// <param name="profile">The profile.</param>
		/// <param name="contentId">The content id.</param>
		/// <param name="languageId">The language id.</param>
		/// <param name="folderPath">The folder path.</param>
		/// <param name="userId">The user id.</param>
		/// <param name="profileId">The profile id.</param>
		/// <param name="assetId">The asset id.</param>
		/// <param name="assetVersion">The asset version.</param>
		void SynchronizeAssetContent(Profile profile, long contentId, int languageId, string folderPath, Int64 userId, Int64 profileId, string assetId, string assetVersion);
		/// <summary>
		/// Synchronizes library file content.
		/// </summary>
		/// <param name="profile">The profile.</param>
		/// <param name="contentId">The content id.</param>
		/// <param name="languageId">The language id.</param>
		/// <param name="folderPath">The folder path.</param>
		/// <param name="userId">The user id.</param>
		/// <param name="profileId">The profile id.</param>
		/// <param name="fileFolderType">The file folder type.</param>
		/// <param name="fileRelativeUrl">The file relative URL.</param>
		void SynchronizeLibraryFileContent(Profile profile, long contentId, int languageId, string folderPath, Int64 userId, Int64 profileId, FolderToSync? fileFolderType, string fileRelativeUrl);
		#endregion

		/// <summary>
		/// Syncs a package.
		/// </summary>
		/// <param name="profile">The profile.</param>
		/// <param name="envelope">The envelope.</param>
		/// <param name="userId">The user id.</param>
		/// <param name="profileId">The profile id.</param>
		void SynchronizePackage(Profile profile, Jallavik.FileSync.Common.PackageSyncEnvelope envelope, Int64 userId, Int64 profileId);

		/// <summary>
		/// Gets the certificates.
		/// </summary>
		List<string> GetCertificates();

		/// <summary>
		/// Gets all sites on the server.
		/// </summary>
		/// <param name="server">The server name.</param>
		/// <param name="certificate">The communication certificate.</param>
		List<SiteConfiguration> GetSites(string server, string certificate);

		/// <summary>
		/// Creates the remote relationship.
		/// </summary>
		/// <param name="relationship">The relationship.</param>
		/// <param name="server">The server.</param>
		void CreateRemoteRelationship(Relationship relationship, string server);

		#region Preview Operations
		/// <summary>
		/// Gets the synchronization preview.
		/// </summary>
		/// <param name="profile">The profile.</param>
		SyncPreviewData GetSynchronizationPreview(Profile profile);
		/// <summary>
		/// Gets the content sync preview.
		/// </summary>
		/// <param name="contentSyncParameter">
		/// The content sync parameter (envelope).
		/// </param>
		SyncPreviewData GetContentSyncPreview(Jallavik.FileSync.Common.ContentSyncEnvelope contentSyncParameter);
		/// <summary>
		/// Gets the package sync preview.
		/// </summary>
		/// <param name="envelope">
		/// The envelope.
		/// </param>
		SyncPreviewData GetPackageSyncPreview(PackageSyncEnvelope envelope);
		#endregion

		/// <summary>
		/// Resets the synchronization status.
		/// </summary>
		/// <param name="id">The id.</param>
		/// <param name="sitePath">The site path.</param>
		void ResetSynchronizationStatus(Int64 id, string sitePath);

		/// <summary>
		/// Runs the DCC for background fetch of job entries
		/// </summary>
		/// <returns>Returns the ID of the DCC instance.</returns>
		long RunDCC(Profile profile);

		/// <summary>
		/// This method returns Parent Folder Status for the specified list of folder ids
		/// </summary>
		/// <param name="parentFolderIds">List of ids</param>
		/// <returns>List of parent folder statuses.</returns>
		List<PeerServerParentFolderStatus> GetPeerServerParentFolderStatus(List<Int64> parentFolderIds, BasicSyncProfile profile);

		/// <summary>
		/// get queued or in-progress jobs.
		/// </summary>
		/// <returns>list of job status.</returns>
		List<Job> GetList(string connectionString, string sitePath);

        /// <summary>
        /// Reports whether queued synchronization is enabled for the service.
        /// </summary>
        bool IsQueueEnabledAtEWSLevel();
	}
	#endregion
}
