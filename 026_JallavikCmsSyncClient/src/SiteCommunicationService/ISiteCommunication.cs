/*
 * Declares the service contract a client uses to reach a site communication service over WCF. Its
 * operations cover site and server information queries, server info updates, load-balance sync
 * calls, remote relationship updates and sync status lookups. No operation is one-way, so every
 * call blocks until the reply arrives, and a service fault comes back to the caller as an
 * exception even when the method returns void. ConfigurationName ties the contract to the client
 * endpoint entry of that name in configuration. The service matches each call on its Action
 * string, not on the method name.
 */
namespace Jallavik.Cms.Sync.Client.SiteCommunicationService
{
	using System;
	using Jallavik.FileSync.Common;
	
	
	/// <remarks/>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[global::System.ServiceModel.ServiceContractAttribute(
		ConfigurationName="SiteCommunicationService.ISiteCommunication")]
	public interface ISiteCommunication
	{
		/// <summary>
		/// Takes only the calling server's name and returns a list of SiteConfigurationData
		/// records.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/GetAllCMSSitesSecuredInformation", 
			ReplyAction="http://tempuri.org/ISiteCommunication/GetAllCMSSitesInformationSecuredResponse")]
		System.Collections.Generic.List<Jallavik.FileSync.Common.SiteConfigurationData> GetAllCMSSitesInformationSecured(string callingServerName);
		
		/// <summary>
		/// Single-site form of the call above: siteName and sitePath pick the site, and one
		/// SiteConfigurationData comes back.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/GetCMSSiteInformationSecured", 
			ReplyAction="http://tempuri.org/ISiteCommunication/GetCMSSiteInformationSecuredResponse")]
		Jallavik.FileSync.Common.SiteConfigurationData GetCMSSiteInformationSecured(
			string callingServerName, 
			string siteName, 
			string sitePath);
		
		/// <summary>
		/// Returns SyncServerInfo for a connection string and site path; isLocal and the
		/// SyncDirection are passed to the service as given.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/GetServerInfoSecured", 
			ReplyAction="http://tempuri.org/ISiteCommunication/GetServerInfoSecuredResponse")]
		Jallavik.FileSync.Common.SyncServerInfo GetServerInfoSecured(
			string callingServerName, 
			string connectionString, 
			bool isLocal, 
			Jallavik.FileSync.Common.SyncDirection direction,
			string sitePath);
		
		/// <summary>
		/// Sends one SyncServerInfo under a Guid requestId that the caller chooses.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/UpdateServerInfo", 
			ReplyAction="http://tempuri.org/ISiteCommunication/UpdateServerInfoResponse")]
		void UpdateServerInfo(System.Guid requestId, Jallavik.FileSync.Common.SyncServerInfo serverInfo);
		
		/// <summary>
		/// List form of UpdateServerInfo: two SyncServerInfo lists, serverInfoList and
		/// updatedServers, travel in one request together with two plain strings.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/UpdateServerInfoList", 
			ReplyAction="http://tempuri.org/ISiteCommunication/UpdateServerInfoListResponse")]
		void UpdateServerInfoList(
			System.Guid requestId, 
			System.Collections.Generic.List<Jallavik.FileSync.Common.SyncServerInfo> serverInfoList, 
			string serverInfo, 
			string senderInfo, 
			System.Collections.Generic.List<Jallavik.FileSync.Common.SyncServerInfo> updatedServers);
		
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/IsTimeSynced", 
			ReplyAction="http://tempuri.org/ISiteCommunication/IsTimeSyncedResponse")]
		void IsTimeSynced(System.DateTime myTime);
		
		/// <summary>
		/// requestId is a nullable Guid, so a call may send no id at all.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/GetLoadBalanceSyncStatus", 
			ReplyAction="http://tempuri.org/ISiteCommunication/GetLoadBalanceSyncStatusResponse")]
		Jallavik.FileSync.Common.LoadBalanceSyncStatus GetLoadBalanceSyncStatus(System.Nullable<System.Guid> requestId);
		
		/// <summary>
		/// IsSyncable, AreYouMultisite, IsDBProvisionedForSyncAndScopeExists and IsAllToAll all
		/// take the same input, a connection string plus a site path, and each answers with a bool.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/IsSyncable", 
			ReplyAction="http://tempuri.org/ISiteCommunication/IsSyncableResponse")]
		bool IsSyncable(string connectionString, string sitePath);
		
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/AreYouMultisite", 
			ReplyAction="http://tempuri.org/ISiteCommunication/AreYouMultisiteResponse")]
		bool AreYouMultisite(string connectionString, string sitePath);
		
		/// <summary>
		/// All input travels in one LoadBalancerParameters object, so a new input means changing
		/// that type or this signature.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/MakeLoadbalancedSyncCall", 
			ReplyAction="http://tempuri.org/ISiteCommunication/MakeLoadbalancedSyncCallResponse")]
		void MakeLoadbalancedSyncCall(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams);
		
		/// <summary>
		/// Same parameters and return type as GetCMSSiteInformationSecured, but it is sent under a
		/// separate action.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/GetLoadBalSiteInformationSecured", 
			ReplyAction="http://tempuri.org/ISiteCommunication/GetLoadBalSiteInformationSecuredResponse")]
		Jallavik.FileSync.Common.SiteConfigurationData GetLoadBalSiteInformationSecured(
			string callingServerName, 
			string siteName, 
			string sitePath);
		
		/// <summary>
		/// Sends a RemoteRelationshipData object and gets an Int64 back from the service.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/UpdateRemoteRelationshipData", 
			ReplyAction="http://tempuri.org/ISiteCommunication/UpdateRemoteRelationshipDataResponse")]
		System.Int64 UpdateRemoteRelationshipData(Jallavik.FileSync.Common.RemoteRelationshipData remoteData);
		
		/// <summary>
		/// Parameter names and order make up the message body, so renaming or reordering them
		/// changes what the service receives.
		/// </summary>
		[global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/UpdateLastSyncRunResultsInDB", 
			ReplyAction="http://tempuri.org/ISiteCommunication/UpdateLastRunResultResponse")]
		void UpdateLastSyncRunResultsInDB(
			string connectionInfo, 
			string errorString, 
			string sitePath,
			System.Int64 scheduleId);

        [global::System.ServiceModel.OperationContractAttribute(
            Action = "http://tempuri.org/ISiteCommunication/IsDBProvisionedForSyncAndScopeExists",
            ReplyAction = "http://tempuri.org/ISiteCommunication/IsDatabaseStagedResponse")]
        bool IsDBProvisionedForSyncAndScopeExists(string connectionString, string sitePath);

        [global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/IsAllToAll", 
			ReplyAction="http://tempuri.org/ISiteCommunication/IsAllToAllResponse")]
		bool IsAllToAll(string connectionString, string sitePath);
        /// <summary>
        /// Unlike the checks above, this call sends no connection string, only a sitePath and a
        /// syncId.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(
			Action="http://tempuri.org/ISiteCommunication/GetRemoteSyncStatus", 
			ReplyAction="http://tempuri.org/ISiteCommunication/GetRemoteSyncStatusResponse")]
		System.Collections.Generic.List<Jallavik.FileSync.Common.SyncStatusInfo> GetRemoteSyncStatus(
			string sitePath, 
			string syncId);
	}
}
