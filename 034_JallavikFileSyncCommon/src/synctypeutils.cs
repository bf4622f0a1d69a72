#pragma warning disable 1591

namespace Jallavik.FileSync.Common
{
	using System;
	using System.CodeDom.Compiler;
	using System.Diagnostics;
	using System.IO;
	using System.Net.Http;
	using System.Net.Http.Headers;
	using System.Net.Http.Formatting;
	using System.Runtime.Serialization;
	using System.Runtime.Serialization.Formatters.Binary;
	using System.ServiceModel;
	using System.Xml.Serialization;
	using System.Data.SqlClient;
	using System.Xml.XPath;
	using Jallavik.FileSync.Common.AssetManagementServiceReference;
	using System.ComponentModel.DataAnnotations;
	using System.ServiceModel.Activation;
	using System.ServiceModel.Web;
	using System.ServiceModel.Description;
	using System.Data.Common;
	using System.ComponentModel.Design;
	using System.ComponentModel.Design.Serialization;
	using Microsoft.Practices.EnterpriseLibrary.Data;
	using System.ServiceModel.Channels;

    /// <summary>
    /// Master is set to 1 and the rest follow on from it, so adding a member anywhere but the end
    /// shifts every value after it.
    /// </summary>
    public enum SyncScopeModel
	{
		Unknown = 0,
		Master = 1,
		Content,
		Folder,
		Groups,
		UGC,
		Users,
		Taxonomy,
		PackageDefinition,
		Menu,
		Collections,
	};

	/// <summary>
	/// These values are numbered explicitly, so they can be stored and matched by number; new
	/// scopes must take new numbers.
	/// </summary>
	public enum SyncDBScope
	{
		None		= 0,
		jallavik		= 1,
		workflow	= 2,
		custom		= 3,
		history		= 4,
		aspnet		= 5,
		search		= 6,
		notification= 7,
		content		= 8,
		packagedefn	= 9,
		folder		= 10,
		ugc			= 11,
		users		= 12,
		groups		= 13,
		taxonomy	= 14,
		menu		= 15,
		collections	= 16,
	}

    public enum ProfileStatus
	{
		Deleted = 0,
		Active,
		Paused
	}

	/// <summary>
	/// The execution-result enums use negative codes for failures, and -25 means the result could
	/// not be parsed.
	/// </summary>
	public enum InsertOrUpdatePackageEntitySyncStatusExecutionResult
	{
		UnParseable = -25,
		InsertFailed = -1,
		UpdateFailed = -2,
	}

	public enum IsContentSyncableExecutionResult
	{
		UnParseable = -25,
		FolderDoesNotExist = -1,
		ContentIdOrContentIdLangCombinationNotFound = -2,
		/// <summary>
		/// A code missing from this list, such as -2 in the folder result below, is never produced
		/// by that enum.
		/// </summary>
		ProfileDoesNotExist = -3,
	}

	public enum IsFolderSyncableExecutionResult
	{
		UnParseable = -25,
		FolderDoesNotExist = -1,
		ProfileDoesNotExist = -3,
	}

	public enum LBLicenseIssue
	{
		None = 0,
		ConnectionStringInvalid,
		GetLicenseKeyCallFailed,
		InvalidSiteLicense,
		InvalidLicenseDomain,
		NoLoadBalanceKeyInLicense,
		LicensedLoadBalServerCountCouldNotBeParsed,
		MoreLoadBalancedServersThanLicensed,
	}

	public enum LoadBalanceSyncStatus
	{
		Unknown = 0,
		Running,
		Completed,
		NotInitiated,
		InProgress = Running,
		NoInformation = NotInitiated,
	}

	public enum LoadParallelEntityScopeModelExecutionResult
	{
		UnParseable = -25,
		InvalidScopeModel = -1,
		ErrorValidatingCurrentlyLoadedScopeModel = -2,
		ErrorBackingUpCurrentlyLoadedScopeModel = -3,
		ErrorClearingScopeTables = -4,
		NoRowsFoundForRestoringScopeTableData = -5,
		ErrorSettingCurrentScopeModelState = -6,
	}

	public enum NonQueryOperation
	{
		NotSpecified = 0,
		Insert,
		Update,
		Delete,
		InsertOrUpdate,
		ComplexOperations,
		DBObjectCreation,
		LoadParallelEntityScopeModel,
	}

	public enum NonQueryStoredProcSampleExecutionResult
	{
		UnParseable = -25,
		FolderDoesNotExist = -1,
		ContentIdOrContentIdLangCombinationNotFound = -2,
	}

	public enum OperationType
	{
		ApplyingChanges = 0,
		AppliedChanges,
		DetectingChanges,
		DetectedChanges,
		SkippedChanges,
		Remote,
		Applying = ApplyingChanges,
		Applied = AppliedChanges,
		Detecting = DetectingChanges,
		Detected = DetectedChanges,
		Skipped = SkippedChanges,
		ApplyingChange = ApplyingChanges,
		ChangeApplied = AppliedChanges,
		DetectingChange = DetectingChanges,
		DetectedChange = DetectedChanges,
		SkippedChange = SkippedChanges,
	}

	public enum PackagedEntity
	{
		None = 0,
		Content,
		Folder,
		TemplateFile,
		PackageDefinition,
		Taxonomy,
		Menu,
		Collection,
	}

	/// <summary>
	/// The EnumMember attributes are missing here, so these members may not serialize through a
	/// data contract.
	/// </summary>
	[DataContract]
	public enum ProcessArea
	{
		Unknown = 0,
		ESync_Initialization,
		ESync_ProcessSyncParameters,
		ESync_ExecutePreSyncStrategy,
		ESync_ProcessSiteConfigData,
		ESync_UpdateSyncDetailsInDatabaseBeforeSyncRun,
		ESync_PreSyncValidation,
		ESync_ExecuteDatabaseSync,
		ESync_ExecutePreSyncLoadBalancerActions,
		ESync_ExecuteFileSync,
		ESync_ExecuteSearchIndexing,
		ESync_ExecutePostSyncLoadBalancerActions,
		ESync_ExecuteContentScheduleRefresh,
		ESync_UpdateSyncDetailsInDatabaseAfterSyncRun,
		ESync_ErrorHandler,
		ESync_FinalCleanup,
	}

	public enum ProfileType
	{
		OnPremise = 0,
		Azure,
		Amazon,
	}

	/// <summary>
	/// The underlying values are character codes, so a stored value can be read as its letter, for
	/// example 'W' for Weekly.
	/// </summary>
	public enum ScheduleInterval
	{
		None = 'N',
		OneTime = 'O',
		Hourly = 'H',
		Daily = 'D',
		Weekly = 'W',
		Monthly = 'M',
	}

	public enum ServerStatus
	{
		CrawlStarted = 0,
		AlreadyCrawling,
		Error,
	}

	/// <summary>
	/// The values are explicit and each is marked EnumMember, so they cross the service boundary by
	/// name.
	/// </summary>
	[DataContract]
	public enum SetLibraryLoadBalancingStatus
	{
		[EnumMember]
		Unknown = 0,
		[EnumMember]
		Enabled = 1,
		[EnumMember]
		DisabledAndLockAcquired = 2,
		[EnumMember]
		DisabledButNotLocked = 3,
		[EnumMember]
		RequestCancelled = 4,
		[EnumMember]
		RequestCancelledAsAnotherServerSyncingSameSetOfFolders = 5,
	}

	public enum StatusOfCreationProcess
	{
		Unknown = 0,
		TempFileCreated,
		TempFileAppended,
		ProcessCompletedSuccessfully,
		Failure,
		WarningFileConflict,
	}

	public enum StatusOfFileAge
	{
		Unknown = 0,
		SourceOlderThanTarget,
		TargetOlderThanSource,
		SameAge,
		IsOlder = TargetOlderThanSource,
		IsNewer = SourceOlderThanTarget,
		IsEqual = SameAge,
	}

	[Serializable]
	[DataContract]
	public enum StatusType
	{
		[EnumMember]
		None = 0,
		[EnumMember]
		Information = 1,
		[EnumMember]
		Warning = 2,
		[EnumMember]
		Error = 3,
		[EnumMember]
		NotableAction = 4,
		[EnumMember]
		ProgressIndicator = 5,
		[EnumMember]
		Status,
		[EnumMember]
		BatchStatus,
		[EnumMember]
		Info = Information,
		[EnumMember]
		Success,
	}

	/// <summary>
	/// The values are powers of two (1, 2, 4), unlike SyncDirection, where 0 means upload.
	/// </summary>
	public enum SyncClientSyncDirection
	{
		None = 0,
		Upload = 1,
		Download = 2,
		Bidirectional = 4,
	}

	public enum SyncConflictType
	{
		Content = 0,
		Folder,
		User,
		Metadata,
		Message,
	}

	/// <summary>
	/// The numbering starts with upload at 0, so a default value means upload and not unspecified.
	/// </summary>
	public enum SyncDirection
	{
		upload = 0,
		download,
		bidirectional,
		unspecified,
		Bidirectional = bidirectional,
		Publish = upload,
		Download = download,
		TwoWay = bidirectional,
		LocalToRemote = upload,
		Source = bidirectional,
		Destination = download,
		OneWay = upload,
		RemoteToLocal = download,
	}

	public enum SyncPathType
	{
		Sync = 0,
		ConflictLooser,
		Temporary,
		Metadata,
		ReplicaTombstone,
		FileTempDir,
		FolderTunnelPathType,
		FileTunnelPathType,
		MetaPath = Metadata,
		FilePath = Temporary,
		StagingPath = ConflictLooser,
	}

	/// <summary>
	/// The enum has DataContract but no EnumMember marks, and values are assigned by position, so
	/// new codes must go at the end to keep existing numbers.
	/// </summary>
	[DataContract]
	public enum SyncStatusCode
	{
		SyncInitializing = 0,
		SyncInitialized,
		SyncStarted,
		SyncDatabaseStarted,
		SyncDatabaseEnded,
		SyncAssetsStarted,
		SyncAssetsEnded,
		SyncAssetLibraryStarted,
		SyncAssetLibraryEnded,
		SyncUploadedFilesStarted,
		SyncUploadedFilesEnded,
		SyncUploadedImagesStarted,
		SyncUploadedImagesEnded,
		SyncPrivateAssetsStarted,
		SyncPrivateAssetsEnded,
		SyncTemplatesStarted,
		SyncTemplatesEnded,
		SyncWorkareaStarted,
		SyncWorkareaEnded,
		SyncUpdatingSearchCatalogs,
		SyncEnded,
		SyncInitializationFailed,
		SyncDatabaseFailed,
		SyncAssetsFailed,
		SyncAssetLibraryFailed,
		SyncUploadedFilesFailed,
		SyncUploadedImagesFailed,
		SyncPrivateAssetsFailed,
		SyncTemplatesFailed,
		SyncWorkareaFailed,
		SyncUpdatingSearchCatalogsFailed,
		SyncFailed,
		SyncStatusUpdate,
		SyncCheckingLoadBalanceStart,
		SyncCheckingLoadBalanceEnd,
		SyncPerformingLoadBalance,
		SyncCustomFileSyncStarted,
		SyncCustomFileSyncEnded,
		SyncCustomFileSyncFailed,
		SyncEnumeratingChanges,
		SyncLoadBalanceNotAvailable,
		SyncFinalizationHasWarnings,
		SyncRemoteServiceUnavailable,
		SyncStatusUnavailable,
		SyncLoadBalanceCompletedWithException,
		SkippedESyncFilesRetryStart,
		SkippedESyncFilesRetryEnd,
		AssetsFileSkipDetected,
		AssetLibraryFileSkipDetected,
		UploadedFilesFileSkipDetected,
		UploadedImagesFileSkipDetected,
		PrivateAssetsFileSkipDetected,
		TemplatesFileSkipDetected,
		WorkareaFileSkipDetected,
		SyncDatabaseRecursiveStarted,
		SyncDatabaseRecursiveEnded,
		FilesSkippedWithoutRetryInfo,
		CustomFolderFileSkipDetected,
		SkippedFilesSyncRetryCounter,
		SkippedRetryFiles,
		AnalyzingContentHTMLForDependencies,
		AnalyzingContentForEmbeddedAssets,
		AnalyzingContentForEmbeddedContentBlocks,
		AssetDependencyDatabaseSyncStarted,
		AssetDependencyDatabaseSyncEnded,
		DependencyEvaluationSkippedAsNoDBChangesExecuted,
		AnalyzingLibraryLinksForDatabaseDetails,
		LibraryDependencyDatabaseSyncStarted,
		LibraryDependencyDatabaseSyncEnded,
		LocalFileSyncSkipDetected,
		RemoteFileSyncSkipDetected,
		CloudDeploymentStarted,
		CloudDeploymentEnded,
		CloudDeploymentFailed,
		SyncDeterminingFilesForSync,
		SyncDetectingLocalFileChanges,
		SyncDetectingRemoteFileChanges,
		SyncRunningFileSynchronization,
		SyncDeterminingFoldersForSync,
		ProfileDoesNotSyncDatabaseConditionDetected,
		ProfileDirectionIsNotBiDirOrUploadConditionDetected,
		IsMultiSiteProfileButFolderIsNotInMultisiteConditionDetected,
		SyncContentPackageStarted,
		SyncContentPackageCompleted,
		SyncFolderPackageStarted,
		SyncFolderPackageCompleted,
		FolderParentsDoNotExistInRemoteServer,
		ContentFolderParentsDoNotExistInRemoteServer,
		UnableToCheckForRemoteFolderExistence,
		SyncTemplateFilePackageStarted,
		SyncTemplateFilePackageCompleted,
		SyncPackageDefinitionStarted,
		SyncPackageDefinitionCompleted,
		SyncUGCStarted,
		SyncUGCCompleted,
		SyncUsersStarted,
		SyncUsersCompleted,
		SyncGroupsStarted,
		SyncGroupsCompleted,
		SyncTaxonomyPackageStarted,
		SyncTaxonomyPackageCompleted,
		SyncAlreadyInProgress,
		SyncMenuPackageStarted,
		SyncMenuPackageCompleted,
		SyncCollectionPackageStarted,
		SyncCollectionPackageCompleted,
		ServerIndexUpdateStarted,
		ServerIndexUpdateCompleted,
		RemoteServerIndexesResetCompleted,
		SyncContentDatabaseStarted,
		SyncContentDatabaseCompleted,
		SyncDelayedForRunningSync,
		PreSyncLoadBalancerActionsStarted,
		PostSyncLoadBalancerActionsStarted,
		StartingLBServersOnReceivingPeer,
		StoppingLBServersOnReceivingPeer,
		SkippingForcedLBStopDuringEsync,
		SkippingForcedLBStartDuringEsync,
		SkippingForcedLBSyncDuringEsync,
		SyncPreInitialization,
		PreSyncValidation,
		StrategyProcessingStarted,
		StrategyProcessingCompleted,
		StrategyExecutionError,
		StrategyExecutionModifiedRows,
		SyncDatabaseProgress,
		FileSyncProgress,
		JunkFileDetectionStarted,
		JunkFileCleanUpStarted,
		JunkFileCleanUpCompleted,
		RemoteServerCertificateNotFound,
		FileSyncUsesHashForChangeDetection,
		FileSyncDoesNotPermanentlyDeleteFiles,
		DownloadingFiles,
		DownloadingFileHashes,
		UploadingFiles,
		UploadingFileHashes,
		LocalFileSyncSessionStatistics,
		RemoteFileSyncSessionStatistics,
		StrategyExecutionStarted,
		StrategyExecutionCompleted,
		UploadingFileAttributes,
		DownloadingFileAttributes,
		SyncedItemInfo,
		SyncUploadingFilesStarted,
		RemoteFileAttributesWillBeSet,
		HashCodesWillBeSet,
		LocalSessionStatistics,
		RemoteSessionStatistics,
		DownloadCommunityStatistics_Success,
		DownloadHashModeStatistics_Success,

		// The names the database sync's data transform code gives two of the codes above.
		StrategyProcessingError = StrategyExecutionError,
		ProcessingDatabaseChanges = StrategyExecutionModifiedRows,
	}

	/// <summary>
	/// Explicit numbers and EnumMember marks keep the wire values fixed.
	/// </summary>
	[DataContract]
	public enum SyncType
	{
		[EnumMember]
		Complete = 0,
		[EnumMember]
		Content = 1,
		[EnumMember]
		Folder = 2,
		[EnumMember]
		MultiSite = 3,
		[EnumMember]
		File = 4,
	}

	public enum SyncedPathSource
	{
		Unknown = 0,
		SendingServerPath,
		ReceivingServerPath,
	}

	public enum UpdateOtherScopesFromJallavikScopeExecutionResult
	{
		UnParseable = -25,
		UpdateFailed = -1,
	}

	public enum ValidationResult
	{
		Unknown = 0,
		Pass,
		Fail,
	}

	public enum VisualizedItemSubType
	{
		Unknown = 0,
		LoadBalancerActivatingWorkThread,
		LoadBalancerAddingToLoadBalancerQueuedWaitingData,
		LoadBalancerAllowingToQueueWorkCheck,
		LoadBalancerConvertingWorkQueueList,
		LoadBalancerGettingNotProcessedList,
		LoadBalancerInitialized,
		LoadBalancerQueueingInput,
		LoadBalancerQueueingPertinentInfo,
		LoadBalancerQueueReadTimerElapsed,
		LoadBalancerGettingValidatedRemoteServerList,
		LoadBalancerSyncingClientWithRemoteServers,
		LoadBalancerWaitingForQueueToFillUp,
		PeerServerSyncWorkCompleted,
		PeerServerSyncWorkAborted,
		LoadBalancerControlSetProcess,
		LoadBalancerControlSetEnableProcessCompleted,
		LoadBalancerControlSetDisableProcessCompleted,
	}

	public enum VisualizedItemType
	{
		Unknown = 0,
		FileWatcherEventRaised,
		LoadBalancedWorkQueueCountChanged,
		LoadBalancerSyncThreadRunning,
		LoadBalancedSyncRunning,
		LoadBalancerPausingWorkBetweenSyncs,
		LoadBalancerSyncThreadFinishedWork,
		LoadBalancerSyncCompleted,
		LoadBalancerPreWorkTasks,
		LoadBalancerWorkTasks,
		LoadBalancerPostWorkTasks,
		InitiatingServerLocalFileSyncProviderWork,
		PeerServerRemoteFileSyncProviderWork,
		InitiatingServerRemoteFileSyncProviderWork,
		PeerServerLocalFileSyncProviderWork,
		LoadBalancerQueuedWaitingDataCountChanged,
		PeerServerSyncWork,
		LoadBalancerControlSet,
	}

	public enum WriterType
	{
		Debug = 0,
		Console,
		FileSync = Debug,
	}
}

#pragma warning restore 1591
