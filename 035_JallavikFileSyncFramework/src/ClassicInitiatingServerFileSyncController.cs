/*
 * Runs one file synchronization session between a local and a remote provider and records what
 * happened during it. Synchronize resets the per-session change lists and statistics, attaches
 * logging, skip and conflict handlers to both providers, picks the orchestrator direction and runs
 * the session. The handlers fill the shared change lists while the session runs. After a
 * successful run, remote skip records are handed to SkippedFilesHandler, per-provider statistics
 * are saved, and the change lists whose logging flags are enabled are saved under the profile's
 * SyncID. Handlers are detached in finally blocks whether the session succeeds or throws.
 */
namespace Jallavik.FileSync.Framework
{
	using Jallavik.FileSync.Common;
	using Jallavik.WindowsServices.Common;
	using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
	using Microsoft.Synchronization;
	using Microsoft.Synchronization.Files;
	using System;
	using System.Collections.Generic;
	using System.IO;

	public class ClassicInitiatingServerFileSyncController : BaseInitiatingServerFileSyncController
	{
		/// <summary>
		/// Subscribers receive exactly one non-null argument: progress events pass (args, null) and
		/// state changes pass (null, args).
		/// </summary>
		public event Action<SyncStagedProgressEventArgs, SyncOrchestratorStateChangedEventArgs> SessionProgressEvent;

		private void RaiseSessionProgressEvent(SyncStagedProgressEventArgs e1, SyncOrchestratorStateChangedEventArgs e2)
		{
			if (SessionProgressEvent != null)
			{
				// Subscriber exceptions are written to the console and swallowed, so a failing
				// listener cannot abort the running sync session.
				try
				{
					SessionProgressEvent(e1, e2);
				}
				catch (Exception ex)
				{
					ConsoleWriter.WriteLine(ex);
				}
			}
		}

		/// <summary>
		/// Use sourceProvider as the Source and destinationProvider as the Destination for setting SyncDirection
		/// </summary>
		public SyncOperationStatistics Synchronize(
			KnowledgeSyncProvider sourceProvider,
			KnowledgeSyncProvider destinationProvider,
			ISyncProfile syncParams,
			SyncDirection syncDir,
			FolderToSync folderToSync,
			string localFolderPath,
			string remoteFolderPath)
		{
			// These are explicit casts, so providers of any other type throw InvalidCastException
			// here, before any list or handler is set up; null providers pass through as null.
			ClassicInitiatingServerLocalFileSyncProvider localProvider = (ClassicInitiatingServerLocalFileSyncProvider)sourceProvider;
			ClassicInitiatingServerRemoteFileSyncProvider remoteProvider = (ClassicInitiatingServerRemoteFileSyncProvider)destinationProvider;

			// Each call gets fresh lists, each stamped with the current UTC time, so entries from
			// an earlier call are not saved again with this one.
			_applyingChangeList = new FileSyncStatusInfoList(OperationType.Applying, DateTime.UtcNow);
			_skippedChangeList = new FileSyncStatusInfoList(OperationType.Skipped, DateTime.UtcNow);
			_appliedChangeList = new FileSyncStatusInfoList(OperationType.Applied, DateTime.UtcNow);
			_detectedChangeList = new FileSyncStatusInfoList(OperationType.Detected, DateTime.UtcNow);
			_detectingChangeList = new FileSyncStatusInfoList(OperationType.Detecting, DateTime.UtcNow);

			// Subscriptions depend on the ProviderLoggingEvent flags. The same flags are read
			// again on removal, so they must not change during a call or a handler may stay
			// attached.
			CreateProviderEventHandlers(localProvider, remoteProvider);

			// Setting these at the beginning of the sync for error conditions (e.g., remote Jallavik version is low)
			localProvider.Configuration.ConflictResolutionPolicy = ConflictResolutionPolicy.ApplicationDefined;
			// Under the ApplicationDefined policy, conflicts are raised through ItemConflicting,
			// so OnItemConflicting picks the winner for whichever provider acts as destination.
			localProvider.DestinationCallbacks.ItemConflicting += OnItemConflicting;

			// For remote provider
			remoteProvider.Configuration.ConflictResolutionPolicy = ConflictResolutionPolicy.ApplicationDefined;
			remoteProvider.DestinationCallbacks.ItemConflicting += OnItemConflicting;

			// The lists are cleared rather than replaced, so the objects returned by
			// LocalSessionStatistics and RemoteSessionStatistics stay the same instances and hold
			// only the latest call's data.
			_localSessionStatistics.Clear();
			_remoteSessionStatistics.Clear();

			try
			{

				// OnItemConflicting and the save steps below read _profile, so it is assigned
				// before the orchestrator runs. syncParams must not be null, because the next log
				// line reads its SyncDirection.
				_profile = syncParams;

				SyncOperationStatistics syncStats = null;

				DebugWriter.WriteLine("filesync", string.Format("Sync direction is {0}, {1}.", syncDir, _profile.SyncDirection));

				try
				{

					SyncOrchestrator syncAgent = new SyncOrchestrator();

					syncAgent.LocalProvider = sourceProvider as SyncProvider;
					syncAgent.RemoteProvider = destinationProvider as SyncProvider;

					// Direction is chosen in this order. syncDir Source gives UploadAndDownload;
					// otherwise a Publish profile gives Upload; then syncDir Destination overrides
					// either to Download. For example, Destination with a Publish profile first
					// becomes Upload, then ends as Download. Any other combination leaves the
					// orchestrator's default direction.
					if (syncDir == SyncDirection.Source || (_profile != null && _profile.SyncDirection == SyncDirection.Publish))
					{
						if (syncDir == SyncDirection.Source)
						{
							syncAgent.Direction = SyncDirectionOrder.UploadAndDownload;
						}
						else
						{
							syncAgent.Direction = SyncDirectionOrder.Upload;
						}
					}

					if (syncDir == SyncDirection.Destination)
					{

						// This is used for RemoteDownload
						syncAgent.Direction = SyncDirectionOrder.Download;
					}

					DebugWriter.WriteLine("filesync", "Going to syncAgent.Synchronize()");

					try
					{
						// Orchestrator handlers live only for this run and are removed in the
						// inner finally even if Synchronize throws.
						syncAgent.SessionProgress += syncAgent_SessionProgress;
						syncAgent.StateChanged += syncAgent_StateChanged;

						syncStats = syncAgent.Synchronize();

						// This runs only after Synchronize returns. _remoteSkippedChangeList is
						// passed by ref, so the helper can assign a different list to that field.
						SkippedFilesHandler.ConvertRemoteSkippedChangesIntoLocal(
							remoteProvider.InstanceState,
							syncParams, folderToSync,
							ref _remoteSkippedChangeList,
							_skippedChangeList, localFolderPath, remoteFolderPath);

						// Both providers' per-session statistics are added to the accumulated
						// lists, and a summary status line is saved for each.
						UpdateSessionStatistics(localProvider, remoteProvider);
					}
					finally
					{
						syncAgent.SessionProgress -= syncAgent_SessionProgress;
						syncAgent.StateChanged -= syncAgent_StateChanged;
					}

					DebugWriter.WriteLine("filesync", "Completed syncAgent.Synchronize()");

				}
				catch (Exception ex)
				{
					// The failure is logged to the console and through the Log Policy, then
					// rethrown with its original stack, so none of the save steps below run.
					ConsoleWriter.WriteLine(ex);
					ExceptionPolicy.HandleException(ex, "Log Policy");
					throw;
				}

				// When the Applied flag is on, an upload summary and a download summary are added
				// even if every count is zero, so this list is saved on each successful run.
				if (SyncEnumeration.ProviderLoggingEvent.Applied)
				{
					_appliedChangeList.Add(new FileSyncStatusInfo { ChangeData = "Upload Changes Applied = " + syncStats.UploadChangesApplied + " Upload Changes Failed = " + syncStats.UploadChangesFailed, ChangeType = " Total upload changes = " + syncStats.UploadChangesTotal, EWSServerName = ServiceConfiguration.GetHostName() });
					_appliedChangeList.Add(new FileSyncStatusInfo { ChangeData = "Download Changes Applied = " + syncStats.DownloadChangesApplied + " Download Changes Failed = " + syncStats.DownloadChangesFailed, ChangeType = " Total download changes = " + syncStats.DownloadChangesTotal, EWSServerName = ServiceConfiguration.GetHostName() });
					_appliedChangeList.Save(_profile.SyncID);

					DebugWriter.WriteLine("filesync", string.Format("Saved SyncID={0} for _appliedChangeList.", _profile.SyncID));
				}

				// Unlike the other lists, the skipped list is checked for null, as is the profile,
				// before saving; it is saved only when it holds at least one entry.
				if (SyncEnumeration.ProviderLoggingEvent.Skipped && _skippedChangeList != null && _skippedChangeList.Count > 0 && _profile != null)
				{
					_skippedChangeList.Save(_profile.SyncID);
					DebugWriter.WriteLine("filesync", string.Format("Saved SyncID={0} for _skippedChangeList.", _profile.SyncID));
				}

				// The applying, detected and detecting lists are saved only when their flag is on
				// and they contain entries.
				if (SyncEnumeration.ProviderLoggingEvent.Applying && _applyingChangeList.Count > 0)
				{
					_applyingChangeList.Save(_profile.SyncID);

					DebugWriter.WriteLine("filesync", string.Format("Saved SyncID={0} for _applyingChangeList.", _profile.SyncID));
				}

				if (SyncEnumeration.ProviderLoggingEvent.Detected && _detectedChangeList.Count > 0)
				{
					_detectedChangeList.Save(_profile.SyncID);
					DebugWriter.WriteLine("filesync", string.Format("Saved SyncID={0} for _detectedChangeList.", _profile.SyncID));
				}

				if (SyncEnumeration.ProviderLoggingEvent.Detecting && _detectingChangeList.Count > 0)
				{
					_detectingChangeList.Save(_profile.SyncID);
					DebugWriter.WriteLine("filesync", string.Format("Saved SyncID={0} for _detectingChangeList.", _profile.SyncID));
				}

				if (syncStats != null)
				{
					DebugWriter.WriteLine("remfilesync", string.Format("The statistics are: {0}.", StateExtractor.GetPropertyValues(syncStats)));
				}
				else
				{
					DebugWriter.WriteLine("remfilesync", "The statistics object is NULL.");
				}

				return syncStats;
			}
			finally
			{
				// This runs on success or failure, so handlers do not pile up on providers that a
				// later call reuses.
				RemoveProviderEventHandlers(localProvider, remoteProvider);

				// These null checks matter because the casts above yield null when null providers
				// are passed in.
				if (localProvider != null && localProvider.DestinationCallbacks != null)
				{
					localProvider.DestinationCallbacks.ItemConflicting -= OnItemConflicting;
				}

				if (remoteProvider != null && remoteProvider.DestinationCallbacks != null)
				{
					remoteProvider.DestinationCallbacks.ItemConflicting -= OnItemConflicting;
				}
			}
		}

		/// <summary>
		/// Each provider is handled on its own; a null or empty statistics list skips both the
		/// accumulation and the status save for that provider.
		/// </summary>
		private void UpdateSessionStatistics(
			ClassicInitiatingServerLocalFileSyncProvider localProvider,
			ClassicInitiatingServerRemoteFileSyncProvider remoteProvider)
		{
			string statusMessage = null;

			if (localProvider.SessionStatistics != null && localProvider.SessionStatistics.Count > 0)
			{
				_localSessionStatistics.AddRange(localProvider.SessionStatistics);

				statusMessage = CreateStatisticsMessage(localProvider.SessionStatistics);
				if (!string.IsNullOrEmpty(statusMessage))
				{
					// The summary is stored as an Info status against the profile's current
					// request state.
					SyncStatusInfoList.SaveSyncInformation(
						_profile,
						SyncStatusCode.LocalSessionStatistics,
						_profile.RequestState.StatusInfo,
						StatusType.Info,
						statusMessage);
				}
			}

			if (remoteProvider.SessionStatistics != null && remoteProvider.SessionStatistics.Count > 0)
			{
				_remoteSessionStatistics.AddRange(remoteProvider.SessionStatistics);

				statusMessage = CreateStatisticsMessage(remoteProvider.SessionStatistics);
				if (!string.IsNullOrEmpty(statusMessage))
				{
					SyncStatusInfoList.SaveSyncInformation(
						_profile,
						SyncStatusCode.RemoteSessionStatistics,
						_profile.RequestState.StatusInfo,
						StatusType.Info,
						statusMessage);
				}
			}
		}

		/// <summary>
		/// This sums applied and failed counts over all sessions. Example: sessions with (applied
		/// 3, failed 1) and (applied 5, failed 0) give "Total Changes Applied: 8, Total Changes
		/// Failed: 1". An empty list gives zero for both totals.
		/// </summary>
		private static string CreateStatisticsMessage(List<SyncSessionStatistics> statisticsList)
		{
			uint changesApplied = 0;
			uint changesFailed = 0;

			foreach (SyncSessionStatistics stats in statisticsList)
			{
				changesApplied += stats.ChangesApplied;
				changesFailed += stats.ChangesFailed;
			}

			return string.Format("Total Changes Applied: {0}, Total Changes Failed: {1}", changesApplied, changesFailed);
		}

		/// <summary>
		/// Logs the orchestrator's state transition and forwards it to SessionProgressEvent with a
		/// null progress argument.
		/// </summary>
		private void syncAgent_StateChanged(object sender, SyncOrchestratorStateChangedEventArgs e)
		{
			DebugWriter.WriteLine("filesync", string.Format("Old State: {0}, New State: {1}", e.OldState, e.NewState));

			RaiseSessionProgressEvent(null, e);

		}

		private void syncAgent_SessionProgress(object sender, SyncStagedProgressEventArgs e)
		{
			DebugWriter.WriteLine(
				"filesync",
				$"[Provider={e.ReportingProvider}, Stage={e.Stage}, Completed={e.CompletedWork}, Total={e.TotalWork}], ",
				4);

			// The counters are set, not incremented, so they show the latest completed and total
			// work from whichever provider reported last; for example, Completed=40 and Total=100
			// leave 40 and 100.
			JallavikWinServicePerfCounters.Default.SetInitiatingServerLocalFileSyncCompletedWork(e.CompletedWork);
			JallavikWinServicePerfCounters.Default.SetInitiatingServerLocalFileSyncTotalWork(e.TotalWork);

			RaiseSessionProgressEvent(e, null);
		}

		/// <summary>
		/// Each local-provider logging handler is attached only when its ProviderLoggingEvent flag
		/// is on; the remote upload-skip handler is attached unconditionally.
		/// </summary>
		private void CreateProviderEventHandlers(
			ClassicInitiatingServerLocalFileSyncProvider localProvider,
			ClassicInitiatingServerRemoteFileSyncProvider remoteProvider)
		{
			if (SyncEnumeration.ProviderLoggingEvent.Applied)
			{
				localProvider.Provider.AppliedChange += OnLocalAppliedChange;
			}

			if (SyncEnumeration.ProviderLoggingEvent.Applying)
			{
				localProvider.Provider.ApplyingChange += OnLocalApplyingChange;
			}

			if (SyncEnumeration.ProviderLoggingEvent.Detected)
			{
				localProvider.Provider.DetectedChanges += OnLocalDetectedChanges;
			}

			if (SyncEnumeration.ProviderLoggingEvent.Detecting)
			{
				localProvider.Provider.DetectingChanges += OnLocalDetectingChanges;
			}

			if (SyncEnumeration.ProviderLoggingEvent.Skipped)
			{
				localProvider.Provider.SkippedChange += OnLocalSkippedChange;
			}

			remoteProvider.InstanceState.UploadSkipEvent += FileSyncRemoteProvider_UploadSkipEvent;
		}

		private void RemoveProviderEventHandlers(
			ClassicInitiatingServerLocalFileSyncProvider localProvider,
			ClassicInitiatingServerRemoteFileSyncProvider remoteProvider)
		{
			// This mirrors CreateProviderEventHandlers flag by flag. The remote unsubscription
			// sits inside this check, so it is skipped whenever the local provider or its inner
			// Provider is null.
			if (localProvider != null && localProvider.Provider != null)
			{
				if (SyncEnumeration.ProviderLoggingEvent.Applied)
				{
					localProvider.Provider.AppliedChange -= OnLocalAppliedChange;
				}

				if (SyncEnumeration.ProviderLoggingEvent.Applying)
				{
					localProvider.Provider.ApplyingChange -= OnLocalApplyingChange;
				}

				if (SyncEnumeration.ProviderLoggingEvent.Detected)
				{
					localProvider.Provider.DetectedChanges -= OnLocalDetectedChanges;
				}

				if (SyncEnumeration.ProviderLoggingEvent.Detecting)
				{
					localProvider.Provider.DetectingChanges -= OnLocalDetectingChanges;
				}

				if (SyncEnumeration.ProviderLoggingEvent.Skipped)
				{
					localProvider.Provider.SkippedChange -= OnLocalSkippedChange;
				}

				remoteProvider.InstanceState.UploadSkipEvent -= FileSyncRemoteProvider_UploadSkipEvent;
			}
		}

		/// <summary>
		/// Counts each directory the local provider reports while scanning and adds an entry with
		/// its path and this host's name.
		/// </summary>
		private void OnLocalDetectingChanges(object sender, DetectingChangesEventArgs e)
		{
			JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncDetectingChangeCounter();

			try
			{
				string dir = ((FileSyncProvider)sender).RootDirectoryPath;

				FileSyncStatusInfo detectingChangeInfo = new FileSyncStatusInfo
				{
					ChangeData = "Detecting path=" + e.DirectoryPath,
					EWSServerName = ServiceConfiguration.GetHostName()
				};

				_detectingChangeList.Add(detectingChangeInfo);
			}
			catch (Exception ex)
			{
				// Failures are logged through the Log Policy and rethrown to the code that raised
				// the event.
				ExceptionPolicy.HandleException(ex, "Log Policy");
				throw;
			}
		}

		private void OnLocalDetectedChanges(object sender, DetectedChangesEventArgs e)
		{
			JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncDetectedChangeCounter();

			try
			{
				string dir = ((FileSyncProvider)sender).RootDirectoryPath;

				// ChangeType carries the combined count; for example, 4 directories and 20 files
				// give " Total scanned = 24".
				FileSyncStatusInfo detectingChangeInfo = new FileSyncStatusInfo
				{
					ChangeData = "Total directories scanned for path " + dir + " " + e.TotalDirectoriesFound + "Total files scanned " + e.TotalFilesFound,
					ChangeType = " Total scanned = " + (e.TotalDirectoriesFound + e.TotalFilesFound),
					EWSServerName = ServiceConfiguration.GetHostName()
				};

				_detectingChangeList.Add(detectingChangeInfo);
			}
			catch (Exception ex)
			{
				ExceptionPolicy.HandleException(ex, "Log Policy");
				throw;
			}
		}

		private void OnLocalApplyingChange(object sender, ApplyingChangeEventArgs e)
		{
			JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncApplyingChangeCounter();

			string syncPath = string.Empty;

			// Builds "path:Kind" text. Create uses the new relative path, Delete and Overwrite use
			// the current one, and Rename uses both, as in "a.txt as b.txt:Rename". Any other
			// change type leaves the empty string.
			switch (e.ChangeType)
			{
				case ChangeType.Create:
					syncPath = string.Format("{0}:{1}", e.NewFileData.RelativePath, "New");
					break;
				case ChangeType.Delete:
					syncPath = string.Format("{0}:{1}", e.CurrentFileData.RelativePath, "Delete");
					break;
				case ChangeType.Overwrite:
					syncPath = string.Format("{0}:{1}", e.CurrentFileData.RelativePath, "Overwrite");
					break;
				case ChangeType.Rename:
					syncPath = string.Format("{0}:{1}", (e.CurrentFileData.RelativePath + " as " + e.NewFileData.RelativePath), "Rename");
					break;
				default:
					break;
			}

			FileSyncStatusInfo changeInfo = new FileSyncStatusInfo
			{
				ChangeData = syncPath,
				EWSServerName = ServiceConfiguration.GetHostName()
			};

			_detectingChangeList.Add(changeInfo);
		}

		private void OnLocalAppliedChange(object sender, AppliedChangeEventArgs args)
		{
			JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncAppliedChangeCounter();

			string dir = ((FileSyncProvider)sender).RootDirectoryPath;

			// Only Create, Overwrite and Rename reach the permission step, using the root
			// directory joined with the new relative path. A directory there gets its security
			// copied; anything else has its permissions changed; Delete and other types skip this
			// step.
			switch (args.ChangeType)
			{
				case ChangeType.Create:
				case ChangeType.Overwrite:
				case ChangeType.Rename:

					string path = Path.Combine(dir, args.NewFilePath);
					if (System.IO.Directory.Exists(path))
					{
						// copy directory permissions to files
						FileSyncUtils.CopyDirectorySecurity(path, dir);
					}
					else
					{
						// change file path permissions
						FileSyncUtils.ChangePermissions(path, dir);
					}
					break;

				default:
					break;
			}

			FileSyncStatusInfo syncInfo = null;

			// The recorded path prefers the new relative path and falls back to the old one; if
			// both are null, no entry is added.
			if (args.NewFilePath != null)
			{
				syncInfo = new FileSyncStatusInfo
				{
					ChangeData = Path.Combine(dir, args.NewFilePath),
					ChangeType = args.ChangeType.ToString(),
					EWSServerName = ServiceConfiguration.GetHostName()
				};
			}
			else if (args.OldFilePath != null)
			{
				syncInfo = new FileSyncStatusInfo
				{
					ChangeData = Path.Combine(dir, args.OldFilePath),
					ChangeType = args.ChangeType.ToString(),
					EWSServerName = ServiceConfiguration.GetHostName()
				};
			}

			if (syncInfo != null)
			{
				_applyingChangeList.Add(syncInfo);
			}
		}

		private void OnLocalSkippedChange(object sender, SkippedChangeEventArgs args)
		{
			JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncSkippedChangeCounter();

			// The raw warning carries type, both paths and the skip reason, while the stored entry
			// keeps the exception and the reason translated by TranslateClassic.
			string warningMessage = string.Format(
				"OnLocalSkippedChange: [{0}, {1}, {2}, {3}]",
				args.ChangeType,
				args.CurrentFilePath.GetString(),
				args.NewFilePath.GetString(),
				args.SkipReason);

			DebugWriter.WriteUnformattedLine(WriterCategories.Join("warning", "filesync"), warningMessage, 1);

			FileSyncStatusInfo syncInfo = new FileSyncStatusInfo
			{
				EWSServerName = ServiceConfiguration.GetHostName(),
				ChangeData = "Skipped file change " + args.NewFilePath + " because " + args.SkipReason.ToString(),
				ChangeType = args.ChangeType.ToString(),
				CurrentFilePath = args.CurrentFilePath,
				Exception = args.Exception,
				NewFilePath = args.NewFilePath,
				SkipReason = FileSyncTranslator.TranslateClassic(args.SkipReason)
			};

			FileSyncStatusInfoHelper.FixPathsForSyncRetry(syncInfo);

			_skippedChangeList.Add(syncInfo);

			// The exception is written to the console only when the skip carried one; the warning
			// line above is logged in every case.
			if (args.Exception != null)
			{
				ConsoleWriter.WriteLine(new InternalFileSyncException($"{warningMessage}. {args.Exception.ToString()}"));
			}
		}

		/// <summary>
		/// Handles skips reported by the remote provider's instance state. They go into the same
		/// skipped list as local skips, recorded as Overwrite changes with reason UnreadableFile
		/// and no new path.
		/// </summary>
		private void FileSyncRemoteProvider_UploadSkipEvent(string targetFile, Exception skipException)
		{
			string warningMessage = string.Format("UploadSkipEvent: [{0}]", targetFile.GetString());

			DebugWriter.WriteUnformattedLine(WriterCategories.Join("warning", "filesync"), warningMessage, 1);

			FileSyncStatusInfo syncInfo = new FileSyncStatusInfo
			{
				EWSServerName = ServiceConfiguration.GetHostName(),
				ChangeData = "Skipped file change for " + targetFile + " because " + SkipReason.UnreadableFile,
				ChangeType = ChangeType.Overwrite.ToString(),
				CurrentFilePath = targetFile,
				Exception = skipException,
				NewFilePath = null,
				SkipReason = FileSyncTranslator.TranslateClassic(SkipReason.UnreadableFile)
			};

			FileSyncStatusInfoHelper.FixPathsForSyncRetry(syncInfo);

			_skippedChangeList.Add(syncInfo);

			if (skipException != null)
			{
				ConsoleWriter.WriteLine(new InternalFileSyncException($"{warningMessage}. {skipException.ToString()}"));
			}
		}

		private void OnItemConflicting(object sender, ItemConflictingEventArgs args)
		{
			// This reads _profile, which Synchronize assigns before the orchestrator starts, so it
			// relies on running inside a Synchronize call.
			JallavikWinServicePerfCounters.Default.IncrementInitiatingServerFileSyncItemConflictCounter();

			DebugWriter.WriteUnformattedLine("filesync", ItemChangeFormatter.ClassicFormat("OnItemConflicting()", args));

			// upload direction
			if (_profile.ConflictResolutionPolicy == ConflictResolution.ServerWins)
			{
				// Both providers route conflicts here. ServerWins keeps the version of the
				// provider acting as destination in this session, and any other policy lets the
				// source's version win.
				args.SetResolutionAction(ConflictResolutionAction.DestinationWins);
			}
			else
			{
				args.SetResolutionAction(ConflictResolutionAction.SourceWins);
			}

			DebugWriter.WriteLine("filesync", string.Format("Will use conflict resolution policy: {0}", _profile.ConflictResolutionPolicy));
		}

		/// <summary>
		/// Returns the live list, which gathers statistics within one call and is cleared at the
		/// start of the next Synchronize.
		/// </summary>
		public List<SyncSessionStatistics> LocalSessionStatistics
		{
			get { return _localSessionStatistics; }
		}

		public List<SyncSessionStatistics> RemoteSessionStatistics
		{
			get { return _remoteSessionStatistics; }
		}

		/// <summary>
		/// These are created once per instance and reused across calls; Synchronize clears them
		/// instead of replacing them.
		/// </summary>
		List<SyncSessionStatistics> _localSessionStatistics = new List<SyncSessionStatistics>();
		List<SyncSessionStatistics> _remoteSessionStatistics = new List<SyncSessionStatistics>();
	}
}
