/*
 * Reindexes search data when taxonomies change. Taxonomy add, update, delete and copy events go
 * straight to the crawler, with Category-type taxonomies left out of add and update. Assign and
 * remove requests come in two forms: plain requests carry a comma-separated id list and an item
 * type, which the private dispatcher routes to content, folder, user or group refresh helpers;
 * sync requests carry folder ids that are reloaded and reindexed directly. Each refresh reloads
 * the current item through a manager and hands it to the shared crawler, so removal and assignment
 * use the same path.
 */
using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Organization;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Search.Strategies
{
	/// <summary>
	/// Summary description for SearchTaxonomyStrategy.
	/// </summary>
    class SearchTaxonomyStrategy : TaxonomyStrategy
    {
        private ICrawler Crawler { get; set; }
        private readonly IContentManager _contentManager;
        /// <summary>
        /// Used by both sync handlers and by UpdateFolders to reload folders by id before
        /// reindexing.
        /// </summary>
        private readonly IFolderManager _folderManager;

        #region Constructor
        /// <summary>
        /// Create a new instance of the <see cref="SearchTaxonomyStrategy"/> class
        /// </summary>
        public SearchTaxonomyStrategy()
        {
            Log.WriteStartMethod();
            // The folder manager and the crawler are resolved once per instance here; the handlers
            // below only use these stored references.
            _contentManager = ObjectFactory.GetContent();
            _folderManager = ObjectFactory.GetFolder();
            Crawler = ObjectFactory.GetCrawler();
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterAdd(TaxonomyData taxonomyData, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_taxonomyadd event.
        /// This event listener will safe-update items in the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnAfterAdd(TaxonomyData taxonomyData, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            // A null payload or a Category-type taxonomy is skipped, so only other taxonomy types
            // reach the index on add.
            if (taxonomyData != null && taxonomyData.TaxonomyType != Jallavik.Cms.Common.EkEnumeration.TaxonomyType.Category)
            {
                this.Crawler.AddTaxonomyItem(taxonomyData);
            }
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterUpdate(TaxonomyData taxonomyData, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_taxonomyupdate event.
        /// A taxonomy item has been updated.
        /// This event listener will safe-update items in the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnAfterUpdate(TaxonomyData taxonomyData, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            // Same filter as on add: nothing is sent for null data or Category-type taxonomies.
            if (taxonomyData != null && taxonomyData.TaxonomyType != Jallavik.Cms.Common.EkEnumeration.TaxonomyType.Category)
            {
                this.Crawler.UpdateTaxonomyItem(taxonomyData);
            }
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterDelete(long id, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_taxonomydelete event.
        /// This event listener will delete folder items to the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnAfterDelete(long id, int languageId, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            // Unlike add and update, deletion has no type filter, so every id is sent to the
            // crawler.
            this.Crawler.DeleteTaxonomyItem(id);
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterCopy(long sourceId, long newId, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_taxonomycopy event.
        /// A taxonomy item node has been copied
        /// This event listener will safe-update taxonomy items in the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnAfterCopy(long sourceId, long newId, int languageId, bool deleteSource, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            this.Crawler.UpdateTaxonomyItem(null);
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterAssignItem(TaxonomyRequest request, CmsEventArgs eventArgs)
        /// <summary>
        /// Called after items are assigned to a taxonomy
        /// </summary>
        /// <param name="request">Information regarding the request to perform</param>
        public override void OnAfterAssignItem(TaxonomyRequest request, CmsEventArgs eventArgs)
        {
            // The item type decides what kind of object the ids in TaxonomyIdList name; GetIdList
            // turns the comma-separated string into numbers, and a null or empty string gives no
            // work.
            OnAfterAssignItem(request.TaxonomyItemType, GetIdList(request.TaxonomyIdList));
        }

        /// <summary>
        /// Called after item(s) are assigned to the synchronized taxonomies
        /// </summary>
        /// <param name="request">Information regarding the request to perform</param>
        public override void OnAfterAssignItem(TaxonomySyncRequest request, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            // Sync requests for Category-type taxonomies are ignored entirely.
            if (request.TaxonomyType != EkEnumeration.TaxonomyType.Category)
            {
                // Each id in SyncIdList is treated as a folder id; folders the manager returns as
                // null are skipped, so one missing id does not stop the others.
                foreach (long targetId in GetIdList(request.SyncIdList))
                {
                    FolderData targetFolder = _folderManager.GetItem(targetId, false);

                    if (targetFolder != null)
                    {
                        Crawler.UpdateFolder(targetFolder);
                    }
                }
            }
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterRemoveItem(TaxonomyRequest request, CmsEventArgs eventArgs)
        /// <summary>
        /// Called after item(s) removed from multiple taxonomies
        /// </summary>
        /// <param name="request">Information regarding the request to perform</param>
        public override void OnAfterRemoveItem(TaxonomyRequest request, CmsEventArgs eventArgs)
        {
            // Removal reuses the assignment dispatcher: since every helper reloads each item and
            // reindexes its current state, the same refresh covers items leaving a taxonomy.
            OnAfterAssignItem(request.TaxonomyItemType, GetIdList(request.TaxonomyIdList));
        }

        /// <summary>
        /// Called after item(s) removed from the synchronized taxonomies
        /// </summary>
        /// <param name="request">Information regarding the request to perform</param>
        public override void OnAfterRemoveItem(TaxonomySyncRequest request, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            // Mirrors the sync assign handler: Category types are skipped and each loaded folder
            // is reindexed.
            if (request.TaxonomyType != EkEnumeration.TaxonomyType.Category)
            {
                foreach (long targetId in GetIdList(request.SyncIdList))
                {
                    FolderData targetFolder = _folderManager.GetItem(targetId, false);

                    if (targetFolder != null)
                    {
                        Crawler.UpdateFolder(targetFolder);
                    }
                }
            }
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterAssignItem(EkEnumeration.TaxonomyItemType itemType, List<long> ids)

        /// <summary>
        /// Routes ids by item type: content-like types go to UpdateContent, folder, list and root
        /// types go to UpdateFolders, and users and user groups go to their own helpers. Any other
        /// type matches no case and nothing is reindexed. Example: itemType Folder with ids [5, 9]
        /// reindexes folders 5 and 9.
        /// </summary>
        private void OnAfterAssignItem(EkEnumeration.TaxonomyItemType itemType, List<long> ids)
        {
            switch (itemType)
            {
                case EkEnumeration.TaxonomyItemType.Content:
                case EkEnumeration.TaxonomyItemType.ContentChild:
                case EkEnumeration.TaxonomyItemType.ContentFolder:
                case EkEnumeration.TaxonomyItemType.ContentTaxonomy:
                case EkEnumeration.TaxonomyItemType.SitemapTaxonomy:
                case EkEnumeration.TaxonomyItemType.TaxonomyTree:
                    UpdateContent(ids);
                    break;
                case EkEnumeration.TaxonomyItemType.Folder:
                case EkEnumeration.TaxonomyItemType.List:
                case EkEnumeration.TaxonomyItemType.Root:
                    UpdateFolders(ids);
                    break;
                case EkEnumeration.TaxonomyItemType.User:
                    UpdateUsers(ids);
                    break;
                case EkEnumeration.TaxonomyItemType.UserGroup:
                    UpdateGroups(ids);
                    break;
            }
        }

        /// <summary>
        /// Loads each folder by id and reindexes it; ids with no folder are skipped.
        /// </summary>
        private void UpdateFolders(List<long> ids)
        {
            foreach (long id in ids)
            {
                FolderData folder = _folderManager.GetItem(id, false);

                if (folder != null)
                {
                    this.Crawler.UpdateFolder(folder);
                }
            }
        }

        /// <summary>
        /// An id may name either a content item or a library media item: it is first looked up as
        /// content by Id, and only if that yields nothing is it looked up as library data by
        /// MediaId.
        /// </summary>
        private void UpdateContent(List<long> ids)
        {
            // Both managers are created once per call in Admin access mode and reused across every
            // id.
            Jallavik.Cms.Framework.Content.ContentManager contentManager = new Jallavik.Cms.Framework.Content.ContentManager(Framework.ApiAccessMode.Admin);
            Jallavik.Cms.Framework.Content.LibraryManager libManager = new Jallavik.Cms.Framework.Content.LibraryManager(Framework.ApiAccessMode.Admin);

            foreach (long id in ids)
            {
                ContentCriteria criteria = new ContentCriteria();

                criteria.Filters.Add(
                    new CriteriaFilter<ContentProperty>(ContentProperty.Id, CriteriaFilterOperator.EqualTo, id));

                List<ContentData> data = contentManager.GetList(criteria);

                if (data != null && data.Count > 0)
                {
                    foreach (ContentData content in data)
                    {
                        this.Crawler.UpdateContent(content);
                    }
                    // Skips the library lookup once the id has matched content, so within this
                    // loop an id is not indexed as both.
                    continue;
                }

                LibraryCriteria libCriteria = new LibraryCriteria();

                libCriteria.Filters.Add(
                    new CriteriaFilter<LibraryProperty>(LibraryProperty.MediaId, CriteriaFilterOperator.EqualTo, id));

                List<LibraryData> libraryData = libManager.GetList(libCriteria);

                // A null library list is skipped; an empty one simply indexes nothing, and the id
                // is dropped without notice.
                if (libraryData != null)
                {
                    foreach (LibraryData lib in libraryData)
                    {
                        this.Crawler.UpdateLibraryItem(lib);
                    }
                }
            }
        }

        /// <summary>
        /// Loads each community group by id through a group API obtained once per call and
        /// reindexes those that are found.
        /// </summary>
        private void UpdateGroups(List<long> ids)
        {
            Jallavik.Cms.Community.ICommunityGroup communityManager = ObjectFactory.GetCommunityGroup();

            foreach (long id in ids)
            {
                CommunityGroupData group = communityManager.GetGroup(id);

                if (group != null)
                {
                    this.Crawler.UpdateGroup(group);
                }
            }
        }

        /// <summary>
        /// Loads each user in Admin access mode and reindexes those that exist; missing users are
        /// skipped.
        /// </summary>
        private void UpdateUsers(List<long> ids)
        {
            Jallavik.Cms.Framework.User.UserManager userManager = new Framework.User.UserManager(Jallavik.Cms.Framework.ApiAccessMode.Admin);
            foreach (long id in ids)
            {
                UserData user = userManager.GetItem(id);

                if (user != null)
                {
                    this.Crawler.UpdateUser(user);
                }
            }
        }

        #endregion

        #region GetIdList(string idList)

        /// <summary>
        /// Splits on commas, dropping empty pieces, and parses each piece as a long. Example:
        /// "12,,40" yields [12, 40], and null or "" yields an empty list, never null. A piece that
        /// is not a number, such as "x", makes long.Parse throw, and the whole handler fails.
        /// </summary>
        private static List<long> GetIdList(string idList)
        {
            List<long> idConvertedList = null;

            if (!string.IsNullOrEmpty(idList))
            {
                List<string> tempIdList = new List<string>(idList.Split(new string[] { "," }, System.StringSplitOptions.RemoveEmptyEntries));
                idConvertedList = tempIdList.ConvertAll((string idString) =>
                {
                    // long.Parse accepts surrounding spaces, so "1, 2" parses; values beyond the
                    // long range throw OverflowException.
                    return long.Parse(idString);
                });
            }
            else
            {
                idConvertedList = new List<long>();
            }
            return idConvertedList;
        }
        #endregion
    }
}
