/*
 * Drives the synchronization relationships list. InitializeView loads the relationships for a
 * server type and binds them, and DeleteRelationship removes one; both turn SQL errors into view
 * messages. The Enable properties, together with the version and custom-configuration checks, tell
 * the view which actions to offer. EnableForceSync reads the list loaded by InitializeView, so it
 * gives a meaningful answer only after that call.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Sync.Client;
using Jallavik.FileSync.Common;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Presenters
{
    public class SyncRelationshipsPresenter : SyncPresenterBase
    {
        private ISyncRelationshipsListView _view;
        private readonly SiteAPI _siteApi;

        public SyncRelationshipsPresenter(ISyncRelationshipsListView view)
            : base(view)
        {
            if (null == view)
            {
                throw new System.ArgumentNullException("view");
            }

            _view = view;
            _siteApi = new SiteAPI();
        }

        public void InitializeView(int serverType = 0)
        {
            try
            {
                _view.Relationships = Relationship.GetRelationships(serverType, false);
                _view.Bind();
            }
            catch (System.Data.SqlClient.SqlException)
            {
                _view.DisplayError("SQL error occurred.");
            }
        }
        public void DeleteRelationship(Relationship relationship)
        {
            // A null relationship is rejected before any deletion is attempted.
            if (null == relationship)
            {
                throw new System.ArgumentNullException("relationship");
            }

            try
            {
                relationship.Delete();
            }
            catch (System.Data.SqlClient.SqlException)
            {
                _view.DisplayError("SQL error occurred.");
            }
        }

        public bool EnableForceSync
        {
            get
            {
                // True only when force initial sync is enabled in LegacySyncConfig, the local site
                // is not multisite, and exactly one relationship was loaded; with two
                // relationships, or before InitializeView, it is false.
                return LegacySyncConfig.EnableForceInitialSync && !IsLocalSiteMultiSite() && _view.Relationships != null && _view.Relationships.Count == 1;
            }
        }

        public bool EnableSyncConflictReview
        {
            get
            {
                // Reads the site state on every access; nothing is cached here.
                return _siteApi.EkSiteRef.IsSyncReviewPending();
            }
        }

        public bool EnableSyncConflictResolution
        {
            get
            {
                return _siteApi.EkSiteRef.SyncConflictsExist();
            }
        }
        
        public bool IsValidVersion
        {
            get
            {
                return _siteApi.EkSiteRef.IsValidVersion();
            }
        }

        public bool isCustomConfigAvailable()
        {
            // True only when at least one custom entity is configured; null and empty lists both
            // give false.
            bool configAvailable = false;

            List<string> configuredEntities = _siteApi.EkSiteRef.GetAllCustomEntities();
            if (configuredEntities != null && configuredEntities.Count > 0)
            {
                configAvailable = true;
            }

            return configAvailable;
        }

        private bool IsLocalSiteMultiSite()
        {
            // A null list, an empty list or a single site all count as not multisite; two or more
            // sites do.
            List<FolderData> msites = _siteApi.EkSiteRef.GetSites();
            return (null != msites && msites.Count > 1);
        }
    }
}
