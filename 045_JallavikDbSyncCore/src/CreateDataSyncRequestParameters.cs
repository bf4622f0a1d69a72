namespace Jallavik.DbSync.Core
{
    using System;
    using System.Runtime.Serialization;
    using System.Collections.Generic;
    using Jallavik.DbSync.Core.Enum;
    using Jallavik.FileSync.Common;

	/// <summary>
	/// CreateDataSyncRequestParameters object is a DataContract, which is used to create new DataSyncRequest.
	/// </summary>
	[Serializable]
	[DataContract]
	public class CreateDataSyncRequestParameters
	{
		/// <summary>
		/// Parameterless constructor so the type can be created empty; OptionalParameters and
		/// RealDBSyncScopes are still never null afterwards.
		/// </summary>
		public CreateDataSyncRequestParameters()
		{
			this.Initialize();
		}

		/// <summary>
		/// The profile must not be null, since its members are read without a check. A null
		/// parameters argument keeps the default options.
		/// </summary>
		public CreateDataSyncRequestParameters(BasicSyncProfile profile, OptionalDataSyncRequestParams parameters)
		{
			this.Initialize();

			this.RemoteServiceUrl = profile.RemoteUrl;
			this.Direction = profile.SyncDirection;
			this.SyncDirectionIsDownloadThenUpload = profile.IsDownloadUpload;
			this.ConflictResolutionPolicy = profile.ConflictResolutionPolicy;

			// A null or empty DBScope leaves RealDBSyncScopes as the empty list. Scopes are
			// appended, so the list holds the profile's entries in their order.
			if (profile.DBScope != null && profile.DBScope.Count > 0)
			{
				this.RealDBSyncScopes.AddRange(profile.DBScope);
			}

			if (parameters != null)
			{
				this.OptionalParameters = parameters;
			}
		}

		/// <summary>
		/// Both arguments must be non-null. Only the local site's version is kept; the remote site
		/// supplies just its connection string.
		/// </summary>
		public void SetSiteProperties(SiteConfigurationData siteConfigData, SiteConfigurationData remoteSiteConfigData)
		{
			this.LocalConnectionString = siteConfigData.ConnectionInfo;
			this.SiteVersion = siteConfigData.Version;
			this.RemoteConnectionString = remoteSiteConfigData.ConnectionInfo;
		}

		/// <summary>
		/// Fills only members that are still null, so calling it again never replaces existing
		/// values.
		/// </summary>
		private void Initialize()
		{
			if (OptionalParameters == null)
			{
				OptionalParameters = new OptionalDataSyncRequestParams();
			}

			if (RealDBSyncScopes == null)
			{
				RealDBSyncScopes = new List<SyncDBScope>();
			}
		}

		/// <summary>
		/// Connection string to the local database 
		/// </summary>
		[DataMember]
		public string LocalConnectionString { get; set; }

		/// <summary>
		/// The connection string of the remote database.
		/// </summary>
		[DataMember]
		public string RemoteConnectionString { get; set; }

		/// <summary>
		/// The URL of the remote database sync-service
		/// </summary>
		[DataMember]
		public string RemoteServiceUrl { get; set; }

		/// <summary>
		/// The CMS400 Site Version
		/// </summary>
		[DataMember]
		public string SiteVersion { get; set; }

		/// <summary>
		/// The sync scope provider for the sync
		/// </summary>
		[DataMember]
		public SyncScopeProvider DBSyncScopeProvider { get; set; }

		/// <summary>
		/// SyncDirection for the sync
		/// </summary>
		[DataMember]
		public SyncDirection Direction { get; set; }

		/// <summary>
		/// This is used only if the SyncDirection is Two-Way
		/// </summary>
		[DataMember]
		public bool SyncDirectionIsDownloadThenUpload { get; set; }

		/// <summary>
		/// ConflictResolutionPolicy for the sync
		/// </summary>
		[DataMember]
		public ConflictResolution ConflictResolutionPolicy { get; set; }

		/// <summary>
		/// List of SyncScopes that are being sync
		/// </summary>
		[DataMember]
		public List<SyncDBScope> RealDBSyncScopes { get; set; }

		/// <summary>
		/// Optional Params contains Isolation connectionstring and parameters
		/// </summary>
		[DataMember]
		public OptionalDataSyncRequestParams OptionalParameters { get; set; }

		/// <summary>
		/// Separate from the string SiteVersion and not set by either constructor or
		/// SetSiteProperties.
		/// </summary>
		[DataMember]
		public CmsVersion LocalSiteVersion { get; set; }
	}
}
