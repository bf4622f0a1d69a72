/*
 * Converts a CMS sync Profile into the file-sync library's BasicSyncProfile or SyncProfileActions.
 * TranslateToBasicSyncProfile sets filters, local site paths, remote site data, start time,
 * conflict policy and direction. It then runs the load-balanced step through a replaceable
 * delegate. TranslateToProfileActions calls it and adds the per-category flags. For cloud profiles
 * the remote side comes from a provisioning lookup and a site query on the instance found, not
 * from the parent's remote site.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cloud.Common;
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
	using SyncDirection = Jallavik.FileSync.Common.SyncDirection;
	public static class ProfileTranslator
	{
		#region Public Methods

		/// <summary>
		/// Category flags are copied straight from the profile after the shared translation;
		/// ProfileSyncPreviewHelper overwrites them afterwards for previews.
		/// </summary>
		public static void TranslateToProfileActions(SyncProfileActions profileActions, Profile profile)
		{
			TranslateToBasicSyncProfile(profileActions, profile);

			profileActions.SyncTemplates = profile.SynchronizeTemplates;
			profileActions.SyncDatabase = profile.SynchronizeDatabase;
			profileActions.SyncAssets = profile.SynchronizeAssets;
			profileActions.SyncPrivateAssets = profile.SynchronizePrivateAssets;
			profileActions.SyncUploadedFiles = profile.SynchronizeUploadedFiles;
			profileActions.SyncUploadedImages = profile.SynchronizeUploadedImages;
			profileActions.SyncWorkArea = profile.SynchronizeWorkarea;
			profileActions.SyncUGCVirtualScope = profile.SynchronizeUGC;
		}

		/// <summary>
		/// profile.Filters, profile.Parent and its local site are read without null checks, so they
		/// must be set.
		/// </summary>
		public static void TranslateToBasicSyncProfile(BasicSyncProfile basicProfile, Profile profile)
		{
			// IsDownloadUpload is always false and RemoteScheduleId starts at 0; the non-cloud
			// branch later replaces the id with the parent's remote relationship id, while cloud
			// profiles keep 0.
			basicProfile.IsDownloadUpload = false;
			basicProfile.RemoteScheduleId = 0;
			basicProfile.SyncBin = profile.SynchronizeBinaries;
			basicProfile.SyncID = profile.Id.ToString();
			// A new scope filter is created on each call, so filters from an earlier translation
			// into the same object are replaced.
			basicProfile.ScopeFilter = new EkFileSyncScopeFilter();
			// Include lists fill the include side and Exclude lists the exclude side; null or
			// empty lists are skipped, and any other filter type leaves the new filter empty.
			if (profile.Filters.Type == FilterType.Include)
			{
				if (profile.Filters.Files != null && profile.Filters.Files.Count > 0)
				{
					basicProfile.ScopeFilter.FileNameIncludes = profile.Filters.Files;
				}

				if (profile.Filters.Directories != null && profile.Filters.Directories.Count > 0)
				{
					basicProfile.ScopeFilter.SubdirectoryIncludes = profile.Filters.Directories;
				}
			}
			else if (profile.Filters.Type == FilterType.Exclude)
			{
				if (profile.Filters.Files != null && profile.Filters.Files.Count > 0)
				{
					// Exclude lists are assigned while holding the scope filter's matching lock
					// object, unlike the include lists.
					lock (basicProfile.ScopeFilter.FileNameExcludesSyncLock)
					{
						basicProfile.ScopeFilter.FileNameExcludes = profile.Filters.Files;
					}
				}

				if (profile.Filters.Directories != null && profile.Filters.Directories.Count > 0)
				{
					lock (basicProfile.ScopeFilter.SubdirectoryExcludesSyncLock)
					{
						basicProfile.ScopeFilter.SubdirectoryExcludes = profile.Filters.Directories;
					}
				}
			}
			basicProfile.AssetLibraryPath = profile.Parent.LocalSite.AssetLibraryPath;
			basicProfile.AssetsPath = profile.Parent.LocalSite.AssetsPath;
			basicProfile.LocalSiteConnString = profile.Parent.LocalSite.Connection.ConnectionString;
			basicProfile.PrivateAssetsPath = profile.Parent.LocalSite.PrivateAssetsPath;
			basicProfile.SitePath = profile.Parent.LocalSite.SitePath;
			basicProfile.SiteUrl = profile.Parent.LocalSite.ServiceEndpoint;
			basicProfile.SourceServerName = profile.Parent.LocalSite.Address;
			basicProfile.UploadedFilesPath = profile.Parent.LocalSite.UploadedFilesPath;
			basicProfile.UploadedImagesPath = profile.Parent.LocalSite.UploadedImagesPath;
			basicProfile.WebSitePath = profile.Parent.LocalSite.SiteUrl;
			basicProfile.WorkareaPath = profile.Parent.LocalSite.WorkareaPath;
			// Cloud
			basicProfile.ExternalArgs = profile.ExternalArgs;
			basicProfile.ProfileType = profile.Type;
			if (profile.Type == ProfileType.CloudSync)
			{
				string publicDns = string.Empty;
				CloudProvisioningClient cpClient = new CloudProvisioningClient("amazon");
				// ExternalArgs must deserialize into a CloudServiceRequest. The remote fields are
				// filled only when its compute arguments exist, a public DNS name is found and
				// exactly one site is reported on that host. Otherwise they stay unset.
				CloudServiceRequest request = Serializer.Deserialize<CloudServiceRequest>(profile.ExternalArgs);
				if (request.ServiceArguments != null && request.ServiceArguments.ComputeArguments != null)
				{
					publicDns = cpClient.Provisioning.GetAmazonPublicDns(request.ServiceArguments.ComputeArguments.Name, request.ServiceArguments.AccessKey, request.ServiceArguments.SecretKey, request.ServiceArguments.ComputeArguments.InstanceCount, request.ServiceArguments.ComputeArguments.Location);
					if (!string.IsNullOrEmpty(publicDns))
					{
						JallavikServiceProxy service = new JallavikServiceProxy();
						List<SiteConfiguration> siteConfigs = new List<SiteConfiguration>();
						siteConfigs = service.GetSites(publicDns, "CLOUDAPP");

						if (siteConfigs.Count == 1)
						{
							basicProfile.RemoteAssetLibraryPath = siteConfigs[0].AssetLibraryPath;
							basicProfile.RemoteAssetsPath = siteConfigs[0].AssetsPath;
							basicProfile.RemotePrivateAssetsPath = siteConfigs[0].PrivateAssetsPath;
							basicProfile.RemoteSiteConnString = siteConfigs[0].Connection.ConnectionString;
							basicProfile.RemoteSitePath = siteConfigs[0].SitePath;
							basicProfile.RemoteUploadedFilesPath = siteConfigs[0].UploadedFilesPath;
							basicProfile.RemoteUploadedImagesPath = siteConfigs[0].UploadedImagesPath;
							basicProfile.RemoteUrl = siteConfigs[0].ServiceEndpoint;
							basicProfile.RemoteServerName = publicDns;
							basicProfile.RemoteWebSitePath = siteConfigs[0].SiteUrl;
							basicProfile.RemoteWorkareaPath = siteConfigs[0].WorkareaPath;
						}
					}
				}
			}
			else
			{
				basicProfile.RemoteAssetLibraryPath = profile.Parent.RemoteSite.AssetLibraryPath;
				basicProfile.RemoteAssetsPath = profile.Parent.RemoteSite.AssetsPath;
				basicProfile.RemotePrivateAssetsPath = profile.Parent.RemoteSite.PrivateAssetsPath;
				basicProfile.RemoteScheduleId = profile.Parent.RemoteRelationshipId;
				basicProfile.RemoteSiteConnString = profile.Parent.RemoteSite.Connection.ConnectionString;
				basicProfile.RemoteSitePath = profile.Parent.RemoteSite.SitePath;
				basicProfile.RemoteUploadedFilesPath = profile.Parent.RemoteSite.UploadedFilesPath;
				basicProfile.RemoteUploadedImagesPath = profile.Parent.RemoteSite.UploadedImagesPath;
				basicProfile.RemoteUrl = profile.Parent.RemoteSite.ServiceEndpoint;
				basicProfile.RemoteWebSitePath = profile.Parent.RemoteSite.SiteUrl;
				basicProfile.RemoteWorkareaPath = profile.Parent.RemoteSite.WorkareaPath;
				// RemoteServerName prefers the remote site's Address. When that is null or empty
				// the host part of ServiceEndpoint is used, so an endpoint that is not an absolute
				// URI makes the Uri constructor throw.
				if (!string.IsNullOrEmpty(profile.Parent.RemoteSite.Address))
				{
					basicProfile.RemoteServerName = profile.Parent.RemoteSite.Address;
				}
				else
				{
					Uri remoteSiteUri = new Uri(profile.Parent.RemoteSite.ServiceEndpoint);
					basicProfile.RemoteServerName = remoteSiteUri.Host;
				}
			}
			// Start time is taken in UTC at translation time; SyncID is set again here with the
			// same value as above.
			basicProfile.SyncStartTime = DateTime.UtcNow;
			basicProfile.SyncID = profile.Id.ToString();
			basicProfile.ProfileId = profile.Id;
			// Site A winning maps to LocalWins, site B to RemoteWins, anything else to None. For
			// example, a profile with direction Up gets SiteAWins from ConflictResolutionResolver
			// and ends here with LocalWins.
			switch (profile.ConflictResolution)
			{
				case CmsConflictResolutionPolicy.SiteAWins:
					basicProfile.ConflictResolutionPolicy = ConflictResolution.LocalWins;
					break;
				case CmsConflictResolutionPolicy.SiteBWins:
					basicProfile.ConflictResolutionPolicy = ConflictResolution.RemoteWins;
					break;
				default:
					basicProfile.ConflictResolutionPolicy = ConflictResolution.None;
					break;
			}

			// Runs after ConflictResolutionPolicy is set and goes through the public delegate
			// field, so replacing that field changes or removes the load-balanced step for every
			// later translation.
			HandleLoadBalancedCaseDelegate(basicProfile, profile);

			// Up becomes LocalOnly, PassiveDown RemoteOnly, and every other direction, Down
			// included, Both.
			switch (profile.Direction)
			{
				case SyncClientSyncDirection.Up:
					basicProfile.SyncDirection = SyncDirection.LocalOnly;
					break;
				case SyncClientSyncDirection.PassiveDown:
					basicProfile.SyncDirection = SyncDirection.RemoteOnly;
					break;
				default:
					basicProfile.SyncDirection = SyncDirection.Both;
					break;
			}

			// DBScope is replaced with a fresh list only when the profile has scopes; otherwise it
			// is left as it was.
			if (profile.Scope != null && profile.Scope.Count > 0)
			{
				basicProfile.DBScope = new List<SyncDBScope>();
				foreach (SyncDBScope dbScope in profile.Scope)
				{
					basicProfile.DBScope.Add(dbScope);
				}
			}
		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Sets ConflictResolutionPolicyUp with the same mapping as the main policy, but only when
		/// the document manager reports LoadBalanced equal to 1; otherwise the field is not
		/// touched.
		/// </summary>
		private static void HandleLoadBalancedCase(BasicSyncProfile basicProfile, Profile profile)
		{
			// Load balanced context case. Setting ConflictResolutionPolicyUp which is used only in Load Balanced context.
			if (Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.LoadBalanced == 1)
			{
				switch (profile.ConflictResolution)
				{
					case CmsConflictResolutionPolicy.SiteAWins:
						basicProfile.ConflictResolutionPolicyUp = ConflictResolution.LocalWins;
						break;
					case CmsConflictResolutionPolicy.SiteBWins:
						basicProfile.ConflictResolutionPolicyUp = ConflictResolution.RemoteWins;
						break;
					default:
						basicProfile.ConflictResolutionPolicyUp = ConflictResolution.None;
						break;
				}
			}
		}
		#endregion

		/// <summary>
		/// Public and writable, so any caller can swap the load-balanced handler for all threads;
		/// it starts as HandleLoadBalancedCase.
		/// </summary>
		public static Action<BasicSyncProfile, Profile> HandleLoadBalancedCaseDelegate = HandleLoadBalancedCase;
	}
}
