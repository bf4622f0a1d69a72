using System;
using System.IO;
using System.Net;
using System.ServiceModel;
using System.Threading;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.FileHelperServiceReference;


namespace Jallavik.FileSync.Framework
{
	/// <summary>
	/// FileUploader.
	/// </summary>
	internal class FileUploader
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="FileUploader"/> class.
		/// </summary>
		/// <param name="providerState">
		/// The provider state.
		/// </param>
		/// <param name="parallelFileUploader">
		/// The parallel file uploader.
		/// </param>
		/// <param name="basicProfile">
		/// The basic profile.
		/// </param>
		internal FileUploader(
			InitiatingServerRemoteFileSyncProviderState providerState,
			BaseParallelFileUploader parallelFileUploader,
			BasicSyncProfile basicProfile)
		{
			// The parallel uploader passed here owns the three lookup tables and their locks that
			// PerformUploadStream fills.
			_remoteFileSyncProviderState = providerState;
			_parallelFileUploader = parallelFileUploader;
			_basicProfile = basicProfile;
		}

		/// <summary>
		/// Uploads the file.
		/// </summary>
		/// <param name="dataRetriever">
		/// The data retriever.
		/// </param>
		internal void UploadFile(BaseFileDataRetriever dataRetriever)
		{
			// A path under the temp folder means the same row reached this method twice; it is
			// counted and dropped instead of uploaded again. The comparison ignores case.
			if (dataRetriever.AbsoluteSourceFilePath.ToLower().IndexOf(TempFileHelper.TempFilePath.ToLower()) > -1)
			{
				// Static, so the count spans every FileUploader instance, and the increment is not
				// atomic when uploads run in parallel.
				_junkFileCount++;
				ConsoleWriter.WriteLine(WriterCategories.Join(WriterCategories.Warning, WriterCategories.FileSync),
										string.Format(
											"Skipped processing {0} junk rows. " +
											"If this message is seen, there is a serious problem in the work parallelizer code. It is duplicate processing.",
											_junkFileCount), 1);

				return;
			}

			FileSyncServiceDownloadInfo downloadInfo = null;

			try
			{
				// Loops only to retry a recoverable socket failure; every other outcome, success
				// or error, leaves through a break.
				while (true)
				{
					// A new channel manager and channel are built on each pass, so a retry never
					// reuses a faulted channel.
					var channelMgr = new ChannelManager<IFileHelperSyncServiceChannel>();

					IFileHelperSyncServiceChannel client =
						channelMgr.GetStreamedChannel(
							ServerUrlParser.GetFileHelperSyncServiceUrl(_basicProfile.RemoteUrl));

					try
					{
						downloadInfo = new FileSyncServiceDownloadInfo();

						PerformUploadStream(downloadInfo, client, dataRetriever,
											dataRetriever.AbsoluteSourceFilePath);

						JallavikWinServicePerfCounters.Default.
							IncrementInitiatingServerRemoteFileSyncTotalFileUploadClientCalls();

						break;
					}
					catch (CommunicationException ce)
					{
						ConsoleWriter.WriteLine(ce, dataRetriever);

						// Only a CommunicationException wrapping a WebException that itself wraps
						// a SocketException counts as a dropped connection. The check compares
						// type names as strings, and it has no retry limit, so a connection that
						// stays down keeps this loop sleeping five seconds per pass.
						if (ce.InnerException != null &&
							ce.InnerException.GetType().FullName == "System.Net.WebException" &&
							ce.InnerException.InnerException != null &&
							ce.InnerException.InnerException.GetType().FullName ==
							"System.Net.Sockets.SocketException")
						{
							DebugWriter.WriteLine(WriterCategories.FileSync,
												  @"Sleeping for 5 seconds because of a recoverable SocketException.", 1);
							Thread.Sleep(5000);
							continue;
						}

						// Other communication failures are logged and the file is given up without
						// rethrowing, so the batch goes on.
						break;
					}
					catch (IOException io)
					{
						ConsoleWriter.WriteLine(io, dataRetriever);
						break;
					}
					catch (Exception ex)
					{
						ConsoleWriter.WriteLine(ex, dataRetriever);
						break;
					}
					finally
					{
						// Runs on every pass, including before a retry, so each attempt releases
						// its stream, manager and channel before the next is built.
						if (downloadInfo != null && downloadInfo.FileByteStream != null)
						{
							downloadInfo.FileByteStream.Close();
							downloadInfo.FileByteStream.Dispose();
							downloadInfo.FileByteStream = null;
						}

						if (channelMgr != null)
						{
							channelMgr.Close();
							channelMgr = null;
						}

						if (client != null)
						{
							client.Close();
							client.Dispose();
						}
					}
				}
			}
			catch (Exception ex)
			{
				// Only failures outside the per-attempt handlers reach here, such as building the
				// channel; these are logged and then rethrown to the caller.
				ConsoleWriter.WriteLine(ex, dataRetriever);
				throw;
			}
		}

		/// <summary>
		/// Performs the upload stream.
		/// </summary>
		/// <param name="request">
		/// The request.
		/// </param>
		/// <param name="client">
		/// The client.
		/// </param>
		/// <param name="dataRetriever">
		/// The data retriever.
		/// </param>
		/// <param name="targetFile">
		/// The target file.
		/// </param>
		private void PerformUploadStream(FileSyncServiceDownloadInfo request, IFileHelperSyncServiceChannel client,
										 BaseFileDataRetriever dataRetriever, string targetFile)
		{
			// Paired with the closing event in the finally block, so every start has a matching
			// end even when the upload fails.
			InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
				"Uploading Stream", DateTime.UtcNow, true);

			try
			{
				// file upload doesn't work for forms authentication so we need some repeated attempts here
				// to cover the authentication

				int retryCounter = 0;
				FileSyncServiceDownloadRequest downloadRequest = null;

				// A null reply is retried up to 5 times with a 5 second pause, at most about 25
				// seconds per file. Exceptions are not retried here; they go to the outer catch.
				while (downloadRequest == null && retryCounter < 5)
				{
					// Open throws if the source vanished after filtering, so the file is skipped.
					// FileShare.ReadWrite lets other writers keep the file open during the upload.
					using (Stream fileStream = new FileStream(
						targetFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
					{
						request.FileByteStream = fileStream;

						JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

						InitiatingServerRemoteFileSyncProviderState.RaiseServerBeingCalledEvent(
							client.RemoteAddress, String.Format("UploadStream() for '{0}'.", targetFile),
							DateTime.UtcNow);

						downloadRequest = client.UploadStream(request);

						JallavikWinServicePerfCounters.Default.IncrementPeerServerFileSyncTotalFileUploadRequests();

						DebugWriter.WriteLine(
							WriterCategories.Join(WriterCategories.FileSync),
							String.Format("Uploaded Stream for: {0}", targetFile), 3);
					}

					if (downloadRequest == null)
					{
						DebugWriter.WriteLine(
							WriterCategories.Join(WriterCategories.Warning, WriterCategories.FileSync),
							String.Format("downloadRequest = NULL for file: {0}", targetFile), 1);
						Thread.Sleep(5000);
						retryCounter++;
					}
				}

				// An empty path in the reply means the remote side gave no location, so no hash or
				// attribute data is recorded for this file.
				if (downloadRequest != null && !String.IsNullOrEmpty(downloadRequest.path))
				{
					FileHashCode hashCode = null;
					byte[] fileHashCode = null;
					uint fileLen = 0;

					// we need to mutate the original path to reflect the real remote local path
					// because in hashmode we don't maintain this during computing essential metadata

					dataRetriever.AbsoluteSourceFilePath = downloadRequest.path;

					// now we map the hash codes and the attribute lookup tables
					// for the remote destination path to ensure remote
					// file system always has a correct attribute and it doesn't
					// read pathmapped server filepath from shared real system disk mount as for Jallavik servers

					// for hash mode, essential data is always calculated for you
					// only classic mode has a restriction that the source stream is not
					// uploaded unless it's a file and user portal/cms path is mapped for the source

					if (_remoteFileSyncProviderState.SetHashCodesForRemoteFilesAction != null &&
						CommonConfig.UseOriginalFileHashForTempFilesDuringFileSync())
					{
						// This branch checks targetFile, which still holds the local path, not the
						// remote path just assigned.
						if (targetFile.ToLower().IndexOf(TempFileHelper.TempFilePath.ToLower()) > -1)
						{
							DebugWriter.WriteLine(
								WriterCategories.Join(WriterCategories.Warning, WriterCategories.FileSync),
								string.Format(
									"The target of upload files is a temp file: {0}",
									targetFile), 1);
							hashCode = TempFileHelper.GetTempFileHashCode(targetFile.ToLower());
						}
						else
						{
							if (!FileHashHelper.GetFileHashFromCache(targetFile, ref fileHashCode, ref fileLen,
																	 ref hashCode, Dns.GetHostName()))
							{
								DebugWriter.WriteLine(
									WriterCategories.Join(WriterCategories.FileSync),
									string.Format("Could not retrieve file hash from cache for: {0}",
												  targetFile), 3);
								// hashCode is dereferenced here, so this relies on the cache
								// lookup setting hashCode even when it returns false.
								if (File.Exists(hashCode.FullFileName))
								{
									FileHashHelper.GenerateFileHash(targetFile, ref fileHashCode, ref fileLen,
																	hashCode, false, 0);

									DebugWriter.WriteLine(
										WriterCategories.Join(WriterCategories.FileSync),
										string.Format("Generated file hash for: {0}", targetFile), 3);
								}
								else
								{
									DebugWriter.WriteLine(
										WriterCategories.Join(WriterCategories.Warning, WriterCategories.FileSync),
										String.Format("File does not exist: {0}", hashCode.FullFileName), 1);
								}
							}
						}

						if (hashCode != null && hashCode.IsFileHashAvailable())
						{
							// now store metadata for processing
							// cannot store full name of the source and the target

							lock (_parallelFileUploader.RemoteFileRealNameLookUpSyncLock)
							{
								// First writer wins: a path already present keeps its earlier
								// entry. Keys are lower-cased, so paths differing only in case
								// share one entry.
								if (
									!_parallelFileUploader.RemoteFileRealNameLookUp.
										ContainsKey(downloadRequest.path.ToLower()))
								{
									_parallelFileUploader.RemoteFileRealNameLookUp.Add(
										downloadRequest.path.ToLower(), hashCode.FullFileName.ToLower());

									DebugWriter.WriteLine(
										WriterCategories.Join(WriterCategories.FileSync),
										string.Format(
											"RemoteFileRealNameLookUp has key (downloadRequest.path): {0}, value (hashCode.FullFileName): {1}",
											downloadRequest.path.ToLower(), hashCode.FullFileName.ToLower()), 3);
								}
							}

							// Done after the real-name entry is added, so that entry keeps the
							// local name while the stored hash object carries the remote path.
							hashCode.FullFileName = downloadRequest.path;

							lock (_parallelFileUploader.RemoteHashCodeSetLookUpSyncLock)
							{
								if (
									!_parallelFileUploader.RemoteHashCodeSetLookUp.
										ContainsKey(downloadRequest.path.ToLower()))
								{
									_parallelFileUploader.RemoteHashCodeSetLookUp.Add(
										downloadRequest.path.ToLower(), hashCode);

									DebugWriter.WriteLine(
										WriterCategories.Join(WriterCategories.FileSync),
										string.Format(
											"RemoteHashCodeSetLookUp has key (downloadRequest.path): {0}, value's file name (hashCode.FullFileName): {1}",
											downloadRequest.path.ToLower(), hashCode.FullFileName.ToLower()), 3);
								}
							}
						}
						else
						{
							DebugWriter.WriteLine(
								WriterCategories.Join(WriterCategories.Warning, WriterCategories.FileSync),
								"HashCode is NULL OR file hash is not available.", 1);
						}
					}

					// Runs independently of the hash branch. If that branch already added a
					// real-name entry for this path, the check below keeps that entry.
					if (_remoteFileSyncProviderState.SetFileAttributesForRemoteFilesAction != null &&
						File.Exists(targetFile))
					{
						var fileInfo = new FileInfo(targetFile);

						lock (_parallelFileUploader.RemoteFileRealNameLookUpSyncLock)
						{
							if (!_parallelFileUploader.RemoteFileRealNameLookUp.ContainsKey(downloadRequest.path.ToLower()))
							{
								_parallelFileUploader.RemoteFileRealNameLookUp.Add(
									downloadRequest.path.ToLower(),
									targetFile.ToLower());

								DebugWriter.WriteLine(
									WriterCategories.Join(WriterCategories.FileSync),
									string.Format(
										"RemoteFileRealNameLookUp has key (downloadRequest.path): {0}, value (targetFile): {1}",
										downloadRequest.path.ToLower(), targetFile.ToLower()), 3);
							}
						}

						lock (_parallelFileUploader.RemoteFileAttributeSetLookUpSyncLock)
						{
							if (!_parallelFileUploader.RemoteFileAttributeSetLookUp.ContainsKey(downloadRequest.path.ToLower()))
							{
								_parallelFileUploader.RemoteFileAttributeSetLookUp.Add(
									downloadRequest.path.ToLower(),
									new SyncedFileAttributes
										{
											CreationTimeUtc = fileInfo.CreationTimeUtc,
											FullFileName = fileInfo.FullName,
											LastAccessTimeUtc = fileInfo.LastAccessTimeUtc,
											LastWriteTimeUtc = fileInfo.LastWriteTimeUtc
										});

								DebugWriter.WriteLine(
									WriterCategories.Join(WriterCategories.FileSync),
									string.Format(
										"RemoteFileAttributeSetLookUp has key (downloadRequest.path): {0}, value's file name (info.FullName): {1}",
										downloadRequest.path.ToLower(), fileInfo.FullName.ToLower()), 3);
							}
						}
					}
				}
				else
				{
					DebugWriter.WriteLine(
						WriterCategories.Join(WriterCategories.Warning, WriterCategories.FileSync),
						string.Format(
							"Could not get return result for file: '{0}'. downloadRequest is NULL OR downloadRequest.Path is EMPTY. This is when file sync looks for remote file locally.",
							dataRetriever.AbsoluteSourceFilePath), 1);
				}
			}
			catch (Exception ex)
			{
				// Any failure during upload or bookkeeping is reported as a skip and rethrown, so
				// the caller can decide whether to retry.
				_remoteFileSyncProviderState.RaiseUploadSkipEvent(targetFile, ex);
				throw;
			}
			finally
			{
				InitiatingServerRemoteFileSyncProviderState.RaiseFileSyncProviderEvent(
					"Uploading Stream", DateTime.UtcNow, false);
			}
		}

		/// <summary>
		/// The _remote file sync provider state.
		/// </summary>
		private InitiatingServerRemoteFileSyncProviderState _remoteFileSyncProviderState;

		/// <summary>
		/// The _parallel file uploader.
		/// </summary>
		private BaseParallelFileUploader _parallelFileUploader;

		/// <summary>
		/// The _basic profile.
		/// </summary>
		private BasicSyncProfile _basicProfile;

		/// <summary>
		/// The _junk file count.
		/// </summary>
		private static int _junkFileCount;
	}
}
