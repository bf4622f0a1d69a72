/*
 * Fills an ISyncPreviewView with the preview of one synchronization profile. Initialize loads the
 * profile, optionally overrides its direction and preview type, and copies both onto the view. It
 * then fetches preview data through getPreviewData, which serves it from the application cache or
 * recomputes it and refreshes the cache. For multisite relationships the parent's common folder
 * lists are rebuilt before each fetch, and failures are reported as localized messages from
 * SiteAPI.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Cache;
using Jallavik.Cms.Sync.Client;
using Jallavik.FileSync.Common;
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Presenters
{
    public class SyncPreviewPresenter
    {
        private SiteAPI _siteApi;
        private ISyncPreviewView _view;
        private object cacheLock = new object();

        public SyncPreviewPresenter(ISyncPreviewView view)
        {
            _view = view;
            _siteApi = new SiteAPI();
        }

        public void Initialize(long id)
        {
            // Keeps the profile's stored direction and preview type and allows a cached preview.
            Initialize(id, SyncClientSyncDirection.Unknown, SyncPreviewType.None, true);
        }

        public void Initialize(long id, SyncClientSyncDirection direction, SyncPreviewType type, bool fromCache)
        {

            Profile profile = Profile.GetProfile(id);
            if (profile != null)
            {
                // Unknown and None mean "keep the stored value"; any other value overwrites the
                // profile's setting before it is copied to the view.
                if (direction != SyncClientSyncDirection.Unknown)
                {
                    profile.Direction = direction;
                }
                if (type != SyncPreviewType.None)
                {
                    profile.PreviewType = type;
                }
                _view.Direction = profile.Direction;
                _view.PreviewType = profile.PreviewType;

                try
                {
                    _view.Data = getPreviewData(profile, fromCache);
                }
                catch
                {
                    _view.DisplayError(this._siteApi.EkMsgRef.GetMessage("sync service error"));
                }

                _view.Bind();
            }
            else
            {
                _view.DisplayError(this._siteApi.EkMsgRef.GetMessage("sync error no syncid"));
            }
        }

        private SyncPreviewData getPreviewData(Profile profile, bool fromCache)
        {
            SyncPreviewData previewData = null;
            // Each profile gets its own cache entry, so profile 42 uses the key
            // CKsyncPreviewData42 and a fresh preview of one profile never replaces another's.
            string cacheKey = string.Format("CKsyncPreviewData{0}", profile.Id);

            //If MultiSite relationship, set CommonFolderIds and Paths
            if (profile.Parent.MultiSite.IsMultiSite)
            {
                PrepareMultiSiteRelationship(profile.Parent);
            }
            
            if (fromCache)
            {
                previewData = ApplicationCache.Get<SyncPreviewData>(cacheKey);
                if (previewData == null)
                {
                    // The lock serializes the Preview call and cache insert only among callers
                    // sharing this presenter instance, because cacheLock is an instance field.
                    lock (cacheLock)
                    {
                        if (previewData == null)
                        {
                            previewData = profile.Preview();
                            ApplicationCache.Insert(cacheKey, previewData);
                        }
                    }
                }
            }
            else
            {
                // Skips the cache read but still stores the new result, so later cached calls see
                // it.
                previewData = profile.Preview();
                ApplicationCache.Insert(cacheKey,previewData);
            }

            return previewData;
        }

        /// <summary>
        /// Rebuilds the common folder lists from scratch: ID 0 for the site root, then every child
        /// folder that is not a domain folder.
        /// </summary>
        private void PrepareMultiSiteRelationship(Relationship relationship)
        {
            ContentAPI api = new ContentAPI();

            // New lists replace any earlier ones, so repeated calls do not accumulate entries.
            relationship.MultiSite.CommonFolderIds = new List<long>();
            relationship.MultiSite.CommonFolderPaths = new List<string>();

            //Add site root
            relationship.MultiSite.CommonFolderIds.Add(0);

            // Root id 0 gets no matching path, so CommonFolderPaths stays one entry shorter than
            // CommonFolderIds: the path at index i belongs to the id at index i+1.
            FolderData[] folders = api.GetChildFolders(0, true, Jallavik.Cms.Common.EkEnumeration.FolderOrderBy.Id);
            if (folders != null)
            {
                foreach (FolderData folder in folders)
                {
                    // Domain folders are left out of both lists; with children A (normal), B
                    // (domain) and C (normal), the ids become 0, A, C.
                    if (folder.FolderType != (int)EkEnumeration.FolderType.Domain)
                    {
                        relationship.MultiSite.CommonFolderIds.Add(folder.Id);
                        relationship.MultiSite.CommonFolderPaths.Add(folder.NameWithPath);
                    }
                }
            }
        }
    }
}
