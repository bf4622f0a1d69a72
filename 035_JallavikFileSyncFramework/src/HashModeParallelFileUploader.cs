using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Jallavik.FileSync.Common;

namespace Jallavik.FileSync.Framework
{
	/// <summary>
	/// Uploads the files of a change batch in hash mode.
	/// </summary>
	internal class HashModeParallelFileUploader : BaseParallelFileUploader
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="HashModeParallelFileUploader" /> class.
		/// </summary>
		/// <param name="profile">The profile.</param>
		/// <param name="providerState">State of the provider.</param>
		internal HashModeParallelFileUploader(
			BasicSyncProfile profile,
			InitiatingServerRemoteFileSyncProviderState providerState)
		{
			_basicProfile = profile;

			_providerState = providerState;
		}

		#region Internal Methods

		/// <summary>
		/// Uploads the files for process change batch.
		/// </summary>
		/// <param name="changeDataRetriever">The change data retriever.</param>
		internal void UploadFilesForProcessChangeBatch(HashModeCachedChangeDataRetriever changeDataRetriever)
		{
			// if you do not parallelize at this point then you might be in for a bigger surprise
			// when you schedule tasks for tens of thousands of files

			if (changeDataRetriever.CacheData.Values.Count > 250 && CommonConfig.UploadFileStreamsInParallel())
			{
				// extremely slow process so we need to parallelize on the client to cater for multiple server instance sync
				ForLoopParallelizer.ExecuteInParallel<BaseFileDataRetriever>(
					changeDataRetriever.CacheData.Values,
					dataRetriever => dataRetriever.ComputeEssentialSyncData()
					);
			}
			else
			{
				foreach (var hashModeFileDataRetriever in changeDataRetriever.CacheData.Values)
				{
					hashModeFileDataRetriever.ComputeEssentialSyncData();
				}
			}
			
			// Unlike classic mode, preview leaves source paths as they are; the data already
			// computed above is kept.
			if (SyncEnumeration.SkipFileSyncChanges || _basicProfile.PreviewMode)
			{
				// Warns only when SkipFileSyncChanges is set without preview mode, a combination
				// expected never to occur.
				if (!_basicProfile.PreviewMode)
				{
					DebugWriter.WriteLine(
						WriterCategories.Join(WriterCategories.Warning, WriterCategories.FileSync),
						@"You should not see this message. If you do, it means later changes " +
						@"have not ensured that setting SkipFileSyncChanges=TRUE runs a file sync preview.", 1);
				}

				DebugWriter.WriteLine(WriterCategories.FileSync,
									  @"Skipping UploadFiles as SkipFileSyncChanges=TRUE OR Profile.PreviewMode=TRUE.",
									  1);
				return;
			}

			// we cannot upload block file if path is NULL, is a folder/directory or file does not exist on the source file system
			List<HashModeFileDataRetriever> uploadableChanges = changeDataRetriever.CacheData.Values.AsParallel().Where(
				p => !string.IsNullOrEmpty(p.AbsoluteSourceFilePath) && !p.FileData.IsDirectory &&
				     File.Exists(p.AbsoluteSourceFilePath)).ToList();

			int skippedRowCount = changeDataRetriever.CacheData.Values.Count - uploadableChanges.Count;

			if (skippedRowCount > 0)
			{
				DebugWriter.WriteLine(WriterCategories.FileSync,
									  String.Format(
										  "Skipping UploadFile for {0} rows as FileStream cannot be read in cases where the path is NULL/EMPTY, it is a folder, OR file does NOT exist locally.",
										  skippedRowCount),1);
				SkippedFileLogger.LogHashModeSkippedFileDetails(changeDataRetriever, "UploadFile");
			}

			if (uploadableChanges.Count > 0)
			{
				SyncStatusInfoList.
					SaveSyncInformation(_basicProfile, SyncStatusCode.SyncUploadingFilesStarted,
										_basicProfile.RequestState.StatusInfo,
										StatusType.Status,
										String.Format(@"{0} files will be uploaded in the current batch.",
													  uploadableChanges.Count),"");
				DebugWriter.WriteLine(WriterCategories.FileSync,
									  String.Format(@"{0} files will be uploaded in the current batch.",
													uploadableChanges.Count), 1);

				// The threshold of 250 uses the filtered count here, while the compute step above
				// uses the whole batch count.
				if (uploadableChanges.Count > 250 && CommonConfig.UploadFileStreamsInParallel())
				{
					// extremely slow process so we need to parallelize on the client to cater for multiple server instance sync
					ForLoopParallelizer.ExecuteInParallel<HashModeFileDataRetriever>(
						uploadableChanges,
						new FileUploader(_providerState, this, _basicProfile).UploadFile
						);
				}
				else
				{
					var fileUploader = new FileUploader(_providerState, this, _basicProfile);

					foreach (var uploadableChange in uploadableChanges)
					{
						fileUploader.UploadFile(uploadableChange);
					}
				}

				// Must follow the uploads: the metadata step reads the hash, name and attribute
				// tables they fill.
				var uploader = new FileMetadataUploader(this);
				uploader.SetMetadataForRemoteFiles(changeDataRetriever);
			}
			else
			{
				DebugWriter.WriteLine(WriterCategories.FileSync,
									  @"Skipping UploadFiles for ALL rows as NONE of the FileDataRetrievers are useable.", 1);
			}
		}

		#endregion
	}
}
