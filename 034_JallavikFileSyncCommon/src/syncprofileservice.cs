#pragma warning disable 1591

namespace Jallavik.FileSync.Common
{
	using Microsoft.VisualBasic;
	using System;
	using System.Collections.Generic;
	using System.ComponentModel.DataAnnotations;
	using System.Linq;
	using System.Web;
	using System.ServiceModel;
	using System.Xml.Serialization;

	/// <summary>
	/// Profile of a single sync run; the request state is read-only here and can change only
	/// through the three methods below it.
	/// </summary>
	public interface ISyncProfile
	{
		/// <summary>
		/// Null means the intent has not been set.
		/// </summary>
		ESyncIntent? SyncIntent { get; set; }

		string LocalDatabaseVersion { get; set; }

		string RemoteDatabaseVersion { get; set; }

		ESyncRequestState RequestState { get; }

		/// <summary>
		/// The IfNotExists variant below leaves an existing state in place, while this method sets
		/// it without checking.
		/// </summary>
		void InitializeRequestState();

		void InitializeRequestStateIfNotExists();

		void SetRequestState(ESyncRequestState state);

		ConflictResolution ConflictResolutionPolicy { get; set; }

		bool IsLoadBalancedCall { get; set; }

		/// <summary>
		/// Null means it is not known whether the run is scheduled.
		/// </summary>
		bool? IsScheduledSync { get; set; }

		List<SyncDBScope> DBScope { get; set; }

		string PrivateCatalog { get; set; }

		string PublishCatalog { get; set; }

		string RemotePublishCatalog { get; set; }

		string RemotePrivateCatalog { get; set; }

		/// <summary>
		/// Connection strings for the local and remote site databases.
		/// </summary>
		string LocalSiteConnString { get; set; }

		string RemoteSiteConnString { get; set; }

		long RemoteScheduleId { get; set; }

		string SiteUrl { get; set; }

		/// <summary>
		/// Row-version range of the run; the Remote pair covers the remote side.
		/// </summary>
		long MinRowVersion { get; set; }

		long MaxRowVersion { get; set; }

		long MinRemoteRowVersion { get; set; }

		long MaxRemoteRowVersion { get; set; }

		bool IsDownloadUpload { get; set; }

		ConflictResolution ConflictResolutionPolicyUp { get; set; }

		SyncDirection SyncOriginalDirection { get; set; }

		long UserId { get; set; }

		string UserTimeZone { get; set; }

		bool IsRemoteInitialSync { get; set; }

		// A nullable bool is used to track the initial sync status since it might be acceptable to not know immutably if
		// it is an initial sync or not until a DatabaseSync has been executed.
		bool? IsInitialSync { get; set; }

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
		/// This property uses EkFileSyncScopeFilter, while the obsolete interface used
		/// SyncScopeFilter, so code that copies one to the other has to convert the value.
		/// </summary>
		EkFileSyncScopeFilter ScopeFilter { get; set; }

		bool SyncBin { get; set; }

		bool Recursive { get; set; }

		bool IsRemoteSite { get; set; }

		string SourceServerName { get; set; }

		string RemoteServerName { get; set; }

		string WorkareaPath { get; set; }

		string RemoteWorkareaPath { get; set; }

		string AssetLibraryPath { get; set; }

		string RemoteAssetLibraryPath { get; set; }

		string AssetsPath { get; set; }

		string ExternalArgs { get; set; }

		string RemoteAssetsPath { get; set; }

		string PrivateAssetsPath { get; set; }

		string RemotePrivateAssetsPath { get; set; }

		string UploadedFilesPath { get; set; }

		string RemoteUploadedFilesPath { get; set; }

		string UploadedImagesPath { get; set; }

		string RemoteUploadedImagesPath { get; set; }

		/// <summary>
		/// Together with UpdateState this moves state to and from the core-service profile type, so
		/// a field added here has to be handled in both methods.
		/// </summary>
		Jallavik.Cms.CoreService.SyncProfile ToSyncProfileInstance();

		void UpdateState(Jallavik.Cms.CoreService.SyncProfile profile);

		/// <summary>
		/// Clones the profile with the given request state, unlike ICloneable, which takes no
		/// state.
		/// </summary>
		object Clone (ESyncRequestState state);

		//---
		//--- Transitional Code
		//--- The following properties are not true properties and uses of it should be replaced.
		//---

		// Pertain to sendign/receiving in a REQ/RES.
		// Probably invariant for REQ/RES

		string SyncSendingServerName { get; }

		/// <summary>
		/// These members have getters only; which server sends and which receives depends on
		/// whether the call is a REQ or a RES.
		/// </summary>
		string SyncSendingSitePhysicalPath { get; }

		string SyncReceivingServerName { get; }
		string SyncReceivingSitePhysicalPath { get; }
	}

	/// <summary>
	/// Adds the per-area Sync flags and the folder and load-balancing helpers to the profile.
	/// </summary>
	public interface ISyncProfileActions: ISyncProfile
	{
        //--- Obtains syncing folders based on the current state.
        List<SyncingFolderPath> GetSyncingFolderPaths (List<FolderToSync> foldersSynced);

		bool AllowFileLoadBalancingOnRemoteServersDuringESync();
		/// <summary>
		/// With the default of false, more than the configuration may be checked; passing true
		/// limits the check to configuration.
		/// </summary>
		bool ConfigurationAllowsFileLoadBalancingOnRemoteServersDuringESync(bool onlyCheckConfiguration = false);

		//--- Properties
		bool SyncWorkArea { get; set; }
		bool SyncUploadedFiles { get; set; }
		bool SyncUploadedImages { get; set; }
		bool SyncAssets { get; set; }
		bool SyncPrivateAssets { get; set; }
		bool SyncTemplates { get; set; }

		bool SyncDatabase { get; set; }
		bool SyncAssetLibrary { get; set; }

		/// <summary>
		/// The copy is made with the given request state.
		/// </summary>
		BasicSyncProfile GetBasicSyncProfileCopy (ESyncRequestState state);

		/// <summary>
		/// Reports whether the profile syncs files.
		/// </summary>
		bool SyncsFiles();

		//---
		//--- Gets the object with the LB-related properties
		LoadBalancingProfile GetLoadBalancingProfile(List<FolderToSync> foldersSynced =  null);
	}

	/// <summary>
	/// Holds the sending and receiving sides of a load-balanced call; for a RES the two sides are
	/// the REQ values swapped.
	/// </summary>
	public interface ILoadBalancingProfile
	{
		/// <summary>
		/// Returns true if received via Load Balancer POST.
		/// </summary>
		bool IsFromRemoteLoadBalancer ();

		/// <summary>
		/// In the REQ/RES pattern, a call to RES from an ESync is such when the request needs file sync (EStateFileLoadBalancerSyncRequired).
		/// </summary>
		bool IsFromESyncCall ();

		string GetFilesBeingSent ();

		string GetSendingServerName();

		string GetReceivingServerName();

		//--- REQ
		//---
		//--- If the request is from the intiator of the original Load Balancer request, 
		//--- sync from there to the remote end point.
		//--- This object thus and profile will have its sending server as the originator and
		//--- receiving server as the its peer further remote to the originator.
		//--- This propety will then apply to the object.

		//--- RES
		//---
		//--- If the request is from the point immediately further remote to the 
		//--- originator of the original request, then this object will have its
		//--- sending server will the point immediately further remote and
		//--- receiving server as the originator.
		//--- The properties here will then look like the inverse of that above.

		string SyncSendingServerName { get; set; }
		string SyncReceivingServerName { get; set; }
		/// <summary>
		/// Folders synced between the sending and receiving server above.
		/// </summary>
		List<SyncingFolderPath> SyncingFolders { get; set; }
		string SyncSendingSitePhysicalPath { get; set; }
		string SyncReceivingSitePhysicalPath { get; set; }

		//---
		//--- These are for form the REQ and RES bodies of the Load Balanced calls
		//---
		string LBWorkQueueSendingServerName { get; set; }
		/// <summary>
		/// These fields make up the REQ and RES bodies and are separate from the Sync properties
		/// above.
		/// </summary>
		string LBWorkQueueReceivingServerName { get; set; }
		List<string> LBWorkQueueUniqueFolders { get; set; }

	}

	//---
	//--- Services Result Interface
	//--- combine them all to make sure they all have the following properties.
	//---

	public interface IPagedResult
	{
		/// <summary>
		/// Paged results report whether more items remain, the ids removed, and a version for the
		/// next request.
		/// </summary>
		bool MoreItemsAvailable { get; set; }
		List<Guid> RemovedItems { get; set; }
		long Version { get; set; }
	}
}


#pragma warning restore 1591
