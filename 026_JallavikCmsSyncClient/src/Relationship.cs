namespace Jallavik.Cms.Sync.Client
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using CommonModel = Jallavik.FileSync.Common;
    using CommonContentOrFolderSyncModel = Jallavik.FileSync.Common.ContentOrFolderSync;
    using ProfileType = Jallavik.FileSync.Common.ProfileType;
    #endregion Using Directives

    /// <summary>
    /// Represents a sync profile relationship.
    /// </summary>
    public class Relationship : ProfileBase
    {
        /// <summary>
        /// Constructs a new <see cref="Relationship"/> instance.
        /// </summary>
        public Relationship()
        {
            // LocalSite, RemoteSite and Profiles stay null until the relationship is loaded or
            // built up. Profiles is created on the first AddProfile call. RemoteRelationshipId of
            // -1 means no remote counterpart id is set.
            this.LocalSite = null;
            this.RemoteSite = null;
            this.Profiles = null;
            this.DefaultProfile = null;
            this.RemoteRelationshipId = -1;
            // This goes through the MultiSiteFolderId setter, which builds a
            // MultiSiteConfiguration(-1), so MultiSite is never null after construction.
            this.MultiSiteFolderId = -1;
            // Existing is the default. CreateRelationship changes it to New or Resurrected.
            this.State = RelationshipState.Existing;
        }

        /// <summary>
        /// Gets a relationship.
        /// </summary>
        /// <param name="id">The relationship id.</param>
        /// <returns>The relationship.</returns>
        public static Relationship GetRelationship(long id)
        {
            var syncDAO = DataProviderFactory.Create();
            var relationship = syncDAO.GetRelationship(id);
            if (relationship == null)
            {
                return null;
            }
            
            // Upgrades run on every read, so callers always get the upgraded form.
            RelationshipUpgradeManager.Instance.Upgrade(relationship);

            // External args are read separately by the same id, after the upgrades have run.
            relationship.ExternalArgs = syncDAO.GetExternalArgs(id);
            return relationship;
        }

        /// <summary>
        /// Sets the external arguments.
        /// </summary>
        /// <param name="id">The relationship id.</param>
        /// <param name="externalArgs">The external arguments as a JSON string.</param>
        public static void SetExternalArgs(long id, string externalArgs)
        {
            var syncDAO = DataProviderFactory.Create();
            var proxy = ServiceProxyFactory.Create();

            // The args are written before the profile is read back, so the deployment pushed to
            // the remote is read after the write.
            syncDAO.SetExternalArgs(id, externalArgs);
            proxy.SetDeployment(syncDAO.GetProfile(id));
        }

        /// <summary>
        /// Retrieves a JSON string containing the external key-value pairs.
        /// </summary>
        /// <param name="id">The relationship id.</param>
        /// <returns>The external args as a JSON string.</returns>
        public static string GetExternalArgs(long id)
        {
            var syncDAO = DataProviderFactory.Create();
            return syncDAO.GetExternalArgs(id);
        }

        /// <summary>
        /// Gets the relationships for this site.
        /// </summary>
        /// <param name="serverType">The server type filter. Zero for no filtering. One for file server relationships only. Two for database server relationships only.</param>
        /// <param name="isFilteredSync">Filter relationships to file filtered sync relationship only.</param>
        /// <returns>The relationships.</returns>
        public static List<Relationship> GetRelationships(int serverType = 0, bool isFilteredSync = false)
        {
            var syncDAO = DataProviderFactory.Create();
            var relationships = syncDAO.GetRelationships(serverType, isFilteredSync);

            // Apply updates.
            foreach (var relationship in relationships)
            {
                // Each relationship is upgraded in place before the list is returned.
                RelationshipUpgradeManager.Instance.Upgrade(relationship);
            }

            return relationships;
        }

        /// <summary>
        /// Gets all available sync profiles.
        /// </summary>
        /// <param name="isContentSync">True if content sync; false if folder sync.</param>
        /// <param name="includeMultisiteProfiles">Include multisite profiles.</param>
        /// <param name="contentId">Content ID.</param>
        /// <param name="languageId">Language ID.</param>
        /// <param name="folderId">Folder ID.</param>
        /// <param name="isFilteredSync">Filter relationships to file filtered sync relationship only.</param>
        /// <returns>The sync profiles response.</returns>
        public static GetProfilesResponse GetProfiles(bool isContentSync, bool includeMultisiteProfiles, long contentId, int languageId, long folderId, bool isFilteredSync)
        {
            var syncDAO = DataProviderFactory.Create();
            var response = new GetProfilesResponse();

            CanSyncResponse canContentSyncResponse = null;
            CanSyncResponse canFolderSyncResponse = null;

            // The server type is always 0 here, so profiles from every server type are checked.
            var relationships = GetRelationships(0, isFilteredSync);
            var parentFolderIds = syncDAO.GetParentFolderIds(folderId);

            // For content sync, the folder holding the item must also be checked on the peer. It
            // is appended to the ancestor list once. A null list becomes a one-item list. Example:
            // ancestors [1, 5] and folderId 12 give [1, 5, 12].
            if (isContentSync)
            {
                // Adding parent folder 
                if (parentFolderIds != null && !parentFolderIds.Contains(folderId))
                {
                    parentFolderIds.Add(folderId);
                }
                else if (parentFolderIds == null)
                {
                    parentFolderIds = new List<long>();
                    parentFolderIds.Add(folderId);
                }
            }

            foreach (var relationship in relationships)
            {
                foreach (var profile in relationship.Profiles)
                {
                    if (profile.Scope != null)
                    {
                        // Only profiles whose scope includes ASSETS_ONLY are checked. Profiles
                        // with a null scope, or without ASSETS_ONLY, never appear in the response.
                        if (profile.Scope != null && !profile.Scope.Exists(p => p == CommonModel.SyncDBScope.ASSETS_ONLY))
                        {
                            continue;
                        }
                        // Reset per profile so a previous profile's result is never reused.
                        canContentSyncResponse = null;
                        canFolderSyncResponse = null;

                        if (isContentSync)
                        {
                            canContentSyncResponse = CanContentSync(
                                profile,
                                contentId,
                                languageId,
                                folderId,
                                profile.Id,
                                parentFolderIds);

                            profile.SyncImpediments.AddRange(canContentSyncResponse.SyncImpediments);
                            // Every checked profile is added, whatever its impediments. Callers
                            // decide from SyncImpediments whether it can sync.
                            response.UnVerifiedProfiles.Add(profile);
                        }
                        else
                        {
                            canFolderSyncResponse = CanFolderSync(
                            profile,
                            folderId,
                            profile.Id,
                            parentFolderIds);
                            profile.SyncImpediments.AddRange(canFolderSyncResponse.SyncImpediments);
                            response.UnVerifiedProfiles.Add(profile);
                        }
                    }
                }
            }

            return response;
        }

        /// <summary>
        /// Checks whether a content given the existing profile settings.
        /// </summary>
        /// <param name="profile">The profile.</param>
        /// <param name="contentId">The content id.</param>
        /// <param name="languageId">The content language id.</param>
        /// <param name="folderId">The containing folder id.</param>
        /// <param name="profileId">The profile id.</param>
        /// <param name="parentFolderIds">The look up folder list.</param>
        /// <returns>Response.</returns>
        private static CanSyncResponse CanContentSync(
            Profile profile, 
            long contentId, 
            int languageId, 
            long folderId,
            long profileId,
            List<long> parentFolderIds)
        {
            #region Impediments
            // No check returns early, so one response can carry several impediments. A null
            // profile still runs through the later checks.
            CanSyncResponse resposne = new CanSyncResponse();

            bool isMultiSiteEnabled = false;
            bool isFolderMultiSiteEnabled = false;

            // Is it multisite?
            if (profile != null && profile.Parent != null && profile.Parent.MultiSiteFolderId > 0)
            {
                isMultiSiteEnabled = true;
                isFolderMultiSiteEnabled = CommonModel.LegacySyncDBProvider.IsFolderInMultisite(folderId, profile.Parent.MultiSiteFolderId);
            }

            if (profile == null)
            {
                resposne.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.PROFILEID_NOTEXIST, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.CHECK_PROFILEID });
            }

            // Zero and negative content ids are both reported.
            if (contentId < 1)
            {
                resposne.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.INVALIDCONTENTID, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.CHECK_PROFILEID });
            }

            // Zero and negative language ids are both reported.
            if (languageId < 1)
            {
                resposne.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.INVALIDLANGUAGEID, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.CHECK_PROFILEID });
            }

            #region Profile Settings
            if (profile != null && !profile.SynchronizeDatabase)   // Not synchronizeable
            {
                resposne.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail()
                    {
                        Value = CommonContentOrFolderSyncModel.Impediment.NOT_SYNCHRONIZEABLE,
                        Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.MANUAL_FOLDER_SYNC
                    }
                    );
            }
            // LastFullSync at DateTime.MinValue means the profile has never completed a full sync.
            if (profile != null && profile.LastFullSync <= DateTime.MinValue)  // Zero timespan
            {
                resposne.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.SYNC_NEEVER, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.INITIALIZE_PROFILE });
            }

            // Only Disabled and Bidirectional pass. Any other direction is reported.
            if (profile != null && profile.Direction != CommonModel.SyncClientSyncDirection.Disabled && profile.Direction != CommonModel.SyncClientSyncDirection.Bidirectional)
            {
                resposne.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail()
                {
                    Value = CommonContentOrFolderSyncModel.Impediment.DIRECTION_NOT_SUPPORTED,
                    Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.SET_DIRECTION_BIDIRECTIONAL
                });
            }

            // Multisite is disabled.
            if (isMultiSiteEnabled && !isFolderMultiSiteEnabled)
            {
                resposne.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.MULTISITE_NOT_IN_LIST, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.INSPECT_MULTISITE_CONFIG });
            }
            #endregion //Profile Settings

            // It checks whether content is eligible for sync
            CommonModel.IsContentSyncableParameter parameter = new CommonModel.IsContentSyncableParameter();
            parameter.ConnectionStringName = "Jallavik.DbConnection";
            parameter.ContentId = contentId;
            parameter.LanguageId = languageId;
            parameter.ProfileId = profileId;

            var handler = new CommonModel.IsContentSyncableHandler();
            CommonModel.IsContentSyncableResult result = handler.Execute(parameter);

            // A handler that fails adds nothing, so a failed eligibility query does not show up as
            // an impediment.
            if (result.IsSuccessful() && result.Records.Count > 0)
            {
                resposne.SyncImpediments.AddRange(result.Records);
            }

            var proxyAPI = ServiceProxyFactory.Create();

            // Convert profile dto to rest api dto.
            var basicProfile = new CommonModel.BasicSyncProfile();
            ProfileTranslator.TranslateToBasicSyncProfile(basicProfile, profile);

            List<CommonModel.PeerServerParentFolderStatus> parentFolderListStatus = null;
            // Any exception from the peer call or the status checks becomes ERROR_OCCURRED instead
            // of propagating.
            try
            {
                // It retrieves folder parent details from Peer server.
                parentFolderListStatus = proxyAPI.GetPeerServerParentFolderStatus(parentFolderIds, basicProfile);

                // It determines whether parent folder exists or not and if not provides a solution.
               
                if (parentFolderListStatus != null)
                {
                    // The impediment holds the same list object. Removing the current folder's
                    // entry below therefore removes it from that impediment's list too.
                    if(parentFolderListStatus.Exists(p => p != null && p.FolderId == folderId && p.Exists == false))
                    {
                        resposne.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail()
                                        {
                                            Value = CommonContentOrFolderSyncModel.Impediment.CURRENTFOLDER_NOT_EXIST,
                                            Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.CREATE_CURRENT_FOLDER,
                                            ParentFolderStatus = parentFolderListStatus
                                        });
                        // With the current folder removed, the next check reports missing
                        // ancestors only.
                        parentFolderListStatus.Remove(parentFolderListStatus.Find(p => p.FolderId == folderId));
                    }
                    if (parentFolderListStatus.Exists(p => p != null && p.FolderId != folderId && p.Exists == false))
                    {
                        resposne.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() 
                        { 
                            Value = CommonContentOrFolderSyncModel.Impediment.PARENTFOLDER_NOEXIST,
                            Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.PARENTFOLDER_SYNC_SOLUTION_NEEDED,
                            ParentFolderStatus = parentFolderListStatus
                        });
                    }
                }
            }
            catch (Exception)
            {
                resposne.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.ERROR_OCCURRED, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.CONTACT_TECHNICAL_SUPPORT });
            }

            return resposne;
            #endregion //Impediments
        }

        /// <summary>
        /// Checks whether a folder given the existing profile settings.
        /// </summary>
        /// <param name="profile">The profile.</param>
        /// <param name="folderId">The containing folder id.</param>
        /// <param name="profileId">The profile id.</param>
        /// <param name="parentFolderIds">The look up folder list.</param>
        /// <returns>Response.</returns>
        private static CanSyncResponse CanFolderSync(
            Profile profile, 
            long folderId, 
            long profileId, 
            List<long> parentFolderIds)
        {
            #region Impediments
            CanSyncResponse response = new CanSyncResponse();

            bool isMultiSiteEnabled = false;
            bool isFolderMultiSiteEnabled = false;

            // Is it multisite?
            if (profile != null && profile.Parent != null && profile.Parent.MultiSiteFolderId > 0)
            {
                isMultiSiteEnabled = true;
                isFolderMultiSiteEnabled = CommonModel.LegacySyncDBProvider.IsFolderInMultisite(folderId, profile.Parent.MultiSiteFolderId);
            }

            if (profile == null)
            {
                response.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.PROFILEID_NOTEXIST, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.CHECK_PROFILEID });
            }

            // Only negative ids are rejected here; zero passes.
            if (folderId < 0)
            {
                response.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.INVALIDFOLDER_ID, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.CHECK_PROFILEID });
            }

            #region Profile Settings
            // Unlike the content check, the sync direction is not examined for folders.
            if (profile != null && !profile.SynchronizeDatabase)   // Not synchronizeable
            {
                response.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail()
                {
                    Value = CommonContentOrFolderSyncModel.Impediment.NOT_SYNCHRONIZEABLE,
                    Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.MANUAL_FOLDER_SYNC
                }
                );
            }

            if (profile != null && profile.LastFullSync <= DateTime.MinValue)  // Zero timespan
            {
                response.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.SYNC_NEEVER, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.INITIALIZE_PROFILE });
            }

            // Multisite is disabled.
            if (isMultiSiteEnabled && !isFolderMultiSiteEnabled)
            {
                response.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.MULTISITE_NOT_IN_LIST, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.INSPECT_MULTISITE_CONFIG });
            }
            #endregion //Profile Settings

            // It checks whether folder is eligible for sync
            var parameter = new CommonModel.IsFolderSyncableParameter();
            parameter.ConnectionStringName = "Jallavik.DbConnection";
            parameter.FolderId = folderId;
            parameter.ProfileId = profileId;

            var handler = new CommonModel.IsFolderSyncableHandler();
            CommonModel.IsFolderSyncableResult result = handler.Execute(parameter);

            // A handler that fails adds nothing, so a failed eligibility query does not show up as
            // an impediment.
            if (result.IsSuccessful() && result.Records.Count > 0)
            {
                response.SyncImpediments.AddRange(result.Records);
            }

            var proxyAPI = ServiceProxyFactory.Create();

            // Convert profile dto to rest api dto.
            var basicProfile = new CommonModel.BasicSyncProfile();
            ProfileTranslator.TranslateToBasicSyncProfile(basicProfile, profile);

            // The peer is not queried for folder id 0. Neither PARENTFOLDER_NOEXIST nor
            // ERROR_OCCURRED can be raised for it.
            if (folderId != 0)
            {
                List<CommonModel.PeerServerParentFolderStatus> parentFolderListStatus = null;
                try
                {
                    // It retrieves folder parent details from Peer server.
                    parentFolderListStatus = proxyAPI.GetPeerServerParentFolderStatus(parentFolderIds, basicProfile);

                    // It determines whether parent folder exists or not and if not provides a solution.
                   
                    if (parentFolderListStatus != null)
                    {
                        // Any missing entry raises one impediment. The folder itself is not
                        // distinguished from its ancestors here.
                        if (parentFolderListStatus.Exists(p => p != null && p.Exists == false))
                        {
                            response.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail()
                                            {
                                                Value = CommonContentOrFolderSyncModel.Impediment.PARENTFOLDER_NOEXIST,
                                                Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.PARENTFOLDER_SYNC_SOLUTION_NEEDED,
                                                ParentFolderStatus = parentFolderListStatus
                                            });
                        }
                    }
                }
                catch (Exception)
                {
                    response.SyncImpediments.Add(new CommonContentOrFolderSyncModel.ImpedimentDetail() { Value = CommonContentOrFolderSyncModel.Impediment.ERROR_OCCURRED, Suggestion = CommonContentOrFolderSyncModel.ImpedimentSuggestion.CONTACT_TECHNICAL_SUPPORT });
                }
            }
            return response;
            #endregion //Impediments
        }

        /// <summary>
        /// Creates and returns a new or existing bi-directional relationship with the default profile.
        /// </summary>
        /// <param name="localSite">The local sync configuration.</param>
        /// <param name="remoteSite">The remote sync configuration.</param>
        /// <param name="remoteServerName">The remote server name.</param>
        /// <param name="multiSiteFolderId">The containing smart-form folder to create a multi-site relationship. Set to less than one for all other types of folders.</param>
        /// <param name="direction">The relationship sync direction.</param>
        /// <param name="profileType">The profile type.</param>
        /// <returns>The new or existing relationship.</returns>
        /// <remarks>
        /// If a relationship already exists, and it is in a known state, it will return the existing relationship.
        /// If it fails to save the relationship, it will throw an error.
        /// </remarks>
        public static Relationship CreateRelationship(
            SiteConfiguration localSite, 
            SiteConfiguration remoteSite, 
            string remoteServerName, 
            long multiSiteFolderId,
            CommonModel.SyncClientSyncDirection direction,
            CommonModel.ProfileType profileType = ProfileType.Standard)
        {
            // Check if relationship already exists
            Relationship result = null;

            // Database sync starts on. It is turned off when an initialized relationship between
            // the same two databases already syncs the database, so the new profile does not add a
            // second one.
            bool isSynchronizeDatabase = true;

            List<Relationship> relationships = GetRelationships();

            // The loop stops at the first match, and a match also ends the method without building
            // a profile.
            for (int i = 0; i < relationships.Count && result == null; i++)
            {
                Relationship candidate = relationships[i];

                // Connection strings are compared exactly, including case and whitespace.
                if (candidate.RemoteSite.ConnectionString == remoteSite.ConnectionString)
                {
                    // Asking for a multisite relationship throws if an uninitialized non-multisite
                    // relationship to the same remote exists. This check runs before the match
                    // test, so it can throw even when a match would follow.
                    if (multiSiteFolderId > 0 && !candidate.MultiSite.IsMultiSite &&
                        !candidate.IsInitialized)
                    {
                        throw new RelationshipNotInitializedException("An unintialized 'All Folders' relationships exists.");
                    }

                    // Same remote, check for same local.
                    if (candidate.LocalSite.Address == localSite.Address &&
                        candidate.LocalSite.SitePath == localSite.SitePath &&
                        candidate.RemoteSite.SitePath == remoteSite.SitePath &&
                        candidate.MultiSiteFolderId == multiSiteFolderId)
                    {

                        result = candidate;
                    }

                    // Checking for database synchronization.
                    if (candidate.LocalSite.ConnectionString == localSite.ConnectionString && 
                        candidate.IsInitialized && candidate.DefaultProfile.SynchronizeDatabase)
                    {
                        isSynchronizeDatabase = false;
                    }
                }
            }

            // We found one, which will always be equal to the current local/remote site config.
            if (result != null)
            {
                // Only an inactive match is reused: it is reactivated, marked Resurrected and
                // saved. An active match throws.
                if (result.Status == CommonModel.ProfileStatus.Inactive)
                {
                    // Reactivate and save. 
                    result.Status = CommonModel.ProfileStatus.Active;
                    result.State = RelationshipState.Resurrected;
                    // Save creates the remote mirror only when Id is below one. For a stored
                    // relationship it only updates.
                    result.Save(remoteServerName);
                }
                else
                {
                    throw new InvalidOperationException("Relationship already exists.");
                }
            }
            else 
            {
                result = new Relationship();
                // The remote connection string also serves as the relationship name.
                result.Name = remoteSite.ConnectionString;
                result.LocalSite = localSite;
                result.RemoteSite = remoteSite;
                result.Status = CommonModel.ProfileStatus.Active;
                result.ParentId = 0;
                result.MultiSiteFolderId = multiSiteFolderId;
                result.State = RelationshipState.New;
                // Type must be set before AddProfile, because AddProfile copies the relationship's
                // Type onto the profile.
                result.Type = profileType;

                // Create a default profile.
                var profile = result.AddProfile(true);

                // The conflict policy is set after the direction is assigned.
                profile.Direction = direction;
                ConflictResolutionResolver.SetConflictResolutionPolicy(profile);

                // Reset sync out to latest, if this option is disabled.
                // database is always default
                if (Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.LoadBalanced == 0)
                {
                    ConflictResolutionResolver.SetLoadBalancedConflictResolutionValue(profile);
                }
                
                profile.Filters = new Filter();
                profile.Schedule = ScheduleFactory.Create(CommonModel.ScheduleInterval.Never);
                profile.SynchronizeBinaries = false;
                // False when an existing relationship between the same databases already syncs the
                // database.
                profile.SynchronizeDatabase = isSynchronizeDatabase;
                profile.SynchronizeTemplates = false;
                profile.SynchronizeWorkarea = false;
                // ASSETS_ONLY in the scope is what lets GetProfiles check this profile; profiles
                // without it are skipped there.
                profile.Scope = new List<CommonModel.SyncDBScope>();
                profile.Scope.Add(CommonModel.SyncDBScope.ASSETS_ONLY);
                profile.SynchronizeAssets = true;
                profile.SynchronizePrivateAssets = true;
                profile.SynchronizeUploadedImages = true;
                profile.SynchronizeUploadedFiles = true;

                // Save it.
                result.Save(remoteServerName);
            }

            return result;
        }

        /// <summary>
        /// Gets a profile if in progress.
        /// </summary>
        /// <returns>The profile that is in progress, NULL is returned if none are in progress.</returns>
        public static Profile IsSynchronizationInProgress()
        {
            var syncDAO = DataProviderFactory.Create();
            return syncDAO.IsSynchronizationInProgress();
        }

        /// <summary>
        /// Resolves synchronization conflicts given the specified mode.
        /// </summary>
        /// <param name="syncConflictResolutionMode">The conflict resolution mode.</param>
        public static void ResolveSynchronizationConflicts(long syncConflictResolutionMode)
        {
            var syncDAO = DataProviderFactory.Create();
            syncDAO.ResolveConflicts(syncConflictResolutionMode);
        }

        /// <summary>
        /// Gets any pending conflict information.
        /// </summary>
        /// <returns>The pending conflict information.</returns>
        /// <remarks>This method doesn't mark the conflicts as reviewed.  Call this to retrieve what is in a
        /// state of "needs review".</remarks>
        public static List<ConflictReviewData> GetSynchronizationConflicts()
        {
            // Starts empty, so the result is an empty list when no review is pending.
            List<ConflictReviewData> result = new List<ConflictReviewData>();
            var syncDAO = DataProviderFactory.Create();
            if (syncDAO.IsConflictReviewPending())
            {
                result = syncDAO.GetConflictReviewData(false);
            }

            return result;
        }

        /// <summary>
        /// Marks any conflicts in the list as reviewed.
        /// </summary>
        /// <param name="reviewData">The data to mark.</param>
        public static void MarkConflictsReviewed(List<ConflictReviewData> reviewData)
        {
            var syncDAO = DataProviderFactory.Create();
            syncDAO.MarkReviewed(reviewData);
        }

        /// <summary>
        /// Gets a flat list of assets that can potentially be restored, based on the 'assets' directory.
        /// </summary>
        /// <returns>The resultset.</returns>
        public List<FileSyncNode> GetRestorableFiles()
        {
            List<FileSyncNode> results = new List<FileSyncNode>();
            // LocalSite must be set. A missing assets directory yields an empty list, not an
            // exception.
            string assetPath = Path.Combine(LocalSite.SitePath, "assets");

            if (Directory.Exists(assetPath))
            {
                results = this.GetFiles(assetPath);
            }

            return results;
        }

        /// <summary>
        /// Recursive evaluation.
        /// </summary>
        /// <param name="directory">The local path root.</param>
        /// <returns>The files list.</returns>
        private List<FileSyncNode> GetFiles(string directory)
        {
            // The result is nested: directories come first, each holding its own subtree in Nodes,
            // then this directory's files. Recursion depth follows directory depth.
            var result = new List<FileSyncNode>();

            FileSyncNode thisNode;
            // Directory.GetDirectories and Directory.GetFiles do not guarantee an order. An
            // unreadable directory throws out of the whole walk.
            foreach (var item in Directory.GetDirectories(directory))
            {
                thisNode = new FileSyncNode();
                thisNode.IsDirectory = true;
                thisNode.Path = item;
                thisNode.Nodes = this.GetFiles(item);

                result.Add(thisNode);
            }

            FileSyncNode thisFile;
            foreach (var item in Directory.GetFiles(directory))
            {
                thisFile = new FileSyncNode();
                thisFile.IsDirectory = false;
                thisFile.Path = item;

                result.Add(thisFile);
            }

            return result;
        }

        /// <summary>
        /// Gets or sets local site configruation.
        /// </summary>
        public SiteConfiguration LocalSite { get; set; }

        /// <summary>
        /// Gets or sets the remote site configuration.
        /// </summary>
        public SiteConfiguration RemoteSite { get; set; }

        /// <summary>
        /// Gets or sets the list of profiles.
        /// </summary>
        public List<Profile> Profiles { get; set; }

        /// <summary>
        /// Gets whether relationship has been initialized.
        /// </summary>
        public bool IsInitialized
        {
            get
            {
                // DefaultProfile must be set. A null status counts as no failures.
                bool result = true;
                SynchronizationStatus status = this.DefaultProfile.GetStatus();
                if (status != null)
                {
                    foreach (var entry in status.Entries)
                    {
                        // Matching ignores case, so a code such as "SyncFailed" or "FAILED_COPY"
                        // marks the relationship uninitialized.
                        if (entry.Code.ToLower().Contains("failed"))
                        {
                            result = false;
                            break;
                        }
                    }
                }
                // A never-synced default profile is uninitialized whatever its status entries say.
                if (this.DefaultProfile.LastFullSync == DateTime.MinValue)
                {
                    return false;
                }
                else
                {
                    return result;
                }
            }
        }

        /// <summary>
        /// Gets whether the this is a destination site, meaning that changes will be 
        /// applied to.
        /// </summary>
        public bool IsDestinationSite
        {
            get
            {
                // A missing legacy connection string is treated as empty, so the comparison below
                // cannot match a non-empty local string.
                string localConnectionString = string.Empty;
                if (!string.IsNullOrEmpty(CommonModel.LegacySyncConfig.ConnectionString))
                {
                    localConnectionString = CommonModel.LegacySyncConfig.ConnectionString;
                }
                // True only for direction From with equal connection strings. Both sides are
                // trimmed and lowercased, so " Server=A " equals "server=a".
                return this.DefaultProfile.Direction == CommonModel.SyncClientSyncDirection.From &&
                       this.LocalSite.ConnectionString.Trim().ToLower() == localConnectionString.Trim().ToLower();
            }
        }

        /// <summary>
        /// Gets the default profile.
        /// </summary>
        public Profile DefaultProfile { get; private set; }

        /// <summary>
        /// Gets or sets the relationship id for the remote endpoint.
        /// </summary>
        public long RemoteRelationshipId { get; set; }

        /// <summary>
        /// Gets or sets the multisite configuration for this relationship.
        /// </summary>
        public MultiSiteConfiguration MultiSite { get; set; }

        /// <summary>
        /// Gets or sets the state of the relationship.
        /// </summary>
        /// <remarks>
        /// This is used internally only when a relationship is being created on the REST API endpoint.
        /// </remarks>
        public RelationshipState State { get; set; }

        /// <summary>
        /// Gets or sets the multi-site folder to associate with this relationship.
        /// </summary>
        /// <remarks>
        /// Set to less than one, if not a multi-site folder relationship.
        /// </remarks>
        public long MultiSiteFolderId
        {
            get
            {
                // Created on first read, so MultiSite is never null after this getter runs.
                if (this.MultiSite == null)
                {
                    this.MultiSite = new MultiSiteConfiguration(-1);
                }

                return this.MultiSite.FolderId;
            }

            set
            {
                // Replaces the whole MultiSite object; any other settings on the previous instance
                // are dropped.
                this.MultiSite = new MultiSiteConfiguration(value);
            }
        }

        /// <summary>
        /// Adds a profile to the list.
        /// </summary>
        /// <param name="profile">The profile to add.</param>
        public void AddProfile(Profile profile)
        {
            this.AddProfile(profile, false);
        }

        /// <summary>
        /// Adds a profile to the list.
        /// </summary>
        /// <returns>The profile that was created.</returns>
        public Profile AddProfile()
        {
            return this.AddProfile(false);
        }

        /// <summary>
        /// Adds a profile to the list.
        /// </summary>
        /// <param name="isDefault">Whether it is the default.</param>
        /// <returns>The profile that was created.</returns>
        public Profile AddProfile(bool isDefault)
        {
            Profile profile = new Profile();
            // A non-default profile copies conflict resolution and direction from the current
            // default. The default itself, or any profile added before a default exists, gets
            // RemoteAlwaysWins and Bidirectional.
            if (!isDefault && this.DefaultProfile != null)
            {
                profile.ConflictResolution = this.DefaultProfile.ConflictResolution;
                profile.Direction = this.DefaultProfile.Direction;
            }
            else
            {
                profile.ConflictResolution = CommonModel.CmsConflictResolutionPolicy.RemoteAlwaysWins;
                profile.Direction = CommonModel.SyncClientSyncDirection.Bidirectional;
            }

            profile.Description = string.Empty;
            profile.Name = string.Empty;
            profile.Schedule = ScheduleFactory.Create(CommonModel.ScheduleInterval.Never);
            profile.Status = CommonModel.ProfileStatus.Active;
            // Database sync starts on. CreateRelationship overrides it for its default profile.
            profile.SynchronizeDatabase = true;
            profile.Filters = new Filter();

            this.AddProfile(profile, isDefault);
            return profile;
        }

        /// <summary>
        /// Adds a profile to the list.
        /// </summary>
        /// <param name="profile">The profile to add.</param>
        /// <param name="isDefault">Whether it is the default.</param>
        public void AddProfile(Profile profile, bool isDefault)
        {
            if (profile == null)
            {
                throw new ArgumentNullException("profile");
            }

            if (this.Profiles == null)
            {
                this.Profiles = new List<Profile>();
            }

            // Type is copied from the relationship when the profile is added. Changing the
            // relationship's Type later does not update profiles already added.
            profile.Parent = this;
            if (profile.Parent != null)
            {
                profile.Type = profile.Parent.Type;
            }

            // No duplicate check: the same instance added twice is listed twice.
            this.Profiles.Add(profile);
            if (isDefault)
            {
                this.SetDefaultProfile(profile);
            }
        }
        
        /// <summary>
        /// Deletes a profile from the list.
        /// </summary>
        /// <param name="id">Id of the profile to delete.</param>
        public void DeleteProfile(long id)
        {
            bool found = false;
            for (int profileCount = 0; profileCount < this.Profiles.Count && !found; profileCount++)
            {
                if (this.Profiles[profileCount].Id == id)
                {
                    // Only Delete is called on the profile; its entry stays in Profiles.
                    this.Profiles[profileCount].Delete();
                }
            }
        }

        /// <summary>
        /// Persists and commits changes to the data source.
        /// </summary>
        public void SaveAll()
        {
            // Only for a relationship that is already stored (Id 1 or above). The relationship is
            // saved before its profiles.
            if (this.Id < 1)
            {
                throw new InvalidOperationException("This operation is not valid for new relationships.");
            }

            this.Save();
            foreach (var profile in this.Profiles)
            {
                profile.Save();
            }
        }

        /// <summary>
        /// Saves a relationship.
        /// </summary>
        public void Save()
        {
            this.Save(null);
        }

        /// <summary>
        /// Saves a relationship.
        /// </summary>
        /// <param name="remoteServerName">The remote server name to call.  This is used to create a mirrored relationship on the remote site.  Only used for new relationships.  NULL to ignore.</param>
        public void Save(string remoteServerName)
        {
            var syncDAO = DataProviderFactory.Create();
            // Below one means not stored yet. The relationship is added first, and
            // UpdateRelationship below still runs for it.
            if (this.Id < 1)
            {
                Relationship returnRelation = syncDAO.AddRelationship(this);

                // The stored copy returned by the add decides the type and is what gets mirrored
                // on the remote.
                if (!string.IsNullOrEmpty(remoteServerName) && !this.MultiSite.IsMultiSite && returnRelation.Type != ProfileType.Filtered && returnRelation.Type != ProfileType.FilteredFromServerSide)
                {
                    var proxy = ServiceProxyFactory.Create();
                    proxy.CreateRemoteRelationship(returnRelation, remoteServerName);
                }
            }

            // Runs for both new and existing relationships.
            syncDAO.UpdateRelationship(this);
        }

        /// <summary>
        /// Deletes a relationship and any associated sync profiles.
        /// </summary>
        public void Delete()
        {
            // Recurring schedules are reset to Never and saved before the relationship is deleted.
            // Profiles already at Never are not re-saved.
            foreach (var profile in this.Profiles)
            {
                if (profile.Schedule.Recurrence != CommonModel.ScheduleInterval.Never)
                {
                    profile.Schedule = ScheduleFactory.Create(CommonModel.ScheduleInterval.Never);
                    profile.Save();
                }
            }

            var syncDAO = DataProviderFactory.Create();
            syncDAO.DeleteRelationship(this.Id);
        }

        /// <summary>
        /// Initializes a relationship by doing a full load.
        /// </summary>
        /// <param name="userId">The user Id.</param>
        public void Initialize(long userId)
        {
            // The full load runs through the default profile only, so DefaultProfile must be set.
            this.DefaultProfile.Sync(userId);
        }

        /// <summary>
        /// Sets the default profile for this relationship.
        /// </summary>
        /// <param name="newDefaultProfile">The new default profile.</param>
        private void SetDefaultProfile(Profile newDefaultProfile)
        {
            // Profiles are compared by reference. If newDefaultProfile is not in the list, every
            // profile is marked non-default and DefaultProfile keeps its previous value.
            if (this.Profiles != null)
            {
                foreach (var profile in this.Profiles)
                {
                    if (profile != newDefaultProfile)
                    {
                        profile.IsDefault = false;
                    }
                    else
                    {
                        profile.IsDefault = true;
                        this.DefaultProfile = profile;
                    }
                }
            }
        }
    }
}
