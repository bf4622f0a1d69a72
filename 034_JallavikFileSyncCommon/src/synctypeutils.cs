/*
 * Defines the shared enums for sync scopes, directions, profile kinds, schedule intervals, status
 * and progress codes, stored-procedure result codes and load-balancing diagnostics. Many members
 * are aliases: a name set equal to another member carries that member's number, so several names
 * read back as one value. A later member with no initializer counts on from whatever came just
 * before it, alias or not. Several enums are marked DataContract for WCF, and the stored-procedure
 * result enums hold only negative codes.
 */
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
    /// Only Unknown and Master have explicit values; Content through Collections count on from
    /// Master, so Content is 2 and Collections is 10.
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
		// The names 038 gives the models.
		None = Unknown,
		Folders = Folder,
		Group = Groups,
		User = Users,
		Taxonomies = Taxonomy,
		Package = PackageDefinition,
		Menus = Menu,
		Collection = Collections,
		// Parts of the master scope that 038 loads on their own.
		Languages,
		/// <summary>
		/// Languages follows the alias Collection, which carries 10, so Languages is 11,
		/// Globalization 12 and so on up to FolderTheme at 15.
		/// </summary>
		Globalization,
		SearchProperties,
		Forum,
		FolderTheme,
		// What 026 asks of the model procedure around a scope change: drop the schema change
		// triggers (Remove) and put them back (Add).
		Remove,
		/// <summary>
		/// Remove counts on from FolderTheme to 16, and Add is 17; inserting a member above them
		/// shifts both numbers.
		/// </summary>
		Add,
	};

	/// <summary>
	/// Every original scope has an explicit number from 0 to 16, so reordering these lines does not
	/// change stored values; the aliases below only give further names to those numbers.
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
		// The names 038 gives the scopes.
		JallavikDBScope = jallavik,
		/// <summary>
		/// JallavikDBScope, JallavikSchema and EntitySync all parse to jallavik (1), but turning 1
		/// back into text yields only one of the equal names.
		/// </summary>
		JallavikSchema = jallavik,
		EntitySync = jallavik,
		Content = content,
		PackageDefinitionDBScope = packagedefn,
		DBScopeFolder = folder,
		UserGeneratedContent = ugc,
		Users = users,
		DBScopeUsers = users,
		GroupMaster = groups,
		TaxonomyDBScope = taxonomy,
		MenuDBScope = menu,
		CollectionData = collections,
		/// <summary>
		/// CollectionData and CollectionConfiguration both map to collections (16), so the two
		/// cannot be told apart once stored.
		/// </summary>
		CollectionConfiguration = collections,
		DBScopeNotificationData = notification,
		// The names 026 (Jallavik.Cms.Sync.Client) gives the scopes; ASSETS_ONLY marks a profile
		// that syncs the assets of content and folders.
		UGC = ugc,
		/// <summary>
		/// ASSETS_ONLY has its own explicit value 17, one past collections, so unlike the aliases
		/// above it is a distinct scope.
		/// </summary>
		ASSETS_ONLY = 17,
	}

    /// <summary>
    /// Active and Paused count on from Deleted, so they are 1 and 2.
    /// </summary>
    public enum ProfileStatus
	{
		Deleted = 0,
		Active,
		Paused,
		// The names 026 and 025 give the states (a deleted relationship is inactive).
		Inactive = Deleted,
		/// <summary>
		/// Enabled carries Active's 1, and Inactive shares 0 with Deleted.
		/// </summary>
		Enabled = Active,
		NotVerified,
	}

	/// <summary>
	/// Holds only negative codes, with UnParseable at -25; no member is 0 or positive, so such a
	/// result has no name here.
	/// </summary>
	public enum InsertOrUpdatePackageEntitySyncStatusExecutionResult
	{
		UnParseable = -25,
		InsertFailed = -1,
		UpdateFailed = -2,
	}

	/// <summary>
	/// Each lookup that can miss has its own negative code from -1 to -3, plus UnParseable at -25.
	/// </summary>
	public enum IsContentSyncableExecutionResult
	{
		UnParseable = -25,
		FolderDoesNotExist = -1,
		ContentIdOrContentIdLangCombinationNotFound = -2,
		ProfileDoesNotExist = -3,
	}

	/// <summary>
	/// The codes -1 and -3 carry the same names as in IsContentSyncableExecutionResult; -2 has no
	/// member here.
	/// </summary>
	public enum IsFolderSyncableExecutionResult
	{
		UnParseable = -25,
		FolderDoesNotExist = -1,
		ProfileDoesNotExist = -3,
	}

	/// <summary>
	/// None is 0 and each issue counts on from it, so MoreLoadBalancedServersThanLicensed is 7.
	/// </summary>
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

	/// <summary>
	/// InProgress and NoInformation alias Running (1) and NotInitiated (3); Failed, written after
	/// them, counts on from NoInformation and is 4.
	/// </summary>
	public enum LoadBalanceSyncStatus
	{
		Unknown = 0,
		Running,
		Completed,
		NotInitiated,
		InProgress = Running,
		NoInformation = NotInitiated,
		Failed,
	}

	/// <summary>
	/// Each failed step has its own code from -1 to -6, plus UnParseable at -25.
	/// </summary>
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
		/// <summary>
		/// Carries 7, the value of LoadParallelEntityScopeModel, so the two names stand for one
		/// operation.
		/// </summary>
		ExecuteNonQueryStoredProc = LoadParallelEntityScopeModel,
	}

	/// <summary>
	/// Shares -1, -2 and -25 and their names with IsContentSyncableExecutionResult.
	/// </summary>
	public enum NonQueryStoredProcSampleExecutionResult
	{
		UnParseable = -25,
		FolderDoesNotExist = -1,
		ContentIdOrContentIdLangCombinationNotFound = -2,
	}

	/// <summary>
	/// Only the first six members, 0 to 5, are distinct; every name after Remote is an alias of one
	/// of the first five, and none maps to Remote.
	/// </summary>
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
		DETECT_FILE_CHANGES = DetectingChanges,
	}

	/// <summary>
	/// Values run 0 to 7 in declaration order, so Collection is 7.
	/// </summary>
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
	/// The ESync_ members count up from 1 in the order listed, from Initialization at 1 to
	/// FinalCleanup at 15.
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
		// Areas 038 names besides the ones above.
		ByCalendar,
		/// <summary>
		/// ByCalendar follows FinalCleanup and is 16, so ESync is 17 and the list runs on to
		/// SyncProcess at 30.
		/// </summary>
		ESync,
		ESyncProcessLifecycle,
		EndOfESyncRun,
		EsyncStartLocalSyncUpdateDB,
		FolderSyncRequestCleanup,
		LicenseKeyValidation,
		LocalFileIteration,
		MainFolderSyncRequest,
		PackagedTemplateFile,
		PostSyncLocalLBPreSyncState,
		PostSyncMarkDone,
		SearchSchedules,
		StartLocalDbIteration,
		SyncProcess,
		// The names 038 gives areas above.
		ContentScheduleRefresh = ESync_ExecuteContentScheduleRefresh,
		/// <summary>
		/// Each alias in this group carries the number of an ESync_ member; for example ESyncDBSync
		/// is 7, the value of ESync_ExecuteDatabaseSync.
		/// </summary>
		ESyncDBSync = ESync_ExecuteDatabaseSync,
		ESyncFileSync = ESync_ExecuteFileSync,
		EntitySysSyncStatusUpdateAfterSyncRun = ESync_UpdateSyncDetailsInDatabaseAfterSyncRun,
		EntitySysSyncStatusUpdateBeforeSyncRun = ESync_UpdateSyncDetailsInDatabaseBeforeSyncRun,
		EsyncStartSiteConfisPrep = ESync_ProcessSiteConfigData,
		ExceptionHandling = ESync_ErrorHandler,
		FinalCleanup = ESync_FinalCleanup,
		Initialize = ESync_Initialization,
		LocalLBActivate = ESync_ExecutePostSyncLoadBalancerActions,
		PreESyncStrategyExecute = ESync_ExecutePreSyncStrategy,
		ProcessParameters = ESync_ProcessSyncParameters,
	}

	/// <summary>
	/// OnPremise, Azure and Amazon are 0, 1 and 2; every alias up to DatabaseCloud repeats one of
	/// them.
	/// </summary>
	public enum ProfileType
	{
		OnPremise = 0,
		Azure,
		Amazon,
		Cloud = Amazon,
		// The names 026 (Jallavik.Cms.Sync.Client) and 025 give the types; the filtered file syncs
		// have their own.
		Standard = OnPremise,
		StandardTwoWay = OnPremise,
		SelfHosted = OnPremise,
		/// <summary>
		/// All is only another name for OnPremise (0), not a combination of types.
		/// </summary>
		All = OnPremise,
		CloudBound = Azure,
		JallavikCloud = Azure,
		AmazonBound = Amazon,
		CloudSync = Amazon,
		DatabaseCloud = Amazon,
		/// <summary>
		/// Filtered follows DatabaseCloud (2) and so is 3, and FilteredFromServerSide is 4; these
		/// are the only new types after Amazon.
		/// </summary>
		Filtered,
		FilteredFromServerSide,
	}

	/// <summary>
	/// Each value is the character code of a letter, so Daily is 'D' (68) and a stored interval can
	/// be read back as a single character.
	/// </summary>
	public enum ScheduleInterval
	{
		None = 'N',
		OneTime = 'O',
		Hourly = 'H',
		Daily = 'D',
		Weekly = 'W',
		Monthly = 'M',
		// The names 026 (Jallavik.Cms.Sync.Client) gives the intervals.
		Never = None,
		/// <summary>
		/// OnDemand shares 'O' with OneTime, just as Never shares 'N' with None.
		/// </summary>
		OnDemand = OneTime,
		Hour = Hourly,
		Day = Daily,
		Week = Weekly,
		MonthlyRecurrence = Monthly,
	}

	/// <summary>
	/// CrawlStarted is 0, so a default ServerStatus reads as a started crawl.
	/// </summary>
	public enum ServerStatus
	{
		CrawlStarted = 0,
		AlreadyCrawling,
		Error,
	}

	/// <summary>
	/// Values are explicit from 0 to 6, so reordering the lines does not change them.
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
		LibraryLoadBalancingStopped = 6,
		/// <summary>
		/// Carries 5, the value of RequestCancelledAsAnotherServerSyncingSameSetOfFolders, and is a
		/// second name for it.
		/// </summary>
		RequestCancelledAsAnotherServerOrCurrentServerIsSyncingSameSetOfFolders = RequestCancelledAsAnotherServerSyncingSameSetOfFolders,
	}

	/// <summary>
	/// Values run 0 to 5 in order, with Unknown as the default.
	/// </summary>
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
		/// <summary>
		/// IsOlder has the value of TargetOlderThanSource (2) and IsNewer that of
		/// SourceOlderThanTarget (1), so both read from the target's side.
		/// </summary>
		IsOlder = TargetOlderThanSource,
		IsNewer = SourceOlderThanTarget,
		IsEqual = SameAge,
	}

	/// <summary>
	/// Members with explicit values run 0 to 5; Status and BatchStatus count on to 6 and 7.
	/// </summary>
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
		// The names 038 gives the types.
		ERROR = Error,
		/// <summary>
		/// Failed, Failure and ValidationCheckFailed all read back as Error (3).
		/// </summary>
		Failed = Error,
		Failure = Error,
		ValidationCheckFailed = Error,
		INFO = Information,
		Informational = Information,
		Detail = Information,
		ProfileMessage = Information,
		Primary = Information,
		/// <summary>
		/// Operation, Insert and Update are all NotableAction (4), so they cannot be told apart
		/// once stored.
		/// </summary>
		Operation = NotableAction,
		Insert = NotableAction,
		Update = NotableAction,
		/// <summary>
		/// Every name from here to FileSyncPara is ProgressIndicator (5), DATABASE and FILE
		/// included.
		/// </summary>
		Progress = ProgressIndicator,
		SYNC_PROGRESS = ProgressIndicator,
		Running = ProgressIndicator,
		InProgress = ProgressIndicator,
		DATABASE = ProgressIndicator,
		FILE = ProgressIndicator,
		FileSyncPara = ProgressIndicator,
		Complete = Success,
		Completion = Success,
		Synced = Success,
		// The name 026 (Jallavik.Cms.Sync.Client) gives the type.
		StatusError = Error,
	}

	/// <summary>
	/// The primary directions are the powers of two 1, 2 and 4, and the added ones continue with 8,
	/// 16 and 32, so each has its own bit; there is no Flags attribute, so a combined value prints
	/// as a number.
	/// </summary>
	public enum SyncClientSyncDirection
	{
		None = 0,
		Upload = 1,
		Download = 2,
		Bidirectional = 4,
		// The names 026 (Jallavik.Cms.Sync.Client) and 025 give the directions.
		Unknown = None,
		Disabled = None,
		Up = Upload,
		Push = Upload,
		Down = Download,
		Pull = Download,
		From = Download,
		FromRemote = Download,
		/// <summary>
		/// PassiveDown, ForcedPush and PushToParent have the explicit values 8, 16 and 32 and are
		/// new directions, not aliases.
		/// </summary>
		PassiveDown = 8,
		ForcedPush = 16,
		PushToParent = 32,
	}

	public enum SyncConflictType
	{
		Content = 0,
		Folder,
		User,
		Metadata,
		Message,
		// The names 026 and 025 give the types.
		Email = Message,
		/// <summary>
		/// Unknown comes after the alias Email (4) and so is 5.
		/// </summary>
		Unknown,
	}

	/// <summary>
	/// Only upload, download, bidirectional and unspecified, 0 to 3, are distinct; every other name
	/// maps to one of the first three, and none maps to unspecified.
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
		/// <summary>
		/// Source maps to bidirectional but Destination maps to download, so the pair is not
		/// symmetric.
		/// </summary>
		Source = bidirectional,
		Destination = download,
		OneWay = upload,
		RemoteToLocal = download,
		// The names 038 (Jallavik.Sync.Communication) gives the directions.
		Upload = upload,
		UploadOnly = upload,
		Up = upload,
		Local2Remote = upload,
		SourceToDestination = upload,
		Push = upload,
		Send = upload,
		LocalOnly = upload,
		LocalToLocal = upload,
		FromLocal = upload,
		ToRemote = upload,
		Direct = upload,
		Down = download,
		DownloadOnly = download,
		Remote2Local = download,
		DestinationToSource = download,
		Pull = download,
		RemoteOnly = download,
		RemoteServerToLocal = download,
		ToLocal = download,
		Downstream = download,
		/// <summary>
		/// Local maps to download, and Remote, Upstream and Backup map to bidirectional, so a name
		/// here does not predict its direction; check the value.
		/// </summary>
		Local = download,
		BiDirectional = bidirectional,
		Both = bidirectional,
		BothWays = bidirectional,
		BothDirections = bidirectional,
		Synchronize = bidirectional,
		Remote = bidirectional,
		Upstream = bidirectional,
		Backup = bidirectional,
		Outbound = upload,
		PullOnly = download,
		/// <summary>
		/// ForcedPush is upload (0) here, while SyncClientSyncDirection.ForcedPush is 16, so
		/// convert between the two enums by meaning, not by number.
		/// </summary>
		ForcedPush = upload,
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
		/// <summary>
		/// Values run 0 to 7 in order; MetaPath, FilePath and StagingPath alias Metadata (3),
		/// Temporary (2) and ConflictLooser (1).
		/// </summary>
		MetaPath = Metadata,
		FilePath = Temporary,
		StagingPath = ConflictLooser,
	}

	/// <summary>
	/// Values come only from position: SyncInitializing is 0 and each line adds one, so SyncEnded
	/// is 20, SyncFailed is 31 and DownloadHashModeStatistics_Success is 150. Adding or moving a
	/// member before the alias block shifts every later code.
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

		// Codes 038 (Jallavik.Sync.Communication) reports besides the ones above.
		AssetConfigInfoEnded,
		/// <summary>
		/// AssetConfigInfoEnded follows DownloadHashModeStatistics_Success and is 151, so this
		/// member is 152, and the list runs on to UpdatingLoadBalanceConfiguration at 203.
		/// </summary>
		AssetConfigInfoErrored,
		AssetConfigInfoStarted,
		BackupEnded,
		BackupErrored,
		BackupStarted,
		ClassicFileSync_SetUpReplicaLocalComplete,
		ClassicFileSync_SetUpReplicaRemoteComplete,
		ClientSyncRestarted,
		CollectionStart,
		ConfigSettingsPreventsRemotingLoadBalancingESyncCall,
		ContentEntitySyncValidationFailed,
		ContentSyncFailed,
		DBSyncIssue,
		DebugInformation,
		DeltaFileFromServerFinish,
		DependencySyncSkipped,
		ESyncCanceled,
		ESyncRequestReceived,
		EntitySyncIncomplete,
		EsyncBeforeSyncRunCompleted,
		ExecutingESyncServiceLoadBalancerArguments,
		File_Perform_Filtering_By_ExcludeFolders,
		File_Perform_Filtering_By_FileInclusion,
		GETTING_SITE_CONFIG_INFORMATION,
		GenericStatus,
		LEAVING_COLLAB_RESYNC,
		LOAD_BALANCE_MAIN_THREAD_ABORTED,
		LicenseKeyValidationFailed,
		LoadBalanceTriggerFailure,
		/// <summary>
		/// None here is 181, not 0; a default SyncStatusCode is SyncInitializing.
		/// </summary>
		None,
		/// <summary>
		/// Ok is 182, a separate code from the alias Success below, which is SyncEnded (20).
		/// </summary>
		Ok,
		OnAfterESyncRunStartFromLocalEventProcessingFinished,
		OnAfterESyncRunStartFromLocalEventProcessingStarted,
		PROVISIONING_PROGRESS_CHANGED,
		PassingGroupSelectedIdsToSyncingEngine,
		PermissionValidationFailed,
		PostSyncWebsiteLbstatusLBTriggerDone,
		PostSyncWebsiteLbstatusReEnablingLBSkipped,
		ProfileFolderScopeSetButSyncDBNotSet,
		STARTING_COLLAB_RESYNC,
		STARTING_TEMPLATE_FILE_RESYNC,
		STATUS_GET_REMOTE_SERVER_INFO,
		STATUS_GET_REMOTE_SERVER_INFO_END,
		STATUS_GOT_REMOTE_SERVER_INFO,
		ServerDataRetrievalError,
		ServerInformationUpdatesFailed,
		SkippedCallForESyncServiceLoadBalancerArguments,
		StartingContentLoadBalancerCommand,
		SyncConfigurationRun,
		SyncProfileIssue,
		UpdatedServerSyncDetail,
		UpdatingLoadBalanceConfiguration,
		// The names the database sync's data transform code gives two of the codes above.
		StrategyProcessingError = StrategyExecutionError,
		/// <summary>
		/// ProcessingDatabaseChanges carries StrategyExecutionModifiedRows (124), just as
		/// StrategyProcessingError carries StrategyExecutionError (123).
		/// </summary>
		ProcessingDatabaseChanges = StrategyExecutionModifiedRows,
		// The names 038 gives codes above.
		AssetEnded = SyncAssetsEnded,
		/// <summary>
		/// From here every name is an alias of a code above and adds no value; many collapse onto
		/// one, for example End, Success, SyncCompleted and SetSyncAsCompleted all read back as
		/// SyncEnded (20).
		/// </summary>
		AssetErrored = SyncAssetsFailed,
		AssetFolderEnded = SyncAssetLibraryEnded,
		AssetFolderErrored = SyncAssetLibraryFailed,
		AssetFolderStarted = SyncAssetLibraryStarted,
		AssetStarted = SyncAssetsStarted,
		BeginSyncRun = SyncStarted,
		BeginningESyncRun = SyncInitializing,
		ClassicFileSync_CallSyncOrchestratorSync = SyncRunningFileSynchronization,
		ClassicFileSync_SessionProgress = FileSyncProgress,
		CompletedContentDatabaseSync = SyncContentDatabaseCompleted,
		ContentParentFolderDoesNotExistRemotely = ContentFolderParentsDoNotExistInRemoteServer,
		DATABASE_PROGRESS = SyncDatabaseProgress,
		DATA_SYNC_IN_PROGRESS = SyncDatabaseProgress,
		DatabaseEnded = SyncDatabaseEnded,
		DatabaseErrored = SyncDatabaseFailed,
		DatabaseEsyncDirectionRequiredForContentSync = ProfileDirectionIsNotBiDirOrUploadConditionDetected,
		DatabaseStarted = SyncDatabaseStarted,
		DatabaseSyncFailed = SyncDatabaseFailed,
		DatabaseSyncModeRequiredForContentSync = ProfileDoesNotSyncDatabaseConditionDetected,
		DisablingLoadBalancing = StoppingLBServersOnReceivingPeer,
		/// <summary>
		/// ERROR_DURING_COMMUNICATION and the other general failure names in this group, such as
		/// FatalError and GenericError, all carry SyncFailed (31).
		/// </summary>
		ERROR_DURING_COMMUNICATION = SyncFailed,
		ESyncDBEnd = SyncDatabaseEnded,
		ESyncDBError = SyncDatabaseFailed,
		ESyncDBStart = SyncDatabaseStarted,
		ESyncInitialized = SyncInitialized,
		ESyncLBEnd = SyncCheckingLoadBalanceEnd,
		ESyncLBStart = PostSyncLoadBalancerActionsStarted,
		ESyncLBStartSkip = SkippingForcedLBSyncDuringEsync,
		ESyncStarted = SyncStarted,
		EnablingLoadBalancing = StartingLBServersOnReceivingPeer,
		End = SyncEnded,
		EndLoadBalanceSync = SyncCheckingLoadBalanceEnd,
		EndSyncRun = SyncEnded,
		ErrorOccuried = SyncFailed,
		EsyncStarting = SyncInitializing,
		FILESYNC_JUNK_FILES_HANDLER_COMPLETION = JunkFileCleanUpCompleted,
		/// <summary>
		/// FILESYNC_JUNK_FILES_HANDLER_END maps to JunkFileCleanUpStarted (128), and the _START
		/// name maps to JunkFileDetectionStarted (127).
		/// </summary>
		FILESYNC_JUNK_FILES_HANDLER_END = JunkFileCleanUpStarted,
		FILESYNC_JUNK_FILES_HANDLER_START = JunkFileDetectionStarted,
		FatalError = SyncFailed,
		FatalRemoteParentFolderDoesNotExist = FolderParentsDoNotExistInRemoteServer,
		/// <summary>
		/// The File names map to the uploaded-files codes, whereas the Folder names below map to
		/// the custom file sync codes.
		/// </summary>
		FileEnded = SyncUploadedFilesEnded,
		FileErrored = SyncUploadedFilesFailed,
		FileHashUsed = FileSyncUsesHashForChangeDetection,
		FileHashesUsedAsConfigured = FileSyncUsesHashForChangeDetection,
		FileRecycleSyncProcessNotPermanent = FileSyncDoesNotPermanentlyDeleteFiles,
		FileStarted = SyncUploadedFilesStarted,
		FileSyncActualCall = SyncRunningFileSynchronization,
		FileSyncStarted = SyncRunningFileSynchronization,
		FolderEnded = SyncCustomFileSyncEnded,
		FolderErrored = SyncCustomFileSyncFailed,
		FolderStarted = SyncCustomFileSyncStarted,
		GeneralESyncError = SyncFailed,
		GeneralFailure = SyncFailed,
		GeneralSyncErrorOccurred = SyncFailed,
		GenericError = SyncFailed,
		GroupsAfterExecuteSyncCommunication = SyncGroupsCompleted,
		GroupsBeforeExecuteSyncCommunication = SyncGroupsStarted,
		HitException = SyncFailed,
		Initial = SyncInitializing,
		LastSyncRunFailed = SyncFailed,
		LoadBalance = SyncPerformingLoadBalance,
		LoadBalanceConfigured = SyncCheckingLoadBalanceEnd,
		MessengerGenericError = SyncFailed,
		MultisiteEnabledButContentIsNotMultisiteFolder = IsMultiSiteProfileButFolderIsNotInMultisiteConditionDetected,
		NoPermanentDelete = FileSyncDoesNotPermanentlyDeleteFiles,
		PostSyncWebsiteLbstatusLBTriggerStart = PostSyncLoadBalancerActionsStarted,
		PreSyncWebsiteLbstatusLBDisable = PreSyncLoadBalancerActionsStarted,
		RunningContentDBSync = SyncContentDatabaseStarted,
		SYNC_COMPELETED_SUCCESFULLY = SyncEnded,
		SYNC_STARTED = SyncStarted,
		SetSyncAsCompleted = SyncEnded,
		SettingUpLoadBalancing = SyncCheckingLoadBalanceStart,
		SettingUpParams = SyncPreInitialization,
		SiteSyncEnd = SyncEnded,
		SiteSyncStart = SyncStarted,
		SkippingPostSyncLoadBalanceHandling = SkippingForcedLBSyncDuringEsync,
		Start = SyncStarted,
		Started = SyncStarted,
		StartingContentDatabaseSync = SyncContentDatabaseStarted,
		/// <summary>
		/// Success here is SyncEnded (20), while Ok is 182, so the two names do not compare equal.
		/// </summary>
		Success = SyncEnded,
		SyncCompleted = SyncEnded,
		SyncDBError = SyncDatabaseFailed,
		SyncDBRun = SyncDatabaseStarted,
		SyncEntityRunGeneralError = SyncFailed,
		SyncTaskCollectCollectionCompleted = SyncCollectionPackageCompleted,
		SyncTaskCollectCollectionStarted = SyncCollectionPackageStarted,
		SyncTaskCollectContentCompleted = SyncContentPackageCompleted,
		SyncTaskCollectContentStarted = SyncContentPackageStarted,
		SyncTaskCollectFolderCompleted = SyncFolderPackageCompleted,
		SyncTaskCollectFolderStarted = SyncFolderPackageStarted,
		SyncTaskCollectMenuCompleted = SyncMenuPackageCompleted,
		SyncTaskCollectMenuStarted = SyncMenuPackageStarted,
		SyncTaskCollectPackageDefinitionCompleted = SyncPackageDefinitionCompleted,
		SyncTaskCollectPackageDefinitionStarted = SyncPackageDefinitionStarted,
		SyncTaskCollectTaxonomyCompleted = SyncTaxonomyPackageCompleted,
		SyncTaskCollectTaxonomyStarted = SyncTaxonomyPackageStarted,
		SyncTaskCollectTemplateFileCompleted = SyncTemplateFilePackageCompleted,
		SyncTaskCollectTemplateFileStarted = SyncTemplateFilePackageStarted,
		SynchProgress = FileSyncProgress,
		SyncingComplete = SyncEnded,
		SyncingDatabaseInfo = SyncDatabaseRecursiveStarted,
		SyncingFolders = SyncDeterminingFoldersForSync,
		UGCSyncCompleted = SyncUGCCompleted,
		UGCSyncInProgress = SyncUGCStarted,
		UnableToCheckForFolderExistenceRemotely = UnableToCheckForRemoteFolderExistence,
		ValidatingLicenseKeys = PreSyncValidation,
		WorkAreaEnded = SyncWorkareaEnded,
		WorkAreaErrored = SyncWorkareaFailed,
		WorkAreaStarted = SyncWorkareaStarted,
		// The name 026 (Jallavik.Cms.Sync.Client) gives the code it records when the service finds no
		// certificate for the client.
		NoClientWithSameCertificatePath = RemoteServerCertificateNotFound,
	}

	/// <summary>
	/// Only the five EnumMember values 0 to 4 are distinct; every later name is an alias of one of
	/// them.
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
		// The names 038 gives the types (load-balancing syncs among them).
		Basic = Complete,
		FromTheScratch = Complete,
		CommonAssetsIncremental = Complete,
		Sync_Content = Content,
		EsyncSync = Content,
		Sync_Folders = Folder,
		/// <summary>
		/// Both and ShowSyncOptions are MultiSite (3), not a pairing of Content and Folder.
		/// </summary>
		Both = MultiSite,
		ShowSyncOptions = MultiSite,
		Template = File,
		HtmlFilesIncremental = File,
	}

	public enum SyncedPathSource
	{
		Unknown = 0,
		SendingServerPath,
		ReceivingServerPath,
		/// <summary>
		/// UiWorkstation is ReceivingServerPath (2) and Device is SendingServerPath (1).
		/// </summary>
		UiWorkstation = ReceivingServerPath,
		Device = SendingServerPath,
	}

	public enum UpdateOtherScopesFromJallavikScopeExecutionResult
	{
		UnParseable = -25,
		UpdateFailed = -1,
	}

	/// <summary>
	/// Unknown is 0, so a default ValidationResult is neither Pass nor Fail.
	/// </summary>
	public enum ValidationResult
	{
		Unknown = 0,
		Pass,
		Fail,
	}

	/// <summary>
	/// Members count up from Unknown (0) with no explicit values, so
	/// LoadBalancerControlSetDisableProcessCompleted is 17 and the diagnostics sub types run from
	/// Attempt at 18 to UpdateCheckOnly at 34.
	/// </summary>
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
		// The sub types 039's diagnostics events give.
		Attempt,
		AttemptRecoveryOnBadStateScenario,
		CheckFileSystemStatus,
		ConfigurationChangeCheck,
		Disabled,
		/// <summary>
		/// DoWorkStart here is 23, while VisualizedItemType.DoWorkStart is 20, so match the two
		/// enums by name.
		/// </summary>
		DoWorkStart,
		Enabled,
		End,
		FileReadError,
		FileRecoveryCopy,
		GracePeriodCheck,
		LoadBalanceConfigError,
		NoBadStateScenario,
		QueueNotEmpty,
		SyncAborted,
		SyncFinished,
		UpdateCheckOnly,
	}

	/// <summary>
	/// Values follow position: LoadBalancerControlSet is 17, and DoWorkEnd, the first diagnostics
	/// type, is 18, with the list running on to RemoteSync at 33.
	/// </summary>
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
		// The item types 039's diagnostics events give.
		DoWorkEnd,
		DoWorkEvent,
		DoWorkStart,
		EnableOrDisableLoadBalancing,
		ErrorCondition,
		FileWatcher,
		GetListOfFilesMetaData,
		LoadBalanceProgress,
		LoadBalanceQueue,
		LoadBalanceSync,
		LoadBalanceSyncComplete,
		PausedQueue,
		QueueTaskPaused,
		RemoteGetListOfFilesMetaData,
		RemoteSendSyncData,
		RemoteSync,
	}

	/// <summary>
	/// Only two values exist, Debug (0) and Console (1); FileSync, Info, Event and Notification are
	/// all Debug, and ConsoleAndFile is Console.
	/// </summary>
	public enum WriterType
	{
		Debug = 0,
		Console,
		FileSync = Debug,
		// The names 038 gives the writers.
		Info = Debug,
		ConsoleAndFile = Console,
		Event = Debug,
		Notification = Debug,
	}

	/// <summary>
	/// Steps of a request to enable or disable library load balancing, as the load-balance service
	/// reports them to its listeners.
	/// </summary>
	public enum EnableOrDisableLoadBalancingStatus
	{
		Unknown = 0,
		SetLbEnableRequestReceivedOnLbClientSide,
		SetLbDisableRequestReceivedOnLbClientSide,
		SyncLockAcquired,
		StopLoadBalancingInvokeForEnable,
		StopLoadBalancingInvokeForDisable,
		LbEnableProcessedAndFinished,
		LbEnableProcessedButLbNotRunning,
		LbDisableProcessedAndFinished,
		LbRequestResponseReturnedToLbClient,
		/// <summary>
		/// This name also exists in SetLibraryLoadBalancingStatus with the value 5, but here it
		/// counts on to 10, so convert between the two enums by name.
		/// </summary>
		RequestCancelledAsAnotherServerOrCurrentServerIsSyncingSameSetOfFolders,
		/// <summary>
		/// Enabled and Disabled alias LbEnableProcessedAndFinished (6) and
		/// LbDisableProcessedAndFinished (8).
		/// </summary>
		Enabled = LbEnableProcessedAndFinished,
		Disabled = LbDisableProcessedAndFinished,
	}
}

#pragma warning restore 1591
