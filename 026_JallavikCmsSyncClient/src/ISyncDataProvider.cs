using Jallavik.FileSync.Common;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Client
{
    /// <summary>
    /// Local store for relationships, profiles, scope settings, conflicts and sync history.
    /// </summary>
    public interface ISyncDataProvider
    {
        #region Relationship Functions

        /// <summary>
        /// Both overloads give serverType a default, so a call with no arguments or only serverType
        /// is ambiguous and will not compile.
        /// </summary>
        List<Relationship> GetRelationships(int serverType = 0);

        List<Relationship> GetRelationships(int serverType = 0, bool isFilteredSync = false);

        /// <summary>
        /// Stores extra argument text against a relationship or profile id; GetExternalArgs reads
        /// it back.
        /// </summary>
        void SetExternalArgs(Int64 id, string externalArgs);
        string GetExternalArgs(Int64 id);

        Relationship GetRelationship(Int64 id);

        Relationship AddRelationship(Relationship relationship);

        void UpdateRelationship(Relationship relationship);

        void DeleteRelationship(Int64 id);

        #endregion

        #region Profile Functions

        List<Profile> GetProfiles(Int64 relationshipId);

        Profile GetProfile(Int64 id);

        Profile AddProfile(Profile profile);

        void UpdateProfile(Profile profile);

        void DeleteProfile(Int64 id);

        void DeletePackageProfile(Int64 id);

        #endregion

        /// <summary>
        /// Gives the next scheduled run for a profile.
        /// </summary>
        DateTime GetNextRunTime(Int64 profileId);

        /// <summary>
        /// Returns the profile whose sync is running, judging by its return type.
        /// </summary>
        Profile IsSynchronizationInProgress();

        /// <summary>
        /// The overload with profileId lets an existing profile keep its own name when it is
        /// checked again.
        /// </summary>
        bool ProfileNameExists(string name, Int64 profileId,Int64 parentId);
        bool ProfileNameExists(string name, Int64 parentId);

        /// <summary>
        /// Gets the configurations for all sync scopes
        /// </summary>
        List<ScopeConfiguration> getScopeConfigurations();

        /// <summary>
        /// Gets the configurations for a single sync scope
        /// </summary>
        /// <param name="scopeSTR">Name of the scope to return configuration data for</param>
        ScopeConfiguration getScopeConfiguration(string scopeSTR);

        /// <summary>
        /// Adds a scope configuration to a SyncMaster database
        /// </summary>
        /// <param name="scope">the ScopeConfiguration object to be added</param>
        /// <returns>returns the same ScopeConfiguration object on success, else returns null</returns>
        ScopeConfiguration addScopeConfiguration(ScopeConfiguration scope);

        /// <summary>
        /// Companion to addScopeConfiguration for saving changes to an existing scope.
        /// </summary>
        ScopeConfiguration updateScopeConfiguration(ScopeConfiguration scope);

        DbSyncSettings GetItem(long id);
        void Update(DbSyncSettings settings);
        string GetFolderPathForID(long folderID);
        List<long> GetParentFolderIds(long folderID);
        string GetFolderName(long folderId);
        bool ConflictsExist();
        /// <summary>
        /// The mode is passed as a number that selects how conflicts are settled.
        /// </summary>
        void ResolveConflicts(long syncConflictResolutionMode);
        bool IsConflictReviewPending();
        /// <summary>
        /// Passing false lists the entries still waiting for review; MarkReviewed then records them
        /// as reviewed.
        /// </summary>
        List<ConflictReviewData> GetConflictReviewData(bool isReviewed);
        void MarkReviewed(List<ConflictReviewData> reviewData);
        /// <summary>
        /// Loads base tables for the given scope model, keyed by the entity hash key string.
        /// </summary>
        void LoadBaseTablesByScopeModel(SyncScopeModel modelToLoad, string entityIdHashKey);
        List<SyncHistoryData> GetHistoryData();
        bool IsStaged();
    }
}
