/*
 * Filters a classic-mode change batch down to source files that can be read, uploads each one
 * through a FileUploader, then hands the batch to FileMetadataUploader. The constructor stores the
 * profile and provider state in the base-class fields. FileUploader is given this instance and
 * fills its lookup tables under the matching locks. The metadata step runs only after the upload
 * calls have returned. In preview mode, or when file sync changes are skipped, nothing is
 * uploaded.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Jallavik.FileSync.Common;

namespace Jallavik.FileSync.Framework
{
	/// <summary>
	/// Uploads the files of a change batch in classic mode.
	/// </summary>
	internal class ClassicParallelFileUploader : BaseParallelFileUploader
	{
		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="ClassicParallelFileUploader" /> class.
		/// </summary>
		/// <param name="profile">The profile.</param>
		/// <param name="providerState">State of the provider.</param>
		internal ClassicParallelFileUploader(
			BasicSyncProfile profile,
			InitiatingServerRemoteFileSyncProviderState providerState)
		{
			_basicProfile = profile;

			_providerState = providerState;
		}

		#endregion

		#region Internal Methods

		/// <summary>
		/// Uploads the files for process change batch.
		/// </summary>
		/// <param name="changeDataRetriever">The change data retriever.</param>
		internal void UploadFilesForProcessChangeBatch(ClassicCachedChangeDataRetriever changeDataRetriever)
		{
			if (SyncEnumeration.SkipFileSyncChanges || _basicProfile.PreviewMode)
			{
				if (_basicProfile.PreviewMode)
				{
					foreach (ClassicFileDataRetriever dataRetriever in changeDataRetriever.CacheData.Values)
					{
						// Preview mode clears every row's source path to an empty string before
						// returning, rather than leaving the local path in place.
						dataRetriever.AbsoluteSourceFilePath = "";
					}
				}
				else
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

			// A row is uploadable only if its path is non-empty, it is not a directory and the
			// file exists at this moment; AsParallel runs these checks concurrently, so the list
			// order need not match CacheData.
			List<ClassicFileDataRetriever> uploadableChanges = changeDataRetriever.CacheData.Values.AsParallel().Where(
				p => !string.IsNullOrEmpty(p.AbsoluteSourceFilePath) && !p.FileData.IsDirectory &&
				     File.Exists(p.AbsoluteSourceFilePath)).ToList();

			// For example, 10 cached rows with 7 uploadable give 3 skipped rows to log.
			int skippedRowCount = changeDataRetriever.CacheData.Values.Count - uploadableChanges.Count;

			if (skippedRowCount > 0)
			{
				DebugWriter.WriteLine(WriterCategories.FileSync,
									  String.Format(
										  "Skipping UploadFile for {0} rows as FileStream cannot be read in cases where the path is NULL/EMPTY, it is a folder, OR file does NOT exist locally.",
										  skippedRowCount), 1);
				// The detailed log lists only skipped rows whose path is non-empty.
				SkippedFileLogger.LogClassicSkippedFileDetails(changeDataRetriever, "UploadFile");
			}

			if (uploadableChanges.Count > 0)
			{
				SyncStatusInfoList.
					SaveSyncInformation(_basicProfile, SyncStatusCode.SyncUploadingFilesStarted,
										_basicProfile.RequestState.StatusInfo,
										StatusType.Status,
										String.Format(@"{0} files will be uploaded in the current batch.",
													  uploadableChanges.Count), "");

				DebugWriter.WriteLine(WriterCategories.FileSync,
									  String.Format(@"{0} files will be uploaded in the current batch.",
													uploadableChanges.Count), 1);

				// With 251 or more files and parallel uploads enabled, one shared FileUploader
				// runs concurrently; with exactly 250 files the plain loop below is used.
				if (uploadableChanges.Count > 250 && CommonConfig.UploadFileStreamsInParallel())
				{
					// extremely slow process so we need to parallelize on the client to cater for multiple server instance sync
					ForLoopParallelizer.ExecuteInParallel<ClassicFileDataRetriever>(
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

				// Receives this instance, whose lookup tables the upload calls have just filled.
				var uploader = new FileMetadataUploader(this);
				uploader.SetMetadataForRemoteFiles(changeDataRetriever);
			}
			else
			{
				// Also reached for an empty batch, where no rows exist at all.
				DebugWriter.WriteLine(WriterCategories.FileSync,
									  @"Skipping UploadFiles for ALL rows as NONE of the FileDataRetrievers are useable.",
									  1);
			}
		}
		#endregion
	}
}
