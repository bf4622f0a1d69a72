/*
 * Declares the contract for a sync communication schedule service. Clients reach it through the
 * endpoint named by ConfigurationName, and it uses its own XML Namespace. Ten operations come in
 * pairs, one named with an 861 suffix and one without, and the two in each pair take different
 * parameter types. Operations marked IsOneWay return as soon as the message is sent, so no result
 * and no service fault ever reaches the caller; the others block until the reply arrives. The
 * ServiceKnownType lists name the extra types the serializer must recognize in a given operation's
 * messages.
 */
namespace Jallavik.Cms.Sync.Client.SyncCommunicationScheduleServiceReference
{
	using System;
	using System.Data;
	using Jallavik.Cloud.Common;
	using Jallavik.FileSync.Common;
	
	
	/// <remarks/>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[global::System.ServiceModel.ServiceContractAttribute(
		Namespace="http://jallavik.com/synccommunicationservice", 
		ConfigurationName="SyncCommunicationScheduleServiceReference.SyncCommunicationSchedule")]
	public interface SyncCommunicationSchedule
	{
		/// <summary>
		/// One-way: the call returns once the SyncProfileActions message is sent, so the caller
		/// never learns whether the sync succeeded; MultiSiteSyncParameters is listed as a known
		/// type.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			IsOneWay=true, 
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/Synchronize861")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
		void Synchronize861(Jallavik.FileSync.Common.SyncProfileActions profileActions);
		
		/// <summary>
		/// Request-reply partner of Synchronize861; the serializer also accepts
		/// SyncMultiSiteParameters and SyncFileParameters in this message because both are listed
		/// as known types.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/Synchronize", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeResponse")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
		void Synchronize(Jallavik.FileSync.Common.SyncParameters syncParams);
		
		/// <summary>
		/// One-way, and it has no 861 partner; the TemplateFileSyncEnvelope is the whole request.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			IsOneWay=true, 
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeTemplateFiles")]
		void SynchronizeTemplateFiles(TemplateFileSyncEnvelope parameters);
		
		/// <summary>
		/// Blocking file sync taking SyncFileParameters; unlike the one-way calls, a service fault
		/// here reaches the caller.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFile", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFileResponse")]
		void SynchronizeFile(Jallavik.FileSync.Common.SyncFileParameters syncFileParams);
		
		/// <summary>
		/// Takes a site path and a site name and blocks until the service answers with a bool.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsSyncInProgress", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsSyncInProgressResponse")]
		bool IsSyncInProgress(string sitePath, string siteName);
		
		/// <summary>
		/// One-way envelope form, paired with SynchronizeContent below.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			IsOneWay=true, 
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeContent861")]
		void SynchronizeContent861(Jallavik.FileSync.Common.ContentSyncEnvelope envelope);
		
		/// <summary>
		/// Request-reply form taking SyncContentParameters; unlike Synchronize, it lists no
		/// ServiceKnownType on the operation.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeContent", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeContentResponse")]
		void SynchronizeContent(Jallavik.FileSync.Common.SyncContentParameters syncContentParams);
		
		/// <summary>
		/// One-way folder sync that sends a FolderSyncEnvelope and gets nothing back.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			IsOneWay=true, 
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFolder861")]
		void SynchronizeFolder861(Jallavik.FileSync.Common.FolderSyncEnvelope envelope);
		
		/// <summary>
		/// Blocking folder sync taking SyncFolderParameters, so failures come back to the caller.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFolder", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFolderResponse")]
		void SynchronizeFolder(Jallavik.FileSync.Common.SyncFolderParameters syncFolderParams);
		
		/// <summary>
		/// One-way multi-site sync; here MultiSiteSyncParameters is the declared parameter type
		/// itself rather than a listed known type.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			IsOneWay=true, 
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeMultiSite861")]
		void SynchronizeMultiSite861(Jallavik.FileSync.Common.MultiSiteSyncParameters parameters);
		
		/// <summary>
		/// Blocking multi-site sync taking SyncMultiSiteParameters.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeMultiSite", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeMultiSiteResponse")]
		void SynchronizeMultiSite(Jallavik.FileSync.Common.SyncMultiSiteParameters syncMultiSiteParams);
		
		/// <summary>
		/// One-way package sync with no 861 partner; MultiSiteSyncParameters is listed as a known
		/// type for this message.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			IsOneWay=true, 
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizePackage")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
		void SynchronizePackage(PackageSyncEnvelope envelope);
		
		/// <summary>
		/// Unlike the site service's IsSyncable, this one takes remoteUrl and siteAddress in
		/// addition to the connection string and site path.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsSyncable", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsSyncableResponse")]
		bool IsSyncable(string remoteUrl, string connectionString, string siteAddress, string sitePath);
		
		/// <summary>
		/// Returns a list of RemoteSiteConfigurationData for the given remoteUrl and siteAddress.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetAllCMSSitesInformation", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetAllCMSSitesInformationResponse")]
		System.Collections.Generic.List<Jallavik.FileSync.Common.RemoteSiteConfigurationData> GetAllCMSSitesInformation(
			string remoteUrl, 
			string siteAddress);
		
		/// <summary>
		/// Takes no input and returns a list of strings.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetRemoteClients", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetRemoteClientsResponse")]
		System.Collections.Generic.List<string> GetRemoteClients();
		
		/// <summary>
		/// Same four-string input, in the same order, as IsSyncable, and also returns a bool.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/AreYouMultisite", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/AreYouMultisiteResponse")]
		bool AreYouMultisite(string remoteUrl, string connectionString, string siteAddress, string sitePath);
		
		/// <summary>
		/// Here siteAddress comes before remoteUrl, the opposite of the other operations that take
		/// both, so positional callers must follow this order; it returns an Int64.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/UpdateRemoteRelationshipData", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/UpdateRemoteRelationshipDataResponse")]
		System.Int64 UpdateRemoteRelationshipData(
			Jallavik.FileSync.Common.RemoteRelationshipData relationshipData, 
			string siteAddress, 
			string remoteUrl);
		
		/// <summary>
		/// Takes remoteUrl, siteAddress, remotePath and syncId and returns a list of
		/// SyncStatusInfo.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetCurrentSyncStatus", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetCurrentSyncStatusResponse")]
		System.Collections.Generic.List<Jallavik.FileSync.Common.SyncStatusInfo> GetCurrentSyncStatus(
			string remoteUrl, 
			string siteAddress, 
			string remotePath, 
			string syncId);
		
		/// <summary>
		/// isRemote is sent to the service as a flag alongside serverUrl and siteAddress.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetAllRemoteCMSSitesInformation", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetAllRemoteCMSSitesInformationResponse")]
		System.Collections.Generic.List<Jallavik.FileSync.Common.RemoteSiteConfigurationData> GetAllRemoteCMSSitesInformation(
			string serverUrl, 
			string siteAddress, 
			bool isRemote);
		
		/// <summary>
		/// Same result type as GetCurrentSyncStatus, but the call sends no remote URL or remote
		/// path.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetRemoteSyncStatus", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetRemoteSyncStatusResponse")]
		System.Collections.Generic.List<Jallavik.FileSync.Common.SyncStatusInfo> GetRemoteSyncStatus(
			string siteAddress, 
			string sitePath, 
			string syncId);
		
		/// <summary>
		/// Returns two DataSets in one reply: MessageParameter names the return value localChanges
		/// on the wire and the out parameter remoteChanges.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPreviewData861", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPreviewData861Resp" +
				"onse")]
		[return: global::System.ServiceModel.MessageParameterAttribute(Name="localChanges")]
		System.Data.DataSet GetPreviewData861(
			[global::System.ServiceModel.MessageParameterAttribute(Name="remoteChanges")] out System.Data.DataSet remoteChanges, 
			Jallavik.FileSync.Common.PreviewSyncParameters parameters);
		
		/// <summary>
		/// Same two-DataSet shape; the out parameter has no MessageParameter, so its wire name
		/// defaults to the parameter name remoteChanges, the same name as in the 861 form.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPreviewData", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPreviewDataRespons" +
				"e")]
		[return: global::System.ServiceModel.MessageParameterAttribute(Name="localChanges")]
		System.Data.DataSet GetPreviewData(
			out System.Data.DataSet remoteChanges, 
			Jallavik.FileSync.Common.SyncPreviewParameters syncPreviewParams);
		
		/// <summary>
		/// Returns an Int64 for a BasicSyncProfile; three types are listed as known types for this
		/// message.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunDCC861", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunDCC861Response")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.PreviewSyncParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncProfileActions))]
		System.Int64 RunDCC861(Jallavik.FileSync.Common.BasicSyncProfile profile);
		
		/// <summary>
		/// Declared with SyncCommonParams, and six parameter types are listed as known types, so
		/// the serializer accepts any of them in this message.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunDCC", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunDCCResponse")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncContentParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFolderParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncPreviewParameters))]
		System.Int64 RunDCC(Jallavik.FileSync.Common.SyncCommonParams syncPreviewParams);
		
		/// <summary>
		/// A bool check with the same four-string input order as IsSyncable.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsAllToAll", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsAllToAllResponse")]
		bool IsAllToAll(
			string remoteUrl, 
			string connectionString, 
			string siteAddress, 
			string sitePath);
		
		/// <summary>
		/// Returns a dictionary whose values are string-to-string dictionaries; the three preview
		/// operations below return the same nested type.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetFilePreview861", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetFilePreview861Resp" +
				"onse")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
		System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> 
			GetFilePreview861(Jallavik.FileSync.Common.SyncProfileActions profileActions);
		
		/// <summary>
		/// SyncParameters form; its ReplyAction is one constant split over two lines and joined at
		/// compile time.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetFilePreview", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetFilePreviewRespon" +
				"se")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
		System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> 
			GetFilePreview(Jallavik.FileSync.Common.SyncParameters syncParams);
		
		/// <summary>
		/// The two multi-site file preview forms each declare their own parameter type directly and
		/// list no known types.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetMultiSiteFilePreview861", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetMultiSiteFilePrev" +
				"iew861Response")]
		System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> 
			GetMultiSiteFilePreview861(Jallavik.FileSync.Common.MultiSiteSyncParameters parameters);
		
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetMultiSiteFilePreview", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetMultiSiteFilePrevi" +
				"ewResponse")]
		System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> 
			GetMultiSiteFilePreview(Jallavik.FileSync.Common.SyncMultiSiteParameters syncParams);
		
		/// <summary>
		/// Returns a SyncPreviewState for a ContentSyncEnvelope.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetContentSyncPreview861", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetContentSyncPrevie" +
				"w861Response")]
		Jallavik.FileSync.Common.SyncPreviewState GetContentSyncPreview861(Jallavik.FileSync.Common.ContentSyncEnvelope envelope);
		
		/// <summary>
		/// Gives the same SyncPreviewState result, but from SyncContentParameters.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetContentSyncPreview", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetContentSyncPrevie" +
				"wResponse")]
		Jallavik.FileSync.Common.SyncPreviewState GetContentSyncPreview(Jallavik.FileSync.Common.SyncContentParameters syncParams);
		
		/// <summary>
		/// Package preview; like SynchronizePackage it has no 861 partner and takes the same
		/// envelope type.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPackageSyncPreview", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPackageSyncPrevie" +
				"wResponse")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
		Jallavik.FileSync.Common.SyncPreviewState GetPackageSyncPreview(PackageSyncEnvelope envelope);
		
		/// <summary>
		/// Takes SyncProfileActions together with a CloudCommandType and a ProfileType;
		/// request-reply, so it blocks for the reply.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/CloudDeployment", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/CloudDeploymentRespo" +
				"nse")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
		void CloudDeployment(
			Jallavik.FileSync.Common.SyncProfileActions profileActions, 
			CloudCommandType commandType, 
			Jallavik.FileSync.Common.ProfileType type);
		
		/// <summary>
		/// 861 form, taking SyncProfileActions and a CloudCommandType.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunAzureServiceCommand861", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunAzureServiceCo" +
				"mmand861Response")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
		void RunAzureServiceCommand861(
			Jallavik.FileSync.Common.SyncProfileActions profileActions, 
			CloudCommandType commandType);
		
		/// <summary>
		/// SyncParameters form; it lists the same two known types as Synchronize.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunAzureServiceCommand", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunAzureServiceComman" +
				"dResponse")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
		void RunAzureServiceCommand(
			Jallavik.FileSync.Common.SyncParameters syncParams, 
			CloudCommandType commandType);
		
		/// <summary>
		/// Takes a list of parent folder ids and a BasicSyncProfile and returns a single status
		/// list; the proxy interface's method of the same name takes the same two parameters.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPeerServerParentFolderS" +
				"tatus", 
			ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPeerServerParentFol" +
				"derStatusResponse")]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.PreviewSyncParameters))]
		[global::System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncProfileActions))]
		System.Collections.Generic.List<Jallavik.FileSync.Common.PeerServerParentFolderStatus> GetPeerServerParentFolderStatus(
			System.Collections.Generic.List<System.Int64> parentFolderIds, 
			Jallavik.FileSync.Common.BasicSyncProfile profile);
	}
}
