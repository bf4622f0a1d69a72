/*
 * Wraps a Sync Framework FileSyncProvider rooted at a local directory and exposes it as a
 * KnowledgeSyncProvider, forwarding session, batch and knowledge calls to the inner provider while
 * raising start and finish events, writing trace marks and logging exceptions. As a source,
 * GetChangeBatch wraps the inner change data retriever in a ClassicCachedChangeDataRetriever built
 * from the root path and a copy of the basic profile. As a destination, ProcessChangeBatch copies
 * the remote hash, attribute, folder and stream delegates from instance state onto that retriever
 * and its cached items, attaches logging handlers for the duration of the call, then lets the
 * inner provider apply the batch. DetectChangesTask deletes the metadata file before running
 * change detection, and the full-enumeration members throw NotImplementedException.
 */
using Jallavik.FileSync.Common;
using System;
using System.Collections.Generic;
using System.Text;
using Microsoft.Synchronization.Files;
using Microsoft.Synchronization;
using System.IO;

#pragma warning disable 612, 618
namespace Jallavik.FileSync.Framework
{
	public class ClassicPeerServerLocalFileSyncProvider : KnowledgeSyncProvider, IDisposable
	{
		// State for this provider instance that needs to be maintained across boundaries.
		private PeerServerLocalFileSyncProviderState _instanceState = new PeerServerLocalFileSyncProviderState();
		/// <summary>
		/// Only read and written through the ChangeDataRetriever property; GetChangeBatch hands its
		/// retriever back through the out parameter instead of storing it here.
		/// </summary>
		private ClassicCachedChangeDataRetriever myChangeDataRetriever;
		
		// Sync Framework provider instance that does all the work.
		private FileSyncProvider _internalProvider;
		/// <summary>
		/// These three fields are only reached through their properties; ProcessChangeBatch uses
		/// its own parameters and never stores them here.
		/// </summary>
		private ConflictResolutionPolicy myResolutionPolicy;
		private SyncCallbacks mySyncCallbacks;
		private SyncSessionStatistics mySessionStatistics;
		/// <summary>
		/// Set by BeginSession and read by the two-argument EndSession, which ends the inner
		/// session with this stored context rather than the one passed in.
		/// </summary>
		private Microsoft.Synchronization.SyncSessionContext sessionContext;

		/// <summary>
		/// Opens a stream for a given file data retriever; excluded from serialization.
		/// SetDelegates copies it onto every cached item, so it must be assigned before
		/// ProcessChangeBatch runs or the items receive null.
		/// </summary>
		[NonSerialized]
		public Func<BaseFileDataRetriever, Stream> GetRemoteFileStream;

		/// <summary>
		/// This constructor leaves BasicProfile unset, so GetChangeBatch and SetDelegates later
		/// work with whatever default the state object holds for it.
		/// </summary>
		public ClassicPeerServerLocalFileSyncProvider(Guid replicaId, string rootDirectoryPath, bool previewMode = false)
		{
			_instanceState.RootDirectoryPath = rootDirectoryPath;
			// The inner provider keeps its default scope filter, options and metadata location;
			// only the replica id and root path are given.
			this._internalProvider = new FileSyncProvider(replicaId, rootDirectoryPath);
			this._internalProvider.PreviewMode = previewMode;
			DebugWriter.WriteLine("remfilesync", string.Format("Created _internalProvider with replicaId={0}, rootDirectoryPath={1}", replicaId, rootDirectoryPath));
		}

		/// <summary>
		/// Builds the inner provider with an explicit filter, options, metadata file location, temp
		/// folder and conflict-loser folder; the profile is kept in instance state for the
		/// retrievers built later.
		/// </summary>
		public ClassicPeerServerLocalFileSyncProvider(Guid replicaId, string rootDirectoryPath, FileSyncScopeFilter scopeFilter,
			FileSyncOptions fileSyncOptions, string metaDataDirectoryPath, string metaDataFileName, string tempDirectoryPath,
			string pathToSaveConflictLoserFiles, ISyncProfile _basicProfile, bool previewMode = false)
		{
			_instanceState.BasicProfile = _basicProfile;
			_instanceState.RootDirectoryPath = rootDirectoryPath;
			DebugWriter.WriteLine("filesync", "*****************************************************************************");
			// GetString is applied to each value so the trace line can be formatted even when an
			// argument is null.
			DebugWriter.WriteLine("filesync", string.Format("Creating FileSyncProvider with parameters: replicaId={0}, rootDirectoryPath={1}, scopeFilter={2}, fileSyncOptions={3}, metaDataDirectoryPath={4}, metaDataFileName={5}, tempDirectoryPath={6}, pathToSaveConflictLoserFiles={7}", replicaId.GetString(), rootDirectoryPath.GetString(), scopeFilter.GetString(), fileSyncOptions.GetString(), metaDataDirectoryPath.GetString(), metaDataFileName.GetString(), tempDirectoryPath.GetString(), pathToSaveConflictLoserFiles.GetString()));
			DebugWriter.WriteLine("filesync", "*****************************************************************************");
			this._internalProvider = new FileSyncProvider(replicaId, rootDirectoryPath, scopeFilter,
				fileSyncOptions, metaDataDirectoryPath, metaDataFileName, tempDirectoryPath, pathToSaveConflictLoserFiles);
			this._internalProvider.PreviewMode = previewMode;
			DebugWriter.WriteLine("remfilesync", "Completed");
		}

		/// <summary>
		/// Runs detection on a worker thread at highest priority and blocks until it finishes, so
		/// callers see a completed scan when this returns.
		/// </summary>
		public void RunDetectChangesTask()
		{
			WorkParallelizer.ExecuteWithWait(this.DetectChangesTask, System.Threading.ThreadPriority.Highest);
		}
		
		/// <summary>
		/// Deletes the metadata file, then scans the root directory; each stage is traced, and the
		/// status flag and event are reset in finally even when detection throws.
		/// </summary>
		public void DetectChangesTask()
		{
			DebugWriter.MarkMethodEntry("filesync");
			try
			{
				// The single metadata file is the inner provider's metadata directory combined
				// with its file name, for example a directory "C:\meta" and name "a.metadata" give
				// "C:\meta\a.metadata".
				var pathsToClean = new List<string> { Path.Combine(this._internalProvider.MetadataDirectoryPath, this._internalProvider.MetadataFileName) };
				KnowledgeFileCleaner.CleanMetadataFiles(pathsToClean);
				DebugWriter.WriteLine("filesync", "Completed CleanMetadataFiles()");

				try
				{
					// Flag and event are raised before DetectChanges and cleared in the inner
					// finally, so a failed scan never leaves the status stuck as detecting.
					ServiceSyncStatus.RemoteClientDetectingChanges = true;
					JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncDetectingChangeCounter();
					PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, true);
					this._internalProvider.DetectChanges();
					DebugWriter.WriteLine("filesync", "Completed DetectChanges()");
				}
				finally
				{
					ServiceSyncStatus.RemoteClientDetectingChanges = false;
					PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Detecting Changes", DateTime.UtcNow, false);
				}
			}
			finally
			{
				DebugWriter.MarkMethodCompletion("filesync");
			}
		}

		/// <summary>
		/// Id formats come straight from the inner provider, so both sides of a session agree on
		/// the item id layout it uses.
		/// </summary>
		public override SyncIdFormatGroup IdFormats
		{
			get { return _internalProvider.IdFormats; }
		}

		public override void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext)
		{
			PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Starting Session", DateTime.UtcNow, true);
			DebugWriter.MarkMethodEntry("remfilesync");
			try
			{
				// Session is stored only after the inner BeginSession succeeds; if it throws,
				// Session keeps its previous value.
				this._internalProvider.BeginSession(position, syncSessionContext);

				Session = syncSessionContext;
			}
			finally
			{
				DebugWriter.MarkMethodCompletion("remfilesync");
				PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Starting Session", DateTime.UtcNow, false);
			}
		}

		public override void EndSession(SyncSessionContext syncSessionContext)
		{
			PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, true);
			DebugWriter.MarkMethodEntry("remfilesync");
			try
			{
				if (syncSessionContext != null && syncSessionContext.SyncSessionStatus != null)
					ConsoleWriter.WriteLine(syncSessionContext.SyncSessionStatus);
				// ChangeApplierInfo is copied element by element into a fresh array held by
				// instance state, so it stays available after the session ends.
				_instanceState.ChangeApplierInfo = new byte[syncSessionContext.ChangeApplierInfo.Length];
				for (int i = 0; i < syncSessionContext.ChangeApplierInfo.Length; i++)
					_instanceState.ChangeApplierInfo[i] = syncSessionContext.ChangeApplierInfo[i];

				// The inner provider is null after Dispose, so the inner EndSession is skipped in
				// that case.
				if (this._internalProvider != null)
					this._internalProvider.EndSession(syncSessionContext);
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine(ex, syncSessionContext);
				// The exception goes through the "Log Policy" handler and is then rethrown
				// unchanged, so callers still see the original failure.
				Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");
				throw;
			}
			finally
			{
				DebugWriter.MarkMethodCompletion("remfilesync");
				PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, false);
			}
		}

		/// <summary>
		/// Unlike the override, this overload does not copy ChangeApplierInfo; it ends the inner
		/// session only when isDownload is true, and does so with the context saved by
		/// BeginSession.
		/// </summary>
		public void EndSession(SyncSessionContext syncSessionContext, bool isDownload)
		{
			PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, true);
			DebugWriter.MarkMethodEntry("remfilesync");
			try
			{
				if (syncSessionContext != null && syncSessionContext.SyncSessionStatus != null)
					ConsoleWriter.WriteLine(syncSessionContext.SyncSessionStatus);
				if (isDownload)
					this._internalProvider.EndSession(this.Session);
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine(ex, syncSessionContext, isDownload);
				Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");
				throw;
			}
			finally
			{
				DebugWriter.MarkMethodCompletion("remfilesync");
				PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Ending Session", DateTime.UtcNow, false);
			}
		}

		/// <summary>
		/// As the source side, the inner provider enumerates changes the destination knowledge
		/// lacks, and the returned retriever is wrapped so file data is served through the cached
		/// retriever.
		/// </summary>
		public override ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever)
		{
			DebugWriter.MarkMethodEntry("remfilesync");
			PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Change Batch", DateTime.UtcNow, true);
			try
			{
				object clientRetriever;
				ChangeBatch changeBatch = this._internalProvider.GetChangeBatch(batchSize, destinationKnowledge, out clientRetriever);
				// The as cast yields null when the inner retriever is not an IChangeDataRetriever;
				// the profile is passed as a copy so the retriever does not share the state
				// object's instance.
				changeDataRetriever = new ClassicCachedChangeDataRetriever(clientRetriever as IChangeDataRetriever, changeBatch, _instanceState.RootDirectoryPath, SyncProfileHelper.GetBasicSyncProfileCopy(_instanceState.BasicProfile));
				return changeBatch;
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine(ex, batchSize, destinationKnowledge);
				Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");
				throw;
			}
			finally
			{
				DebugWriter.MarkMethodCompletion("remfilesync");
				PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Change Batch", DateTime.UtcNow, false);
			}
		}

		/// <summary>
		/// Full enumeration is not supported here; the exception is logged, passed to the log
		/// policy and thrown.
		/// </summary>
		public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(uint batchSize, SyncId lowerEnumerationBound, SyncKnowledge knowledgeForDataRetrieval, out object changeDataRetriever)
		{
			var ex = new NotImplementedException();
			ConsoleWriter.WriteLine(ex, batchSize, lowerEnumerationBound, knowledgeForDataRetrieval);
			Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");
			throw ex;
		}

		/// <summary>
		/// Batch size and knowledge come from the inner provider; failures are written to the
		/// console and rethrown without going through the log policy.
		/// </summary>
		public override void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
		{
			DebugWriter.MarkMethodEntry("remfilesync");
			PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Sync Batch Params", DateTime.UtcNow, true);
			try
			{
				this._internalProvider.GetSyncBatchParameters(out batchSize, out knowledge);
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine(ex);
				throw;
			}
			finally
			{
				DebugWriter.MarkMethodCompletion("remfilesync");
				PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Getting Sync Batch Params", DateTime.UtcNow, false);
			}
		}

		/// <summary>
		/// As the destination side, the inner provider applies the batch; the handlers and
		/// delegates below are attached first so logging and remote file access are in place while
		/// changes are applied.
		/// </summary>
		public override void ProcessChangeBatch(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges
			, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
		{
			DebugWriter.MarkMethodEntry("remfilesync");
			PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Processing Change Batch", DateTime.UtcNow, true);
			try
			{
				// Null when the caller passes a retriever of another type; SetDelegates then does
				// nothing and the retriever is still passed unchanged to the inner provider.
				ClassicCachedChangeDataRetriever cachedRetriever = changeDataRetriever as ClassicCachedChangeDataRetriever;

				// IMPORTANT: Need to register to these handlers
				this._internalProvider.AppliedChange += (new EventHandler<AppliedChangeEventArgs>(_internalProvider_AppliedChange));
				this._internalProvider.ApplyingChange += (new EventHandler<ApplyingChangeEventArgs>(_internalProvider_ApplyingChange));
				this._internalProvider.CopyingFile += (new EventHandler<CopyingFileEventArgs>(_internalProvider_CopyingFile));
				this._internalProvider.DetectedChanges += (new EventHandler<DetectedChangesEventArgs>(_internalProvider_DetectedChanges));
				this._internalProvider.DetectingChanges += (new EventHandler<DetectingChangesEventArgs>(_internalProvider_DetectingChanges));
				this._internalProvider.SkippedChange += (new EventHandler<SkippedChangeEventArgs>(_internalProvider_SkippedChange));
				this._internalProvider.SkippedFileDetect += (new EventHandler<SkippedFileDetectEventArgs>(_internalProvider_SkippedFileDetect));

				// IMPORTANT: Need to register to these handlers
				this._internalProvider.DestinationCallbacks.FullEnumerationNeeded += (new EventHandler<FullEnumerationNeededEventArgs>(DestinationCallbacks_FullEnumerationNeeded));
				this._internalProvider.DestinationCallbacks.ItemChangeSkipped += (new EventHandler<ItemChangeSkippedEventArgs>(DestinationCallbacks_ItemChangeSkipped));
				this._internalProvider.DestinationCallbacks.ItemChanging += (new EventHandler<ItemChangingEventArgs>(DestinationCallbacks_ItemChanging));
				this._internalProvider.DestinationCallbacks.ItemConflicting += (new EventHandler<ItemConflictingEventArgs>(DestinationCallbacks_ItemConflicting));
				this._internalProvider.DestinationCallbacks.ItemConstraint += (new EventHandler<ItemConstraintEventArgs>(DestinationCallbacks_ItemConstraint));
				this._internalProvider.DestinationCallbacks.ProgressChanged += (new EventHandler<SyncStagedProgressEventArgs>(DestinationCallbacks_ProgressChanged));

				// Must run before the inner ProcessChangeBatch, which reads file data through
				// these delegates while applying changes.
				SetDelegates(cachedRetriever);

				this._internalProvider.ProcessChangeBatch(resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics);
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine(ex, resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics);
				throw;
			}
			finally
			{
				// Detaching here keeps repeated calls from stacking duplicate handlers, which
				// would log and count each event several times.
				this._internalProvider.AppliedChange -= (new EventHandler<AppliedChangeEventArgs>(_internalProvider_AppliedChange));
				this._internalProvider.ApplyingChange -= (new EventHandler<ApplyingChangeEventArgs>(_internalProvider_ApplyingChange));
				this._internalProvider.CopyingFile -= (new EventHandler<CopyingFileEventArgs>(_internalProvider_CopyingFile));
				this._internalProvider.DetectedChanges -= (new EventHandler<DetectedChangesEventArgs>(_internalProvider_DetectedChanges));
				this._internalProvider.DetectingChanges -= (new EventHandler<DetectingChangesEventArgs>(_internalProvider_DetectingChanges));
				this._internalProvider.SkippedChange -= (new EventHandler<SkippedChangeEventArgs>(_internalProvider_SkippedChange));
				this._internalProvider.SkippedFileDetect -= (new EventHandler<SkippedFileDetectEventArgs>(_internalProvider_SkippedFileDetect));

				this._internalProvider.DestinationCallbacks.FullEnumerationNeeded -= (new EventHandler<FullEnumerationNeededEventArgs>(DestinationCallbacks_FullEnumerationNeeded));
				this._internalProvider.DestinationCallbacks.ItemChangeSkipped -= (new EventHandler<ItemChangeSkippedEventArgs>(DestinationCallbacks_ItemChangeSkipped));
				this._internalProvider.DestinationCallbacks.ItemChanging -= (new EventHandler<ItemChangingEventArgs>(DestinationCallbacks_ItemChanging));
				this._internalProvider.DestinationCallbacks.ItemConflicting -= (new EventHandler<ItemConflictingEventArgs>(DestinationCallbacks_ItemConflicting));
				this._internalProvider.DestinationCallbacks.ItemConstraint -= (new EventHandler<ItemConstraintEventArgs>(DestinationCallbacks_ItemConstraint));
				this._internalProvider.DestinationCallbacks.ProgressChanged -= (new EventHandler<SyncStagedProgressEventArgs>(DestinationCallbacks_ProgressChanged));
				DebugWriter.MarkMethodCompletion("remfilesync");
				PeerServerLocalFileSyncProviderState.RaiseFileSyncProviderEvent("Processing Change Batch", DateTime.UtcNow, false);
			}
		}

		/// <summary>
		/// Destination callbacks below only write trace output; none changes the outcome of the
		/// item being processed.
		/// </summary>
		void DestinationCallbacks_ProgressChanged(object sender, SyncStagedProgressEventArgs e)
		{
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format("ProgressChanged()> CompletedWork={0}, Stage={1}, TotalWork={2}", e.CompletedWork, e.Stage, e.TotalWork));
		}

		void DestinationCallbacks_ItemConstraint(object sender, ItemConstraintEventArgs e)
		{
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format(@"ItemConstraint()> ConstraintConflictReason={0},
 DestinationChange={1},
 DestinationChangeData={2},
 DestinationOriginalChangeData={3},
 IsTemporary={4}, OriginalDestinationChange={5},
 SourceChange={6},
 SourceChangeData={7}", e.ConstraintConflictReason, e.DestinationChange, e.DestinationChangeData, e.DestinationOriginalChangeData, e.IsTemporary, e.OriginalDestinationChange, e.SourceChange, e.SourceChangeData));
		}

		void DestinationCallbacks_ItemConflicting(object sender, ItemConflictingEventArgs e)
		{
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format(@"ItemConflicting()> DestinationChange={0},
 DestinationChangeData={1},
 SourceChange={2},
 SourceChangeData={3}", e.DestinationChange, e.DestinationChangeData, e.SourceChange, e.SourceChangeData));
		}

		void DestinationCallbacks_ItemChanging(object sender, ItemChangingEventArgs e)
		{
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format(@"ItemChanging()> AllChangeUnitsPresent={0}, ChangeKind={1}, ChangeUnitChanges={2}, ChangeVersion={3}, CreationVersion={4}, IsMergeTombstone={5}, ItemId={6},
 LearnedKnowledge={7}, MadeWithKnowledge={8},
 MergeTombstoneWinnerId={9}, ReplicaId={10}, WorkEstimate={11}", e.Item.AllChangeUnitsPresent, e.Item.ChangeKind, e.Item.ChangeUnitChanges, e.Item.ChangeVersion, e.Item.CreationVersion, e.Item.IsMergeTombstone, e.Item.ItemId, e.Item.LearnedKnowledge, e.Item.MadeWithKnowledge, e.Item.MergeTombstoneWinnerId, e.Item.ReplicaId, e.Item.WorkEstimate));
		}

		void DestinationCallbacks_ItemChangeSkipped(object sender, ItemChangeSkippedEventArgs e)
		{
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format(@"ItemChangeSkipped()> ItemChange={0},
 ItemRecoverableErrorData={1},
 Stage={2}", e.ItemChange, e.ItemRecoverableErrorData, e.Stage));
		}

		void DestinationCallbacks_FullEnumerationNeeded(object sender, FullEnumerationNeededEventArgs e)
		{
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format("FullEnumerationNeeded()> Action={0}", e.Action));
		}

		/// <summary>
		/// Copies the remote delegates, folder flag and stream opener from instance state onto the
		/// retriever and each cached item; a null retriever or null cache is skipped.
		/// </summary>
		private void SetDelegates(ClassicCachedChangeDataRetriever cachedRetriever)
		{
			if (cachedRetriever != null)
			{
				cachedRetriever.RemoteHashCodeRetrieverFunction = _instanceState.RemoteHashCodeRetrieverFunction;
				cachedRetriever.RemoteFileAttributesRetrieverFunction = _instanceState.RemoteFileAttributesRetrieverFunction;
				// A new SyncProfileActions is built from the basic profile on every call, so each
				// batch gets its own actions object.
				cachedRetriever.Profile = new SyncProfileActions(_instanceState.BasicProfile);
				if (cachedRetriever.CacheData != null)
				{
					// The foreach casts each cached value to ClassicFileDataRetriever, so every
					// value in CacheData must be of that type.
					foreach (ClassicFileDataRetriever item in cachedRetriever.CacheData.Values)
					{
						BaseFileDataRetriever classicFileDataRetriever = item;
						classicFileDataRetriever.RemoteHashCodeRetrieverFunction = _instanceState.RemoteHashCodeRetrieverFunction;
						classicFileDataRetriever.RemoteFileAttributesRetrieverFunction = _instanceState.RemoteFileAttributesRetrieverFunction;
						classicFileDataRetriever.IsRemotePathFolder = _instanceState.IsRemotePathFolder;
						classicFileDataRetriever.GetRemoteFileStream = this.GetRemoteFileStream;
					}
				}
			}
		}

		public override void ProcessFullEnumerationChangeBatch(ConflictResolutionPolicy resolutionPolicy,
			FullEnumerationChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks,
			SyncSessionStatistics sessionStatistics)
		{
			var ex = new NotImplementedException();
			ConsoleWriter.WriteLine(ex, resolutionPolicy, sourceChanges, changeDataRetriever, syncCallbacks, sessionStatistics);
			Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");
			throw ex;
		}

		//Events required by framework
		void _internalProvider_SkippedFileDetect(object sender, SkippedFileDetectEventArgs e)
		{
			// Counts every skipped file, but raises a warning only when an exception is attached
			// and its text lacks the marker phrase.
			JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncSkippedFileDetectedCounter();
			// IMPORTANT: Need to register to this handler
			string message = string.Format("Skipped File Detection: FilePath={0}, SkipReason={1}", e.FilePath.GetString(), e.SkipReason);
			DebugWriter.WriteUnformattedLine("remfilesync", message);
			if (e.Exception != null)
			{
				var ex = new InternalFileSyncException(message + ". " + e.Exception.ToString());
				// Both strings are lowered before IndexOf, so the match ignores case; for example
				// an exception whose text contains the phrase in upper case still returns an index
				// other than -1 and the warning is suppressed.
				if (ex.ToString().ToLower().IndexOf("This is a Microsoft File Sync Framework bug which can be ignored".ToLower()) == -1)
					DebugWriter.WriteLine("warning", ex.ToString());
			}
		}

		void _internalProvider_SkippedChange(object sender, SkippedChangeEventArgs e)
		{
			JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncSkippedChangeCounter();
			// IMPORTANT: Need to register to this handler
			string message = string.Format("Skipped File Change: ChangeType={0}, CurrentFilePath={1}, NewFilePath={2}, SkipReason={3}",
				e.ChangeType, e.CurrentFilePath.GetString(), e.NewFilePath.GetString(), e.SkipReason);

			// A skip with an exception goes to the warning channel unless it carries the marker
			// phrase; a skip without an exception is only traced.
			if (e.Exception != null)
			{
				var ex = new InternalFileSyncException(message + ". " + e.Exception.ToString());
				if (ex.ToString().ToLower().IndexOf("This is a Microsoft File Sync Framework bug which can be ignored".ToLower()) == -1)
					DebugWriter.WriteLine("warning", ex.ToString());
			}
			else
				DebugWriter.WriteUnformattedLine("remfilesync", message);
		}

		void _internalProvider_DetectingChanges(object sender, DetectingChangesEventArgs e)
		{
			// This handler is attached only during ProcessChangeBatch, while DetectChangesTask
			// increments the same counter itself.
			JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncDetectingChangeCounter();
			// IMPORTANT: Need to register to this handler
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format("DetectingChanges()> DirectoryPath={0}", e.DirectoryPath), 3);
		}

		void _internalProvider_DetectedChanges(object sender, DetectedChangesEventArgs e)
		{
			JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncDetectedChangeCounter();
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format("DetectedChanges()> TotalDirectoriesFound={0}, TotalFilesFound={1}, TotalFileSize={2}", e.TotalDirectoriesFound, e.TotalFilesFound, e.TotalFileSize), 3);
		}

		void _internalProvider_CopyingFile(object sender, CopyingFileEventArgs e)
		{
			JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncCopyingFileCounter();
			// IMPORTANT: Need to register to this handler
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format("CopyingFile()> FilePath={0}, PercentCopied={1}",
				e.FilePath, e.PercentCopied), 3);
		}

		void _internalProvider_ApplyingChange(object sender, ApplyingChangeEventArgs e)
		{
			// Counted before the change is applied; AppliedChange below counts completed changes,
			// so the two counters can differ when changes are skipped.
			JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncApplyingChangeCounter();
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format(@"ApplyingChange()> ChangeType={0},
 CurrentFileData={1},
 NewFileData={2},
 SkipChange={3}", e.ChangeType, e.CurrentFileData.GetPropertyValues(200, 3), e.NewFileData.GetPropertyValues(200, 3), e.SkipChange), 3);
		}

		void _internalProvider_AppliedChange(object sender, AppliedChangeEventArgs e)
		{
			JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncAppliedChangeCounter();
			// IMPORTANT: Need to register to this handler
			DebugWriter.WriteUnformattedLine("remfilesync", string.Format("AppliedChange()> ChangeType={0}, NewFilePath={1}, OldFilePath={2}",
				e.ChangeType, e.NewFilePath, e.OldFilePath), 3);
		}

		/// <summary>
		/// Failures while disposing are logged and swallowed, and the field is set to null so a
		/// second Dispose does nothing.
		/// </summary>
		public void Dispose()
		{
			try
			{
				if (this._internalProvider != null)
				{
					this._internalProvider.Dispose();
					this._internalProvider = null;
				}
			}
			catch (Exception e)
			{
				ConsoleWriter.WriteLine(e);
				Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(e, "Log Policy");
			}
		}

		/// <summary>
		/// Holds the root path, profile, remote delegates and change applier info shared by the
		/// constructors, SetDelegates and EndSession.
		/// </summary>
		public PeerServerLocalFileSyncProviderState InstanceState
		{
			get
			{
				return _instanceState;
			}
		}

		/// <summary>
		/// Returns null after Dispose.
		/// </summary>
		public FileSyncProvider Provider
		{
			get
			{
				return _internalProvider;
			}
		}

		public ClassicCachedChangeDataRetriever ChangeDataRetriever
		{
			get
			{
				return this.myChangeDataRetriever;
			}
			set
			{
				this.myChangeDataRetriever = value;
			}
		}

		public Microsoft.Synchronization.ConflictResolutionPolicy ConflictPolicy
		{
			get
			{
				return this.myResolutionPolicy;
			}
			set
			{
				this.myResolutionPolicy = value;
			}
		}

		public Microsoft.Synchronization.SyncCallbacks SyncCallbacks
		{
			get
			{
				return this.mySyncCallbacks;
			}
			set
			{
				this.mySyncCallbacks = value;
			}
		}

		public Microsoft.Synchronization.SyncSessionStatistics SyncSessionStatistics
		{
			get
			{
				return this.mySessionStatistics;
			}
			set
			{
				this.mySessionStatistics = value;
			}
		}

		/// <summary>
		/// Written by BeginSession and read by the two-argument EndSession; it can also be set here
		/// directly.
		/// </summary>
		public Microsoft.Synchronization.SyncSessionContext Session
		{
			get
			{
				return this.sessionContext;
			}
			set
			{
				this.sessionContext = value;
			}
		}
	}
}
