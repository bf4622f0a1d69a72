/*
 * Prepares an ISyncProfileView for adding, editing, viewing or deleting a synchronization profile.
 * InitializeView first gets the scope configurations from the application cache, loading and
 * caching them if they are absent. Then, depending on the mode, it loads the profile or creates
 * one under its parent relationship, sets CanSave and CanEdit, and binds the view. Save and the
 * inherited DeleteProfile report SQL errors through the view. A recursive helper builds a folder
 * and content tree, marking items already in the profile's package content.
 */
using System;

namespace Jallavik.Cms.Sync.Presenters
{
    using Jallavik.Cms.Sync.Client;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Common.Cache;

    public class SyncProfilePresenter : SyncPresenterBase
    {
        /// <summary>
        /// Static, so every presenter instance reads and writes the same cache entry.
        /// </summary>
        public static readonly string cacheKey = "SyncProfilePresenter.view.ScopeConfigs";
        private ISyncProfileView _view;
        private ContentAPI _contentApi;

        /// <summary>
        /// Static, so loading of scope configurations is serialized across all presenter instances.
        /// </summary>
        private static readonly object padlock = new object();

        public SyncProfilePresenter(ISyncProfileView view)
            : base(view)
        {
            this._view = view;
            this._contentApi = new ContentAPI();
        }

        /// <summary>
        /// Set only by the mode initializers, and only for a positive id; otherwise it keeps its
        /// earlier value, which is false on a new presenter.
        /// </summary>
        public bool CanSave
        {
            get;
            private set;
        }

        public bool CanEdit
        {
            get;
            private set;
        }

        public void InitializeView(long id, ProfilePresentationMode mode)
        {
            // Runs for every mode, including None, before any mode-specific loading.
            this._view.ScopeConfigs = GetScopeConfigurations();

            switch (mode)
            {
                case ProfilePresentationMode.Add:
                    this.InitializeAddMode(id);
                    break;
                case ProfilePresentationMode.Edit:
                    this.InitializeEditMode(id);
                    break;
                case ProfilePresentationMode.Delete:
                // Delete shares the read-only setup, so CanSave and CanEdit are false in both
                // modes.
                case ProfilePresentationMode.View:
                    this.InitializeViewMode(id);
                    break;
                default:
                    break;
            }
        }

        public void Save(Profile profile)
        {
            try
            {
                profile.Save();
            }
            catch(System.Data.SqlClient.SqlException)
            {
                _view.DisplayError("SQL error occurred.");
            }
        }

        #region Helper Methods

        /// <summary>
        /// Here the id names the parent relationship, not a profile; the new profile comes from
        /// that relationship's AddProfile.
        /// </summary>
        private void InitializeAddMode(long parentId)
        {
            if (parentId > 0)
            {
                this.CanSave = true;
                this.CanEdit = true;
                                
                Relationship parent = Relationship.GetRelationship(parentId);
                this._view.Data = parent.AddProfile();
                this._view.Bind();
            }
            else
            {
                _view.DisplayError("Invalid profile ID.");
            }
        }

        private void InitializeEditMode(long profileId)
        {
            if (profileId > 0)
            {
                this.CanSave = true;
                this.CanEdit = true;

                // The loaded profile goes straight to the view, and the flags above allow saving
                // and editing it.
                Profile profile = Profile.GetProfile(profileId);
                this._view.Data = profile;
                this._view.Bind();
            }
            else
            {
                _view.DisplayError("Invalid profile ID.");
            }
        }

        private void InitializeViewMode(long profileId)
        {
            if (profileId > 0)
            {
                this.CanSave = false;
                this.CanEdit = false;

                // we can grab the current profile
                Profile profile = Profile.GetProfile(profileId);
                this._view.Data = profile;   

                this._view.Bind();
            }
            else
            {
                _view.DisplayError("Invalid profile ID.");
            }
        }

        /// <summary>
        /// Multisite relationships start the tree at their domain folder; all others start at
        /// folder id 0.
        /// </summary>
        private ContentNode GetPackageContent(Relationship relationship)
        {
            long folderId = 0;
            if (relationship.MultiSite.IsMultiSite)
            {
                folderId = relationship.MultiSite.FolderId;
            }
            
            FolderData domain = _contentApi.GetFolderById(folderId, false, true);
            return GetPackageContent(domain);
        }

        /// <summary>
        /// Builds one node for the folder, recurses into each child folder, then adds one leaf per
        /// content item; returns null when the folder is null.
        /// </summary>
        private ContentNode GetPackageContent(FolderData folder)
        {
            ContentNode node = null;
            if (folder != null)
            {
                node = new ContentNode();
                node.Id = folder.Id;
                node.Name = folder.Name;
                node.IsFolder = true;
                node.IsMultiSiteFolder = folder.IsDomainFolder;

                FolderData[] childFolders = _contentApi.GetChildFolders(folder.Id, false, EkEnumeration.FolderOrderBy.Name);
                if (childFolders != null)
                {
                    foreach (FolderData childFolder in childFolders)
                    {
                        // Each child is reloaded by id before recursion, and the recursive result
                        // is added to this node as returned.
                        FolderData childSubFolder = _contentApi.GetFolderById(childFolder.Id, false, true);
                        node.Nodes.Add(GetPackageContent(childSubFolder));
                    }
                }

                int totalPages = 1;
                ContentData[] childAssets = _contentApi.GetChildContentByFolderId(folder.Id, false, "Title", 0, ref totalPages, int.MaxValue);
                if (childAssets != null)
                {
                    foreach (ContentData asset in childAssets)
                    {
                        ContentNode assetNode = new ContentNode();
                        assetNode.Id = asset.Id;
                        assetNode.Name = asset.Title;
                        assetNode.IsFolder = false;
                        // Needs _view.Data to be set already. An asset is selected when its id
                        // appears in the profile's PackageContent, and stays unselected when that
                        // collection is null.
                        if (_view.Data.PackageContent != null)
                        {
                            assetNode.IsSelected = _view.Data.PackageContent.Contains(asset.Id);
                        }
                        node.Nodes.Add(assetNode);
                    }
                }
            }

            return node;
        }

        private List<ScopeConfiguration> GetScopeConfigurations()
        {
            List<ScopeConfiguration> scopeConfigs = null;
            
            // A cache hit skips the lock entirely; only a miss reaches the load below.
            scopeConfigs = ApplicationCache.Get<List<ScopeConfiguration>>(cacheKey);
            if (scopeConfigs == null)
            {
                lock (padlock)
                {
                    if (scopeConfigs == null)
                    {
                        // Loading and inserting happen under padlock, so other instances wait
                        // rather than loading in parallel.
                        scopeConfigs = ScopeConfiguration.GetScopeConfigurations();
                        ApplicationCache.Insert(cacheKey, scopeConfigs);
                    }
                }
            }

            return scopeConfigs;
        }
        #endregion
    }
}
