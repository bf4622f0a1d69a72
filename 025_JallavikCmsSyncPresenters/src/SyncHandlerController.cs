/*
 * Runs profile and relationship synchronization tasks and reports each outcome through an out enum
 * code. Most public methods look up a Profile or Relationship by id, copy the calling user's time
 * zone onto it from the shared SiteAPI, and then delete, pause, resume, query or synchronize it.
 * Exceptions are logged and turned into codes. SqlException becomes DatabaseError, specific sync
 * exceptions get their own codes, and anything else becomes UnknownError. Sync calls on multi-site
 * relationships first rebuild the common folder list through the private helper. Relationship
 * creation either matches existing site configurations or builds a remote configuration from
 * storage and domain names.
 */
using System;
using System.Data.SqlClient;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Sync.Client;
using Jallavik.FileSync.Common;

using Jallavik.Cms.Contracts.Packaging;

namespace Jallavik.Cms.Sync.Presenters
{
	/// <summary>
	/// Keeps one SiteAPI for its whole lifetime and no other state. Each call looks up its profile
	/// or relationship by id, so separate calls on one controller do not share loaded objects.
	/// </summary>
	public class SyncHandlerController
   	{
		/// <summary>
		/// Outcome of the delete, pause, resume, status, file and query methods. A method first
		/// sets None and then replaces it with Success, ProfileNotFound, DatabaseError for a
		/// SqlException or UnknownError for any other exception.
		/// </summary>
		public enum ResultCode
        {
            None = 0,
            Success = 1,
            UnknownError = 2,
            DatabaseError = 3,
            ProfileNotFound = 4,			
			RetryOperation = 5,
			BlockingImpediment = 6,
			NonBlockingImpediment = 7,
        }

		/// <summary>
		/// Success and RelationshipResurrected come from the created relationship's State.
		/// RelationshipAlreadyExists comes from an InvalidOperationException during creation, and
		/// CommunicationFailure comes from an empty or null list of site configurations.
		/// </summary>
		public enum CreateRelationshipResult
        {
            None = 0,
            Success = 1,
            UnknownError = 2,
            DatabaseError = 3,
            RelationshipAlreadyExists = 4,
            RelationshipResurrected = 5,
			CommunicationFailure = 6,
			RelationshipNotInitialized = 7,
        }

		/// <summary>
		/// SynchronizationInProgress, RelationshipNotInitialized and CertificateNotFound each stand
		/// for one exception type caught by the sync methods. CertificateNotFound is produced only
		/// by the forceInit overload.
		/// </summary>
		public enum SynchronizeResult
        {
            None = 0,
            Success = 1,
            UnknownError = 2,
            DatabaseError = 3,
            SynchronizationInProgress = 4,
			RelationshipNotInitialized = 5,
			CertificateNotFound = 6,
			ProfileNotFound = 7,
		}

		/// <summary>
		/// Its RequestInformationRef supplies the user time zone stamped onto each profile and the
		/// user id passed into every sync call.
		/// </summary>
		private readonly SiteAPI _siteApi;

		public SyncHandlerController()
		{
			this._siteApi = new SiteAPI();
		}

		/// <summary>
		/// Deletes the relationship with the given id. A missing id reports ProfileNotFound, the
		/// only not-found value that ResultCode has.
		/// </summary>
		public void DeleteRelationship(long relationshipId, out ResultCode result)
		{
			result = ResultCode.None;

			try
			{
				Relationship relationship = Relationship.GetRelationship(relationshipId);

				if (relationship != null)
				{
					relationship.Delete();
					result = ResultCode.Success;
				}
				else
				{
					result = ResultCode.ProfileNotFound;
				}
			}
			catch (SqlException sqlEx)
			{
				// The SqlException handler sits before the general Exception handler, so database
				// failures stay distinguishable as DatabaseError instead of being absorbed into
				// UnknownError.
				EkException.LogException(sqlEx);
				result = ResultCode.DatabaseError;
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = ResultCode.UnknownError;
			}
		}

		/// <summary>
		/// Loads the profile, stamps the requesting user's time zone on it and deletes it. A null
		/// lookup gives ProfileNotFound without touching anything.
		/// </summary>
		public void DeleteProfile(long profileId, out ResultCode result)
		{
            result = ResultCode.None;

            try
            {
                Profile profile = Profile.GetProfile(profileId);

                if (profile != null)
                {
					// Every profile-based method here sets UserTimeZone right after the lookup and
					// before acting on the profile.
					profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

					profile.Delete();
                    result = ResultCode.Success;
                }
                else
                {
                    result = ResultCode.ProfileNotFound;
                }
            }
            catch (SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                result = ResultCode.DatabaseError;
            }
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = ResultCode.UnknownError;
			}
        }

		/// <summary>
		/// Pauses the profile's schedule and returns the next run time read after Pause, so the
		/// caller sees the schedule as it stands once paused. DateTime.MinValue comes back when the
		/// profile is missing or any step throws.
		/// </summary>
		public DateTime PauseSchedule(long profileId, out ResultCode result)
		{
            DateTime nextRunTime = DateTime.MinValue;
            result = ResultCode.None;

            try
            {
                Profile profile = Profile.GetProfile(profileId);

                if (profile != null)
                {
                    profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

                    profile.Pause();
                    // Success is assigned before NextRunTime is read. If reading Schedule throws,
                    // a handler below overwrites the code and the returned time stays MinValue.
                    result = ResultCode.Success;
                    nextRunTime = profile.Schedule.NextRunTime;
                }
                else
                {
                    result = ResultCode.ProfileNotFound;
                }
            }
            catch (SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                result = ResultCode.DatabaseError;
            }
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = ResultCode.UnknownError;
			}

            return nextRunTime;
        }

		/// <summary>
		/// Synchronizes an explicit list of files for the profile, passing the current user id and
		/// the profile id along. Unlike the folder, content, package and forceInit overloads, it
		/// does not rebuild multi-site common folders first. result needs no preset because every
		/// exit path assigns it.
		/// </summary>
		public Profile Synchronize(long profileId, List<string> files, out SynchronizeResult result)
		{
			Profile profile = null;

			try
			{
				profile = Profile.GetProfile(profileId);

				if (profile != null)
				{
					profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

					profile.Sync(files, this._siteApi.RequestInformationRef.UserId, profileId);
					result = SynchronizeResult.Success;
				}
				else
				{
					result = SynchronizeResult.ProfileNotFound;
				}
			}
			catch (SynchronizationInProgressException e)
			{
				// When a sync is already running, the profile carried by the exception is returned
				// instead of the one looked up, and nothing is logged.
				result = SynchronizeResult.SynchronizationInProgress;
				profile = e.Profile;
			}
			catch (RelationshipNotInitializedException)
			{
				// Not logged, unlike the database and general handlers. The returned profile is
				// the one loaded before the sync call threw.
				result = SynchronizeResult.RelationshipNotInitialized;
			}
            catch (SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                result = SynchronizeResult.DatabaseError;
            }
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = SynchronizeResult.UnknownError;
			}

			return profile;
		}

        /// <summary>
        /// Resumes the profile's schedule. Like PauseSchedule, it returns the next run time read
        /// after the change, or DateTime.MinValue when the profile is missing or an exception
        /// occurs.
        /// </summary>
        public DateTime ResumeSchedule(long profileId, out ResultCode result)
		{
            DateTime nextRunTime = DateTime.MinValue;
            result = ResultCode.None;

            try
            {
                Profile profile = Profile.GetProfile(profileId);

                if (profile != null)
                {
                    profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

                    profile.Resume();
                    result = ResultCode.Success;
                    nextRunTime = profile.Schedule.NextRunTime;
                }
                else
                {
                    result = ResultCode.ProfileNotFound;
                }
            }
            catch (SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                result = ResultCode.DatabaseError;
            }
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = ResultCode.UnknownError;
			}

            return nextRunTime;
        }

		/// <summary>
		/// Returns the profile's current sync status. status starts as an empty
		/// SynchronizationStatus, so an exception returns that empty object, while a missing
		/// profile returns null. Callers should check result rather than rely on null.
		/// </summary>
		public SynchronizationStatus GetSynchronizationStatus(long profileId, out ResultCode result)
		{
			SynchronizationStatus status = new SynchronizationStatus();
            result = ResultCode.None;

            try
            {
                Profile profile = Profile.GetProfile(profileId);

                if (profile != null)
                {
					profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

					status = profile.GetStatus();
                    result = ResultCode.Success;
                }
                else
                {
                     status = null;
                    result = ResultCode.ProfileNotFound;
                }
            }
            catch (SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                result = ResultCode.DatabaseError;
            }
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = ResultCode.UnknownError;
			}

			return status;
		}

		/// <summary>
		/// Plain sync without forced initialization. It is equivalent to calling the three-argument
		/// overload with forceInit false.
		/// </summary>
		public Profile Synchronize(long profileId, out SynchronizeResult result)
		{
			return Synchronize(profileId, out result, false);
		}

		/// <summary>
		/// Synchronizes the whole profile, optionally forcing initialization. It is the only
		/// overload that maps CertificateNotFoundException to its own code.
		/// </summary>
		public Profile Synchronize(long profileId, out SynchronizeResult result, bool forceInit)
		{
			Profile profile = null;
			result = SynchronizeResult.None;

			try
			{
				profile = Profile.GetProfile(profileId);

				if (profile != null)
				{
					profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

					// If this is a Multi-Site relationship, prepare the Relationship by adding the appropriate Common Folder Ids.
					if (profile.Parent.MultiSite.IsMultiSite)
					{
						// The relationship's common folder lists are rebuilt on every such call,
						// replacing whatever they held before.
						this.PrepareMultiSiteRelationship(profile.Parent);
					}

					// forceInit selects ForceSync. Both ForceSync and Sync take only the user id
					// here, and both run inside the same set of handlers.
					if (forceInit)
					{
					    profile.ForceSync(this._siteApi.RequestInformationRef.UserId);
					}
					else
					{
					    profile.Sync(this._siteApi.RequestInformationRef.UserId);
					}
					result = SynchronizeResult.Success;
				}
				else
				{
					result = SynchronizeResult.ProfileNotFound;
				}
			}
			catch (SynchronizationInProgressException e)
			{
				result = SynchronizeResult.SynchronizationInProgress;
				profile = e.Profile;
			}
			catch (RelationshipNotInitializedException)
			{
				result = SynchronizeResult.RelationshipNotInitialized;
			}
			catch (SqlException sqlEx)			
			{
				EkException.LogException(sqlEx);
				result = SynchronizeResult.DatabaseError;
			}
			catch (CertificateNotFoundException e)
			{
				// This handler is logged and mapped to CertificateNotFound. In the other overloads
				// the same exception falls to their remaining handlers.
				EkException.LogException(e);
				result = SynchronizeResult.CertificateNotFound;
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = SynchronizeResult.UnknownError;
			}

			return profile;
		}

		/// <summary>
		/// Synchronizes one folder of the profile. folderId is passed through unchanged together
		/// with the user id and the profile id, after the same multi-site preparation as the
		/// whole-profile sync.
		/// </summary>
		public Profile Synchronize(long profileId, long folderId, out SynchronizeResult result)
		{
			Profile profile = null;
			result = SynchronizeResult.None;

			try
			{
				profile = Profile.GetProfile(profileId);

				if (profile != null)
				{
					profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

					// If this is a Multi-Site relationship, prepare the Relationship by adding the appropriate Common Folder Ids.
					if (profile.Parent.MultiSite.IsMultiSite)
					{
						this.PrepareMultiSiteRelationship(profile.Parent);
					}

					profile.Sync(folderId, this._siteApi.RequestInformationRef.UserId, profileId);
					result = SynchronizeResult.Success;
				}
				else
				{
					result = SynchronizeResult.ProfileNotFound;
				}
			}
			catch (SynchronizationInProgressException e)
			{
				result = SynchronizeResult.SynchronizationInProgress;
				profile = e.Profile;
			}
			catch (RelationshipNotInitializedException)
			{
				result = SynchronizeResult.RelationshipNotInitialized;
			}
			catch (SqlException sqlEx)			
			{
				EkException.LogException(sqlEx);
				result = SynchronizeResult.DatabaseError;
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = SynchronizeResult.UnknownError;
			}

			return profile;
		}

		/// <summary>
		/// Synchronizes a single content item in one language, identified by content id, language
		/// id and folder id. It uses the same lookup, multi-site preparation and exception mapping
		/// as the folder overload.
		/// </summary>
		public Profile SynchronizeContent(long profileId, long contentId, int languageId, long folderId, out SynchronizeResult result)
		{
			Profile profile = null;
			result = SynchronizeResult.None;

			try
			{
				profile = Profile.GetProfile(profileId);

				if (profile != null)
				{
					profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

					// If this is a Multi-Site relationship, prepare the Relationship by adding the appropriate Common Folder Ids.
					if (profile.Parent.MultiSite.IsMultiSite)
					{
						this.PrepareMultiSiteRelationship(profile.Parent);
					}

					profile.SyncContent(contentId, languageId, folderId, this._siteApi.RequestInformationRef.UserId, profileId);
					result = SynchronizeResult.Success;
				}
				else
				{
					result = SynchronizeResult.ProfileNotFound;
				}
			}
			catch (SynchronizationInProgressException e)
			{
				result = SynchronizeResult.SynchronizationInProgress;
				profile = e.Profile;
			}
			catch (RelationshipNotInitializedException)
			{
				result = SynchronizeResult.RelationshipNotInitialized;
			}
			catch (SqlException sqlEx)
			{
				EkException.LogException(sqlEx);
				result = SynchronizeResult.DatabaseError;
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = SynchronizeResult.UnknownError;
			}

			return profile;
		}

		/// <summary>
		/// Like SynchronizeContent, but it also passes an asset id and asset version so a specific
		/// asset revision of the content is the subject of the sync.
		/// </summary>
		public Profile SynchronizeAssetContent (long profileId, long contentId, int languageId, long folderId, string assetId, string assetVersion, out SynchronizeResult result)
		{
			Profile profile = null;
			result = SynchronizeResult.None;

			try
			{
				profile = Profile.GetProfile(profileId);

				if (profile != null)
				{
					profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

					// If this is a Multi-Site relationship, prepare the Relationship by adding the appropriate Common Folder Ids.
					if (profile.Parent.MultiSite.IsMultiSite)
					{
						this.PrepareMultiSiteRelationship(profile.Parent);
					}

					profile.SyncAssetContent(contentId, languageId, folderId, this._siteApi.RequestInformationRef.UserId, profileId, assetId, assetVersion);
					result = SynchronizeResult.Success;
				}
				else
				{
					result = SynchronizeResult.ProfileNotFound;
				}
			}
			catch (SynchronizationInProgressException e)
			{
				result = SynchronizeResult.SynchronizationInProgress;
				profile = e.Profile;
			}
			catch (RelationshipNotInitializedException)
			{
				result = SynchronizeResult.RelationshipNotInitialized;
			}
			catch (SqlException sqlEx)
			{
				EkException.LogException(sqlEx);
				result = SynchronizeResult.DatabaseError;
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = SynchronizeResult.UnknownError;
			}

			return profile;
		}

	/// <summary>
	/// Synchronizes one library file belonging to a content item. fileFolderType may be null and is
	/// passed through as is, together with the file's relative path.
	/// </summary>
	public Profile SyncLibraryFileContent(long profileId, long contentId, int languageId, long folderId, FolderToSync? fileFolderType, string relativeFilePath, out SynchronizeResult result)
		{
			Profile profile = null;
			result = SynchronizeResult.None;

			try
			{
				profile = Profile.GetProfile(profileId);

				if (profile != null)
				{
					profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

					// If this is a Multi-Site relationship, prepare the Relationship by adding the appropriate Common Folder Ids.
					if (profile.Parent.MultiSite.IsMultiSite)
					{
						this.PrepareMultiSiteRelationship(profile.Parent);
					}

					profile.SyncLibraryFileContent(contentId, languageId, folderId, this._siteApi.RequestInformationRef.UserId, profileId, fileFolderType, relativeFilePath);
					result = SynchronizeResult.Success;
				}
				else
				{
					result = SynchronizeResult.ProfileNotFound;
				}
			}
			catch (SynchronizationInProgressException e)
			{
				result = SynchronizeResult.SynchronizationInProgress;
				profile = e.Profile;
			}
			catch (RelationshipNotInitializedException)
			{
				result = SynchronizeResult.RelationshipNotInitialized;
			}
			catch (SqlException sqlEx)
			{
				EkException.LogException(sqlEx);
				result = SynchronizeResult.DatabaseError;
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = SynchronizeResult.UnknownError;
			}

			return profile;
		}

		/// <summary>
		/// Synchronizes the package attached to the profile, after checking that the profile has a
		/// package id and that the package can be fetched.
		/// </summary>
		public Profile SynchronizePackageProfile(long profileId, out SynchronizeResult result)
		{
			Profile profile = null;
			result = SynchronizeResult.None;

			try
			{
				profile = Profile.GetProfile(profileId);

				if (profile != null)
				{
					profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

					// An empty PackageId throws here, and the general handler logs it and reports
					// UnknownError. The profile that was looked up is still returned to the
					// caller.
					if (profile.PackageId == Guid.Empty)
					{
						throw new ArgumentNullException("PackageId", "PackageId cannot be NULL.");
					}

					// If this is a Multi-Site relationship, prepare the Relationship by adding the appropriate Common Folder Ids.
					if (profile.Parent.MultiSite.IsMultiSite)
					{
						this.PrepareMultiSiteRelationship(profile.Parent);
					}

					// Verify the Package exists.
					IPackageManager packageManager = ObjectFactory.GetPackageManager();
					// The returned item is discarded. Only an exception from this lookup changes
					// the outcome, and it ends the method before SyncPackage runs.
					packageManager.GetItem(profile.PackageId);

					// The criteria carry only the package id, so the whole package is the scope of
					// this sync.
					PackageSyncCriteria criteria = new PackageSyncCriteria();
					criteria.PackageId = profile.PackageId;

					profile.SyncPackage(criteria, this._siteApi.RequestInformationRef.UserId, profileId);
					result = SynchronizeResult.Success;
				}
				else
				{
					result = SynchronizeResult.ProfileNotFound;
				}
			}
			catch (SynchronizationInProgressException e)
			{
				result = SynchronizeResult.SynchronizationInProgress;
				profile = e.Profile;
			}
			catch (RelationshipNotInitializedException)
			{
				result = SynchronizeResult.RelationshipNotInitialized;
			}
			catch (SqlException sqlEx)
			{
				EkException.LogException(sqlEx);
				result = SynchronizeResult.DatabaseError;
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = SynchronizeResult.UnknownError;
			}

			return profile;
		}

		/// <summary>
		/// Lists certificate names from the server information. Any failure yields UnknownError and
		/// an empty list, with no separate DatabaseError mapping.
		/// </summary>
		public List<string> GetCertificates(out ResultCode result)
        {
			result = ResultCode.None;
            List<string> certificates = new List<string>();

            try
            {
                certificates.AddRange(ServerInformation.GetCertificates());
                result = ResultCode.Success;
            }
			catch (Exception ex)
			{
				result = ResultCode.UnknownError;
				EkException.LogException(ex);
			}
           
            return certificates;
        }

		/// <summary>
		/// Lists the site configurations reported by a server for the given certificate, optionally
		/// leaving out the site this code is running in.
		/// </summary>
		public List<SiteConfiguration> GetSites(string server, string certificate, bool includeLocal, out ResultCode result)
        {
			result = ResultCode.None;
			List<SiteConfiguration> siteConfigurations = new List<SiteConfiguration>();
            
            try
            {
                // A separate SiteAPI, not the field, supplies the connection string of the current
                // site for the comparison below.
                ConnectionInfo myInfo = new ConnectionInfo(new SiteAPI().RequestInformationRef.ConnectionString);
                
                List<SiteConfiguration> localSites = ServerInformation.GetSites(server, certificate);
                
                foreach (SiteConfiguration localSite in localSites)
                {
                    // Comparison lowercases both sides. With includeLocal false, a listed site
                    // whose connection string differs from this site's only in letter case counts
                    // as this site and is skipped. With includeLocal true, every site is kept.
                    if (includeLocal || (localSite.ConnectionString.ToLower() != myInfo.ConnectionString.ToLower()))
                    {
                        siteConfigurations.Add(localSite);
                    }                    
                }
                
				result = ResultCode.Success;
            }
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = ResultCode.UnknownError;
			}
            
            return siteConfigurations;
        }

		/// <summary>
		/// Creates a standard two-way relationship between a local and a remote site, each chosen
		/// from the server's site list by database name, database server and site path.
		/// </summary>
		public Relationship CreateRelationship(
			string localDatabase,
			string localDatabaseServer,
			string localSitePath,
			long multiSiteFolderId,

            string remoteDatabase,
            string remoteServer,
			string remoteDatabaseServer,
            string remoteSitePath,
            
            string certificate,
			SyncClientSyncDirection direction,
            out CreateRelationshipResult result)
        {
			Relationship newRelationship = null;
            result = CreateRelationshipResult.None;

            try
            {				
				// Local sites are requested with the machine's host name as both the server
				// argument and the certificate argument.
				List<SiteConfiguration> localSites = ServerInformation.GetSites(System.Net.Dns.GetHostName(), System.Net.Dns.GetHostName());
				List<SiteConfiguration> remoteSites = ServerInformation.GetSites(remoteServer, certificate);
                
                // A null or empty list on either side ends with CommunicationFailure and a null
                // return before any matching is attempted.
                if (localSites == null || localSites.Count == 0 || remoteSites == null || remoteSites.Count == 0)
                {
                    result = CreateRelationshipResult.CommunicationFailure;
                }
                else
                {
                    SiteConfiguration localSite = null;
                
                    // The loop condition stops at the first site whose database name, server name
                    // and site path all match the arguments case-insensitively. If none matches,
                    // localSite stays null and is passed on as is.
                    for (int i = 0; i < localSites.Count && localSite == null; i++)
                    {
                        if ((localSites[i].Connection.DatabaseName.ToLower() == localDatabase.ToLower())
                            && (localSites[i].Connection.ServerName.ToLower() == localDatabaseServer.ToLower())
                            && (localSites[i].SitePath.ToLower() == localSitePath.ToLower()))
                        {
                            localSite = localSites[i];
                        }
                    }
                
                    SiteConfiguration remoteSite = null;
                    
                    // The remote site is matched the same way, against the remote database,
                    // database server and site path.
                    for (int i = 0; i < remoteSites.Count && remoteSite == null; i++)
                    {
                        if ((remoteSites[i].Connection.DatabaseName.ToLower() == remoteDatabase.ToLower())
                            && (remoteSites[i].Connection.ServerName.ToLower() == remoteDatabaseServer.ToLower())
                            && (remoteSites[i].SitePath.ToLower() == remoteSitePath.ToLower()))
                        {
                            remoteSite = remoteSites[i];
                        }
                    }
                
                    try
                    {
						            // The remote server name is passed alongside the matched
						            // configurations, with ProfileType.StandardTwoWay selecting
						            // the kind of relationship.
						            newRelationship = Relationship.CreateRelationship(localSite, remoteSite, remoteServer, multiSiteFolderId, direction, ProfileType.StandardTwoWay);
						            
						            if (newRelationship != null)
						            {
										// New means a new relationship. Resurrected means an
										// earlier one was revived. Any other state is reported as
										// UnknownError.
										switch (newRelationship.State)
										{
											case RelationshipState.New:
												result = CreateRelationshipResult.Success;
												break;
											case RelationshipState.Resurrected:
												result = CreateRelationshipResult.RelationshipResurrected;
												break;
											default:
												result = CreateRelationshipResult.UnknownError;
												break;
										}						              
						            }
						            else
						            {
						                result = CreateRelationshipResult.UnknownError;
						            }
                    }
                    catch (InvalidOperationException)
                    {
                        // An InvalidOperationException from creation is reported as an existing
                        // relationship and is not logged. Other exceptions from this block reach
                        // the outer handlers.
                        result = CreateRelationshipResult.RelationshipAlreadyExists;
                    }
					catch (RelationshipNotInitializedException)
					{
						result = CreateRelationshipResult.RelationshipNotInitialized;
					}
                }
            }
            catch (SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                result = CreateRelationshipResult.DatabaseError;
            }
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = CreateRelationshipResult.UnknownError;
			}

			return newRelationship;
        }

		/// <summary>
		/// Creates a relationship to a cloud-hosted remote site. The remote SiteConfiguration is
		/// assembled from the storage account, domain and subscription arguments instead of being
		/// looked up, and then a default upload profile is added.
		/// </summary>
		public Relationship CreateCloudRelationship(
			string localDatabase,
			string localDatabaseServer,
			string localSitePath,
			long multiSiteFolderId,
			string remoteDBConnectionString,
			string localIPAddress,
			string subscriptionId,
			string storageAccountName,
			string storageAccountKey,
			string remoteDomain,
			string certificate,
			SyncClientSyncDirection direction,
			out CreateRelationshipResult result)
		{
			Relationship newRelationship = null;
			result = CreateRelationshipResult.None;

			try
			{
				// Get the local site information
				List<SiteConfiguration> localSites = ServerInformation.GetSites(System.Net.Dns.GetHostName(), System.Net.Dns.GetHostName());

				if (localSites == null || localSites.Count == 0)
				{
					// Only the local list is checked here, because the remote side is constructed
					// below rather than queried.
					result = CreateRelationshipResult.CommunicationFailure;

				}
				else
				{
					SiteConfiguration localSite = null;

					for (int i = 0; i < localSites.Count && localSite == null; i++)
					{
						// Matching uses database name and server only. If several local sites
						// share a database, the first listed one wins.
						if ((localSites[i].Connection.DatabaseName.ToLower() == localDatabase.ToLower())
							&& (localSites[i].Connection.ServerName.ToLower() == localDatabaseServer.ToLower()))
						{
							localSite = localSites[i];
						}
					}

                    // Define a new site configuration for the remote cloud instance
                    string blobUriBase = "http://" + storageAccountName + ".blob.core.windows.net/";
                    // remoteDomain is reassigned with a fixed suffix. Address, SiteAddress, the
                    // endpoint, SiteUrl, the profile name and the host passed to
                    // CreateRelationship all use the suffixed name.
                    remoteDomain = remoteDomain + ".cloudapp.net";

                    // Each storage path is the storage base plus a fixed folder name, SitePath
                    // holds the subscriptionId, and the service endpoint combines the suffixed
                    // domain with a fixed port and service path.
                    SiteConfiguration siteConfig = new SiteConfiguration
                    {
                        Address = remoteDomain,
                        AssetLibraryPath = blobUriBase + "assetlibrary",
                        AssetsPath = blobUriBase + "asset",
						ConnectionString = remoteDBConnectionString,
                        PrivateAssetsPath = blobUriBase + "privateassets",
                        ServiceEndpoint = "http://" + remoteDomain + ":8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc",
                        SiteAddress = remoteDomain,
                        SitePath = subscriptionId,
                        SiteUrl = "http://" + remoteDomain,
                        UploadedFilesPath = blobUriBase + "uploadedFiles",
                        UploadedImagesPath = blobUriBase + "uploadedImages",
                        WorkareaPath = blobUriBase + "workarea"
                    };

					try
					{                        
					    // ProfileType.CloudBound marks this relationship's kind, and the built
					    // configuration stands in for a matched remote site.
					    newRelationship = Relationship.CreateRelationship(localSite, siteConfig, remoteDomain, multiSiteFolderId, direction, ProfileType.CloudBound);

                        // Add a default one-way push profile
                        Profile uploadProfile = newRelationship.AddProfile(true);

                        uploadProfile.Name = remoteDomain + " - Upload";
						uploadProfile.SynchronizeDatabase = true;
                        uploadProfile.SynchronizeWorkarea = false;
                        uploadProfile.SynchronizeTemplates = false;
                        uploadProfile.SynchronizeBinaries = false;
                        uploadProfile.ConflictResolution = CmsConflictResolutionPolicy.CreateNewContent;

                        // Set up for one-way push to remote.
                        uploadProfile.Direction = SyncClientSyncDirection.PushToParent;
                        // Save persists the name, sync flags, conflict policy and direction set
                        // above. An exception here skips the state check and lands in the
                        // handlers.
                        uploadProfile.Save();							

						if (newRelationship != null)
						{
							switch (newRelationship.State)
							{
								case RelationshipState.New:
									result = CreateRelationshipResult.Success;
									break;
								case RelationshipState.Resurrected:
									result = CreateRelationshipResult.RelationshipResurrected;
									break;
								default:
									result = CreateRelationshipResult.UnknownError;
									break;
							}
						}
						else
						{
							result = CreateRelationshipResult.UnknownError;
						}
					}
					catch (InvalidOperationException)
					{
						result = CreateRelationshipResult.RelationshipAlreadyExists;
					}
					catch (RelationshipNotInitializedException)
					{
						result = CreateRelationshipResult.RelationshipNotInitialized;
					}
				}
			}
			catch (SqlException sqlEx)
			{
				EkException.LogException(sqlEx);
				result = CreateRelationshipResult.DatabaseError;
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = CreateRelationshipResult.UnknownError;
			}

			return newRelationship;
		}

		/// <summary>
		/// Creates a relationship to a remote site whose files live in a storage bucket named by
		/// storageAccountName. Unlike the cloud variant, it adds no default profile.
		/// </summary>
		public Relationship CreateAmazonRelationship(
			string localDatabase,
			string localDatabaseServer,
			string localSitePath,
			long multiSiteFolderId,
			string remoteDBConnectionString,
			string localIPAddress,
			string siteName,
			string storageAccountName,
			string remoteDomain,
			string certificate,
			SyncClientSyncDirection direction,
			out CreateRelationshipResult result)
		{
			Relationship newRelationship = null;
			result = CreateRelationshipResult.None;

			try
			{
				// Get the local site information
				List<SiteConfiguration> localSites = ServerInformation.GetSites(System.Net.Dns.GetHostName(), System.Net.Dns.GetHostName());

				if (localSites == null || localSites.Count == 0)
				{
					result = CreateRelationshipResult.CommunicationFailure;
				}
				else
				{
					SiteConfiguration localSite = null;

					for (int i = 0; i < localSites.Count && localSite == null; i++)
					{
						if ((localSites[i].Connection.DatabaseName.ToLower() == localDatabase.ToLower())
							&& (localSites[i].Connection.ServerName.ToLower() == localDatabaseServer.ToLower()))
						{
							localSite = localSites[i];
						}
					}

					// Define a new site configuration for the remote cloud instance
					string blobUriBase = "http://s3.amazonaws.com/" + storageAccountName + "/";

                    // Storage paths share one base built from storageAccountName, and remoteDomain
                    // is used without a suffix. SitePath is a fixed drive folder followed by
                    // siteName.
                    SiteConfiguration siteConfig = new SiteConfiguration
                    {
                        Address = remoteDomain,
                        AssetLibraryPath = blobUriBase + "assetlibrary",
                        AssetsPath = blobUriBase + "asset",
						ConnectionString = remoteDBConnectionString,
                        PrivateAssetsPath = blobUriBase + "privateassets",
                        ServiceEndpoint = "http://" + remoteDomain + ":8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc",
                        SiteAddress = remoteDomain,
                        SitePath = @"C:\inetpub\" + siteName,
                        SiteUrl = "http://" + remoteDomain,
                        UploadedFilesPath = blobUriBase + "uploadedFiles",
                        UploadedImagesPath = blobUriBase + "uploadedImages",
                        WorkareaPath = blobUriBase + "workarea"
                    };

					try
					{
                        // ProfileType.AmazonBound marks the relationship kind. The state-to-result
                        // mapping below is the same as in the other creation methods.
                        newRelationship = Relationship.CreateRelationship(localSite, siteConfig, remoteDomain, multiSiteFolderId, direction, ProfileType.AmazonBound);

						if (newRelationship != null)
						{
							switch (newRelationship.State)
							{
								case RelationshipState.New:
									result = CreateRelationshipResult.Success;
									break;
								case RelationshipState.Resurrected:
									result = CreateRelationshipResult.RelationshipResurrected;
									break;
								default:
									result = CreateRelationshipResult.UnknownError;
									break;
							}
						}
						else
						{
							result = CreateRelationshipResult.UnknownError;
						}
					}
					catch (InvalidOperationException)
					{
						result = CreateRelationshipResult.RelationshipAlreadyExists;
					}
					catch (RelationshipNotInitializedException)
					{
						result = CreateRelationshipResult.RelationshipNotInitialized;
					}
				}
			}
			catch (SqlException sqlEx)
			{
				EkException.LogException(sqlEx);
				result = CreateRelationshipResult.DatabaseError;
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = CreateRelationshipResult.UnknownError;
			}

			return newRelationship;
		}

        /// <summary>
        /// Fetches profiles matching the content and folder filters and then prunes the
        /// UnVerifiedProfiles list.
        /// </summary>
        public GetProfilesResponse GetProfiles(bool isContentSync, bool includeMultisiteProfiles, long contentId, int languageId, long folderId,
		bool isFilteredSync, out ResultCode result)
        {
			// If the fetch throws, this empty response is what gets returned with the error code.
			GetProfilesResponse profiles = new GetProfilesResponse();

            try
            {

				profiles = Relationship.GetProfiles(isContentSync, includeMultisiteProfiles, contentId, languageId, folderId, isFilteredSync);
				// Removes every entry that is unverified, whose parent relationship is unverified,
				// that does not sync the database, that syncs a package, or whose ParentId is 0. A
				// profile matching any one of these conditions is dropped.
				profiles.UnVerifiedProfiles.RemoveAll(profile => profile.Status == ProfileStatus.NotVerified || profile.Parent.Status == ProfileStatus.NotVerified || profile.SynchronizeDatabase == false || profile.SynchronizePackage == true || profile.ParentId == 0);
                result = ResultCode.Success;
            }
            catch (SqlException sqlEx)            
            {
				EkException.LogException(sqlEx);
                result = ResultCode.DatabaseError;                
            }
            catch (Exception ex)
            {               
				EkException.LogException(ex);
				result = ResultCode.UnknownError;
            }
            
            return profiles;
        }

		/// <summary>
		/// Passes the resolution mode straight to the relationship layer, which resolves the
		/// conflicts. Only the code reports what happened.
		/// </summary>
		public void ResolveSynchronizationConflicts(out ResultCode result, long syncConflictResolutionMode)
		{
			
            result = ResultCode.None;

            try
            {
				Relationship.ResolveSynchronizationConflicts(syncConflictResolutionMode);
                result = ResultCode.Success;
            }
            catch (SqlException sqlEx)            
            {
				EkException.LogException(sqlEx);
                result = ResultCode.DatabaseError;                
            }
            catch (Exception ex)
            {               
				EkException.LogException(ex);
				result = ResultCode.UnknownError;
            }
        }

		/// <summary>
		/// Returns the profile the relationship layer reports as currently syncing, or null. A null
		/// result still comes with Success, and only an exception changes the code.
		/// </summary>
		public Profile IsSyncInProgress(out ResultCode result)
        {
            Profile profile = null;

            result = ResultCode.None;

            try
            {
				profile = Relationship.IsSynchronizationInProgress();
                result = ResultCode.Success;
            }
            catch (SqlException sqlEx)
            {
				EkException.LogException(sqlEx);
                result = ResultCode.DatabaseError;
            }
            catch (Exception ex)
            {
				EkException.LogException(ex);
				result = ResultCode.UnknownError;
            }

            return profile;
        }

		/// <summary>
		/// Reports whether a new sync may start and, through currentlyRunningProfileID, which
		/// profile is running.
		/// </summary>
		public bool CanSyncBeTriggered(out ResultCode result, out long currentlyRunningProfileID)
        {
            result = ResultCode.None;
            currentlyRunningProfileID = 0;
            bool syncQueueEnabled = false;
            // The queue counts as enabled only when both the service-level check and the
            // site-level check return true. Both checks run before the try block.
            syncQueueEnabled = SyncQueue.IsQueueEnabledAtEWSLevel() && SyncQueue.IsQueueEnabledAtSiteLevel();

            ResultCode retCode = ResultCode.None;
            Profile currentlyRunningProfile = null;

            try
            {
                // IsSyncInProgress maps its own exceptions to codes, so the running id is taken
                // only when it reports Success with a profile. Otherwise the id stays 0.
                currentlyRunningProfile = this.IsSyncInProgress(out retCode);

                if ((retCode == ResultCode.Success) && (currentlyRunningProfile != null))
                {
                    currentlyRunningProfileID = currentlyRunningProfile.Id;
                }
            }
            catch (Exception ex)
            {
				EkException.LogException(ex);
                result = ResultCode.UnknownError;
            }

            result = ResultCode.Success;

            // With the queue enabled the answer is true even while a profile runs. With it
            // disabled and profile 42 running, the id 42 is returned and the answer is false.
            if (syncQueueEnabled)
            {
                return true;
            }
            else if ((!syncQueueEnabled) && (currentlyRunningProfileID == 0))
            {
                return true;
            }
            else if ((!syncQueueEnabled) && (currentlyRunningProfileID > 0))
            {
                return false;
            }
            else
            {
                result = ResultCode.UnknownError;
                return false;
            }
        }

        /// <summary>
        /// Returns the tree of files the profile can synchronize under a path, optionally recursing
        /// into subfolders.
        /// </summary>
        public FileSyncNode GetFiles(long profileId, string path, bool recursive, out ResultCode result)
        {
            FileSyncNode fileTree = null;

            result = ResultCode.None;

            try
            {
                Profile profile = Profile.GetProfile(profileId);

                if (profile != null)
                {
					profile.UserTimeZone = this._siteApi.RequestInformationRef.UserTimeZone;

					// A null or empty path falls back to the local site path of the profile's
					// parent relationship.
					if (String.IsNullOrEmpty(path))
					    path = profile.Parent.LocalSite.SitePath;

					fileTree = profile.GetSynchronizableFiles(path, recursive);
                    result = ResultCode.Success;
                }
                else
                {
                    result = ResultCode.ProfileNotFound;
                }
            }
			catch (SqlException sqlEx)
            {
                EkException.LogException(sqlEx);
                result = ResultCode.DatabaseError;
            }
			catch (Exception ex)
			{
				EkException.LogException(ex);
				result = ResultCode.UnknownError;
			}

            return fileTree;
        }

		/// <summary>
		/// Fills the relationship's multi-site folder list with the root id 0 plus every child
		/// folder of the root that is not of the MulilingualMaster type.
		/// </summary>
		private void PrepareMultiSiteRelationship(Relationship relationship)
		{
			// adding Common Folders (if exist) in the relationship.
			ContentAPI contentAPI = new ContentAPI();
			// Both lists are replaced with new ones on every call, so repeated syncs do not
			// accumulate duplicate ids. CommonFolderPaths is left empty.
			relationship.MultiSite.CommonFolderIds = new List<long>();
			relationship.MultiSite.CommonFolderPaths = new List<string>();
			
			// Always sync the ROOT folder
			relationship.MultiSite.CommonFolderIds.Add(0);

			// 0 is the parent folder id requested here. A null array leaves the list holding only
			// 0.
			FolderData[] allMultisiteFolders = contentAPI.GetChildFolders(0, true, EkEnumeration.FolderOrderBy.Name);

			if (allMultisiteFolders != null)
			{
				foreach (FolderData folder in allMultisiteFolders)
				{
					// Folders of the MulilingualMaster type are skipped. For example, children of
					// types A, MulilingualMaster and B add only the ids of A and B.
					if (folder.FolderType != (int)EkEnumeration.FolderType.MulilingualMaster)
					{
						relationship.MultiSite.CommonFolderIds.Add(folder.Id);
					}
				}
			}
		}
	}
}
