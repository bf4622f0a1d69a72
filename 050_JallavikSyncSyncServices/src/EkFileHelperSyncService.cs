/// <summary>
/// Service file to do all synchronization task related to file operation on remote peer
/// </summary>

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceModel;

using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;


namespace Jallavik.Sync.SyncServices
{
	/// <summary>
	/// Implemntation of the IFileHelperSyncService interface
	/// </summary>
	[ServiceBehaviorAttribute(ConcurrencyMode = ConcurrencyMode.Multiple, InstanceContextMode = InstanceContextMode.PerCall, IncludeExceptionDetailInFaults = true)]
	public class EkFileHelperSyncService : IFileHelperSyncService
	{
		/// <summary>
		/// Download file from server to client (Sync Client)
		/// </summary>
		public FileSyncServiceDownloadInfo DownloadStream(FileSyncServiceDownloadRequest request)
		{
			DebugWriter.MarkMethodEntry(DebugActivityTargetId.FileTransfer);
			try
			{
			    FileSyncServiceDownloadInfo downloadInfo = new FileSyncServiceDownloadInfo();
			    if (File.Exists(request.path) && IsInSiteFolder(request.path))
			    {
			        FileStream rawFileByteStream = FileStreamCreator.Create(request.path);
			        downloadInfo.FileByteStream = rawFileByteStream;
			    }

				JallavikWinServicePerfCounters.Default.IncrementPeerServerFileSyncTotalFileDownloadRequests();

				return downloadInfo;
			}
			catch (Exception ex)
			{
				// let the let guy know
				ConsoleWriter.WriteLine(ex, new object[] { request });
				
				// rethrow ex
				throw;
			}
		}

		/// <summary>
		/// Whether the file lies inside a folder that this server's sites sync (the folders the
		/// site indexer of the file sync walks); no other file is handed out.
		/// </summary>
		private static bool IsInSiteFolder(string path)
		{
			string fullPath = Path.GetFullPath(path);
			List<SiteDbSettings> sites = SiteCommunicationService.SiteDbCommonData.SiteDbConfigList;
			return sites != null && sites.Any(s => new[] { s.PhysicalPath, s.AssetLocation, s.PrivateAssetLocation, s.AssetLibraryLocation, s.UploadedFilesLoc, s.UploadedImagesLoc }
				.Any(folder => !string.IsNullOrEmpty(folder)
					&& fullPath.StartsWith(Path.GetFullPath(folder).TrimEnd('\\', '/') + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)));
		}

		/// <summary>
		/// Upload file from client to server (Sync Client)
		/// </summary>
		public FileSyncServiceDownloadRequest UploadStream(FileSyncServiceDownloadInfo request)
		{
			DebugWriter.MarkMethodEntry(DebugActivityTargetId.FileTransfer);
			string path = "";
			try
			{
				if (!SyncEnumeration.SkipFileSyncChanges)
				{
					// Call our helper class to actually do the work
					// This is called in a thread that should have timeout disabled (if using service reference)
					FileSyncUtils.WriteToTempFile(request.FileByteStream, out path, false, "<unavailable>");
					DebugWriter.WriteLine(DebugActivityTargetId.FileTransfer, "CopyExistingStream() completed for: " + path);

					JallavikWinServicePerfCounters.Default.IncrementPeerServerFileSyncTotalFileUploadRequests();
				}

				return new FileSyncServiceDownloadRequest
				{
					path = path
				};
			}
			catch (Exception ex)
			{
				// let the let guy know
				ConsoleWriter.WriteLine(ex, new object[] { request });

				// rethrow ex
				throw;
			}
		}
	}
}
