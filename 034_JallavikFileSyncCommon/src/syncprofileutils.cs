/*
 * Declares the older profile interfaces, both marked Obsolete so any use draws a compiler warning.
 * ISyncCommonParams holds the shared settings of a sync run, and IFileSyncParams adds per-area
 * sync switches and a factory for a base copy. Most of their members have the same names as those
 * in ISyncProfile and ISyncProfileActions.
 */
#pragma warning disable 1591

namespace Jallavik.FileSync.Common
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel.DataAnnotations;
	using System.Xml.Serialization;

	/// <summary>
	/// ICloneable requires a Clone that takes no arguments, unlike ISyncProfile's Clone, which
	/// takes a request state.
	/// </summary>
	[Obsolete("Use ISyncProfile instead.")]
	public interface ISyncCommonParams: ICloneable
	{
		ConflictResolution ConflictResolutionPolicy { get; set; }
		bool IsLoadBalancedCall { get; set; }
		/// <summary>
		/// A plain bool, where ISyncProfile has the nullable IsScheduledSync, so an unknown state
		/// cannot be held here.
		/// </summary>
		bool IsScheduledCall { get; set; }
		List<SyncDBScope> DBScope { get; set; }
		/// <summary>
		/// LocalSiteName and RemoteSiteName have no member of the same name in ISyncProfile.
		/// </summary>
		string LocalSiteName { get; set; }
		string PrivateCatalog { get; set; }
		string PublishCatalog { get; set; }
		string RemotePublishCatalog { get; set; }
		string RemotePrivateCatalog { get; set; }
		string RemoteSiteName { get; set; }
		long RemoteScheduleId { get; set; }
		string SiteUrl { get; set; }
		long MinRowVersion { get; set; }
		long MaxRowVersion { get; set; }
		long MinRemoteRowVersion { get; set; }
		long MaxRemoteRowVersion { get; set; }
		bool IsDownloadUpload { get; set; }
		ConflictResolution ConflictResolutionPolicyUp { get; set; }
		SyncDirection SyncOriginalDirection { get; set; }
		long UserId { get; set; }
		bool IsRemoteInitialSync { get; set; }
		bool IsDestination { get; set; }
		bool IsSiteLoadBalanced { get; set; }
		bool IsRemoteSiteLoadBalanced { get; set; }
		bool ForcePreInit { get; set; }
		DateTime SyncStartTime { get; set; }
		string WebSitePath { get; set; }
		string RemoteWebSitePath { get; set; }
		string SitePath { get; set; }
		string RemoteSitePath { get; set; }
		string SyncID { get; set; }
		string RemoteUrl { get; set; }


		bool PreviewMode { get; set; }
		SyncDirection SyncDirection { get; set; }
		/// <summary>
		/// Typed SyncScopeFilter, whereas ISyncProfile uses EkFileSyncScopeFilter.
		/// </summary>
		SyncScopeFilter ScopeFilter { get; set; }
		bool SyncBin { get; set; }
		bool Recursive { get; set; }
		bool IsRemoteSite { get; set; }
		/// <summary>
		/// Named SourceAddress and RemoteAddress here; ISyncProfile has SourceServerName and
		/// RemoteServerName instead.
		/// </summary>
		string SourceAddress { get; set; }
		string RemoteAddress { get; set; }
		string WorkareaPath { get; set; }
		string RemoteWorkareaPath { get; set; }
		string AssetLibraryPath { get; set; }
		string RemoteAssetLibraryPath { get; set; }
		string AssetsPath { get; set; }
		string RemoteAssetsPath { get; set; }
		string PrivateAssetsPath { get; set; }
		string RemotePrivateAssetsPath { get; set; }
		string UploadedFilesPath { get; set; }
		string RemoteUploadedFilesPath { get; set; }
		string UploadedImagesPath { get; set; }
		string RemoteUploadedImagesPath { get; set; }
	}

	[Obsolete("Use ISyncProfileActions instead.")]
	public interface IFileSyncParams : ISyncCommonParams, ICloneable
	{
		bool SyncWorkArea { get; set; }
		bool SyncUploadedFiles { get; set; }
		bool SyncUploadedImages { get; set; }
		bool SyncAssets { get; set; }
		bool SyncPrivateAssets { get; set; }
		bool SyncTemplates { get; set; }
		bool SyncDatabase { get; set; }
		bool SyncAssetLibrary { get; set; }
		/// <summary>
		/// Returns SyncCommonParams, while ISyncProfileActions offers GetBasicSyncProfileCopy,
		/// which takes a request state.
		/// </summary>
		SyncCommonParams GetNewBaseInstance();
	}
}

#pragma warning restore 1591
