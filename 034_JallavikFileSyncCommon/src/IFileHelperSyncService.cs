#pragma warning disable 1591

namespace Jallavik.FileSync.Common
{
	using System.ComponentModel.DataAnnotations;
	using System.Linq;
	using System.ServiceModel;
	using System.Web;

	using Microsoft.Synchronization;
	using System.Xml.Serialization;

	/// <summary>
	/// Declaring hub contract
	/// </summary>
	[ServiceContract (Namespace = "http://jallavik.com/filehelpersyncservice")]
	//--- By having known known types with sync services, can pass these derived type through the service
	[ServiceKnownType (typeof (Microsoft.Synchronization.Extended.SyncId))]
	[ServiceKnownType (typeof (BasicSyncProfile))]
	//--- Additions below are to support the parent classed getting known types from the derived class
	[ServiceKnownType (typeof (Microsoft.Synchronization.Extended.SyncIdFormatGroup))]
	[ServiceKnownType (typeof (Microsoft.Synchronization.SyncIdFormatGroup))]
	[ServiceKnownType (typeof (Microsoft.Synchronization.SyncId))]
	public interface IFileHelperSyncService
	{
		/// <summary>
		/// DownloadStream takes a request and returns info, and UploadStream takes info and returns
		/// a request, so the same two message types travel in both directions and changing either
		/// one changes both operations.
		/// </summary>
		[OperationContract]
		FileSyncServiceDownloadInfo DownloadStream(FileSyncServiceDownloadRequest request);

		/// <summary>
		/// Any type sent through these operations as a base type must be in the known-type list
		/// above, or WCF cannot deserialize it.
		/// </summary>
		[OperationContract]
		FileSyncServiceDownloadRequest UploadStream(FileSyncServiceDownloadInfo request);

	}
}

#pragma warning restore 1591
