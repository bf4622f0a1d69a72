/*
 * Enumerations that the file sync code shares: the folder or kind of file a sync targets, CMS
 * releases, functions that depend on the site version, conflict policies for file and CMS syncs,
 * filter kinds, file sync options and skip reasons. Data contracts send members marked EnumMember
 * by name, so renaming one changes what goes over the wire. A member with no explicit value takes
 * the previous member's value plus one. Inserting a member in the middle therefore shifts the
 * number of every member after it, which matters wherever a value is stored or cast as an integer.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>The site folder (or kind of file) a file sync works on.</summary>
    [DataContract]
    public enum FolderToSync
    {
        /// <summary>
        /// None is 0, so a FolderToSync field that was never set reads as None, not UnSpecified.
        /// </summary>
        [EnumMember] None = 0,
        [EnumMember] UnSpecified,
        [EnumMember] FolderUnknown,
        [EnumMember] SitePath,
        [EnumMember] RootFolder,
        [EnumMember] VirtualDirectoryPath,
        /// <summary>
        /// WorkArea, Workarea and Workareas are separate members with values 6, 7 and 8, so a
        /// comparison matches only the exact member.
        /// </summary>
        [EnumMember] WorkArea,
        [EnumMember] Workarea,
        [EnumMember] Workareas,
        [EnumMember] WorkAreaDir,
        [EnumMember] WorkareaFile,
        [EnumMember] Templates,
        [EnumMember] TemplatesDir,
        [EnumMember] TemplateFile,
        /// <summary>
        /// UploadedImages and Uploadedimages differ only in case and are separate values, 14 and
        /// 15.
        /// </summary>
        [EnumMember] UploadedImages,
        [EnumMember] Uploadedimages,
        [EnumMember] UploadedImagesDir,
        [EnumMember] UploadedFiles,
        [EnumMember] UploadedFilesDir,
        [EnumMember] UploadedFilesOrImages,
        [EnumMember] Assets,
        [EnumMember] AssetsDir,
        [EnumMember] Assets_Other,
        [EnumMember] AssetLibrary,
        [EnumMember] AssetFolder,
        [EnumMember] AssetFile,
        [EnumMember] AssetConfigInfo,
        [EnumMember] AssetsOrPrivateAssets,
        [EnumMember] AssetTemplateStockImageLibrary,
        [EnumMember] MiscAssetTemplateStockFileLibrary,
        [EnumMember] ManagedAssetFile,
        [EnumMember] StandardAssetFile,
        [EnumMember] PrivateAssets,
        [EnumMember] PrivateAsset,
        [EnumMember] PrivateAssetFile,
        [EnumMember] PrivateRootAssetsDir,
        [EnumMember] SitePrivateAssets,
        [EnumMember] PrivateFiles,
        [EnumMember] PublicFiles,
        [EnumMember] Files,
        [EnumMember] Folders,
        [EnumMember] SyncFile,
        [EnumMember] Library,
        [EnumMember] IdentifiedLibrary,
        [EnumMember] DocumentLibrary,
        [EnumMember] ImageLibrary,
        [EnumMember] ImageFile,
        [EnumMember] Images,
        [EnumMember] ThumbnailImage,
        [EnumMember] Quicklinks,
        [EnumMember] FolderQuicklinkLibrary,
        [EnumMember] Content,
        [EnumMember] ContentDesigner,
        [EnumMember] NotApplicableAsContentBlock,
        [EnumMember] Custom,
        [EnumMember] CustomFolders,
        [EnumMember] BackupFolder,
        [EnumMember] DbDevices,
        [EnumMember] String
    }

    /// <summary>
    /// The CMS release of a site, in release order (CmsVersionParser maps version strings onto it).
    /// </summary>
    [DataContract]
    public enum CmsVersion
    {
        /// <summary>
        /// Values rise in declaration order, from Unknown at 0 to Cms901 at 14, so any less-than or
        /// greater-than comparison follows the order of this list.
        /// </summary>
        [EnumMember] Unknown = 0,
        [EnumMember] PreV85,
        [EnumMember] V85,
        [EnumMember] V86,
        [EnumMember] V86JalvaviaFP1,
        [EnumMember] V86JalvaviaFP2,
        [EnumMember] V86JalvaviaFP3,
        [EnumMember] V86JalvaviaFP4,
        [EnumMember] V86JalvaviaFP5,
        [EnumMember] V86JalvaviaFP6,
        [EnumMember] PostV86JalvaviaFP6,
        [EnumMember] V861,
        [EnumMember] V862,
        [EnumMember] Phoenix,
        [EnumMember] Cms901
    }

    /// <summary>Functions whose presence depends on the site version (EWSCompatibilityHelper).</summary>
    public enum EWSFunctionality
    {
        /// <summary>
        /// No member has an explicit value and the enum is not a data contract, so
        /// ScopeModelBasedDBSync is 0 and is the value of an unset field.
        /// </summary>
        ScopeModelBasedDBSync,
        DeletePropagationInFilteredDBSync,
        SyncQueue,
        VER820,
        DbSyncContentLanguages,
        DbSyncTracking,
        Approval,
        CmsVersion902,
        ContentPreview,
        DBSync,
        IntelligenceRelatedContentRule,
        LocalStageSync,
        LocalizationTracking,
        ParallelDeltaProcessing,
        QUEUING,
        ShadowTable,
        SyncScopes,
        SyncServicesEng41985,
        Tracking,
        TrackingTables,
        XMLConfiguration,
        v85EWS
    }

    /// <summary>How a file sync resolves a conflict.</summary>
    [DataContract]
    public enum ConflictResolution
    {
        /// <summary>
        /// UnSpecified, None and Undefined are three distinct values, 0, 1 and 2, and an unset
        /// field is UnSpecified.
        /// </summary>
        [EnumMember] UnSpecified = 0,
        [EnumMember] None,
        [EnumMember] Undefined,
        [EnumMember] ApplicationDefined,
        [EnumMember] SourceWins,
        [EnumMember] DestinationWins,
        [EnumMember] SourceAlwaysWins,
        [EnumMember] LocalWins,
        [EnumMember] RemoteWins,
        [EnumMember] ServerWins,
        [EnumMember] KeepBoth,
        [EnumMember] Force,
        [EnumMember] Ignore
    }

    /// <summary>How a CMS sync profile resolves a conflict.</summary>
    [DataContract]
    public enum CmsConflictResolutionPolicy
    {
        /// <summary>
        /// The numbers differ from ConflictResolution: SourceWins is 2 here and 4 there, so a
        /// numeric cast between the two enums does not keep the meaning.
        /// </summary>
        [EnumMember] None = 0,
        [EnumMember] ApplicationDefined,
        [EnumMember] SourceWins,
        [EnumMember] DestinationWins,
        [EnumMember] KeepBoth,
        [EnumMember] LastWriteWins,
        [EnumMember] PreferLocal,
        [EnumMember] PreferRemote,
        [EnumMember] RemoteAlwaysWins,
        [EnumMember] SiteAWins,
        [EnumMember] SiteBWins,
        [EnumMember] CreateNewContent
    }

    /// <summary>Include or exclude, for a legacy sync filter.</summary>
    public enum FilterType
    {
        /// <summary>
        /// None is 0 and is the value of an unset FilterType field.
        /// </summary>
        None = 0,
        Include,
        Exclude
    }

    /// <summary>
    /// The file sync options, numbered like the options of both file sync providers
    /// (FileSyncTranslator casts between them).
    /// </summary>
    [Flags]
    public enum EkFileSyncOptions : uint
    {
        /// <summary>
        /// Each option is a single bit, so RecycleDeletedFiles | CompareFileStreams is 4 + 32 = 36.
        /// No member uses the value 1.
        /// </summary>
        None = 0,
        ExplicitDetectChanges = 2,
        RecycleDeletedFiles = 4,
        RecyclePreviousFileOnUpdates = 8,
        RecycleConflictLoserFiles = 16,
        CompareFileStreams = 32,
        RecycleOverwrittenFiles = 64
    }

    /// <summary>Why a file sync skipped a change, numbered like both providers' skip reasons.</summary>
    public enum FileSyncSkipReason
    {
        /// <summary>
        /// The explicit values 0 to 3 pin the numbering, so inserting a member cannot shift the
        /// value of an existing one.
        /// </summary>
        Unknown = 0,
        UnreadableFile = 1,
        ApplicationRequest = 2,
        ForceError = 3
    }
}
