using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.BusinessObjects.Caching;

namespace Jallavik.Cms.BusinessObjects.Caching.Organization
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    using MenuData = Jallavik.Cms.Organization.MenuData;
    using MenuItemData = Jallavik.Cms.Organization.MenuItemData;

    /// <summary>
    /// Defines a menu cache class.
    /// All methods either store or retrieve cached menus.
    /// </summary>
    public class MenuCache : CacheService<IMenuManager>, IMenuManager
    {
        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.MenuCache class.
        /// </summary>
        public MenuCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.MenuCache class with a specified cache lifetime.
        /// </summary>
        /// <param name="cacheSeconds">Specifies the cache lifetime.</param>
        public MenuCache(int cacheSeconds)
            : base(cacheSeconds) { }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.MenuCache class with specified cache
        /// lifetime and expiration methodology.
        /// </summary>
        /// <param name="cacheSeconds">Specifies the cache lifetime.</param>
        /// <param name="expirationType">Specifies the expiration methodology.</param>
        public MenuCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType) { }

        /// <summary>
        /// Gets the prefix which indentifies entries pertaining to the Menu module.
        /// </summary>
        protected override string KeyPrefix
        {
            // This prefix matches the second entry returned by CreateSegmentKeys; keep the two in
            // step.
            get { return "Segment:Jallavik:Menu"; }
        }

        /// <summary>
        /// Adds a given menu.
        /// </summary>
        /// <param name="menuData">Specifies the menu to add.</param>
        /// <returns>Menu information if the operation is successful.</returns>
        public MenuData Add(MenuData menuData)
        {
            // The three Add overloads pass straight to the service and clear no cached entries.
            return Service.Add(menuData);
        }

        /// <summary>
        /// Adds a given menu item.
        /// </summary>
        /// <param name="menuItemData">Specifies the menu item to add.</param>
        /// <returns>Menu item information if the operation is successful.</returns>
        public MenuItemData Add(MenuItemData menuItemData)
        {
            return Service.Add(menuItemData);
        }

        /// <summary>
        /// Adds a given sub menu.
        /// </summary>
        /// <param name="subMenuData">Specifies the sub menu to add.</param>
        /// <returns>Sub menu information if the operation is successful.</returns>
        public SubMenuData Add(SubMenuData subMenuData)
        {
            return Service.Add(subMenuData);
        }

        /// <summary>
        /// Deletes the Menu with the given identifier.
        /// </summary>
        /// <param name="id">Specifies the menu identifier.</param>
        public void DeleteMenu(long id)
        {
            Service.DeleteMenu(id);
            // The menu's segment is cleared only after the service delete returns; if the service
            // throws, the cache is left as it was.
            InvalidateCacheSegment(GetCacheKey(id));
        }

        /// <summary>
        /// Deletes the Menu Item with the given identifier.
        /// </summary>
        /// <param name="id">Specifies the menu item identifier.</param>
        public void DeleteMenuItem(long id)
        {
            // The item is read before it is deleted because its ParentId is needed to clear the
            // parent menu's segment, and it may no longer be found once deleted.
            MenuItemData menuItemData = Service.GetMenuItem(id);
            Service.DeleteMenuItem(id);
            InvalidateCacheSegment(GetCacheKey(menuItemData.ParentId));
            InvalidateCacheSegment(GetMenuItemCacheKey(id));
        }

        /// <summary>
        /// Retrieves the menu with the given identifier.
        /// </summary>
        /// <param name="id">Specifies the required menu identifier.</param>
        /// <returns>The specified menu information if the operation is successful.</returns>
        public MenuData GetMenu(long id)
        {
            string cacheKey = GetCacheKey(id);
            // The as cast yields null on a miss and also when the key holds another type, so both
            // cases fall through to the service.
            MenuData returnValue = this[cacheKey] as MenuData;

            if (returnValue == null)
            {
                returnValue = Service.GetMenu(id);
                // A null service result would read back as a miss, so the next call asks the
                // service again.
                CacheItem(cacheKey, returnValue, CreateSegmentKeys());
            }

            return returnValue;
        }

        /// <summary>
        /// Retrieves the menu item with the given identifier.
        /// </summary>
        /// <param name="id">Specifies the required menu item identifier</param>
        /// <returns>The specified menu item information if the operation is successful.</returns>
        public MenuItemData GetMenuItem(long id)
        {
            // Menu items use their own key format, which includes the content language, so one id
            // in two languages gets two entries.
            string cacheKey = GetMenuItemCacheKey(id);
            MenuItemData returnValue = this[cacheKey] as MenuItemData;

            if (returnValue == null)
            {
                returnValue = Service.GetMenuItem(id);
                CacheItem(cacheKey, returnValue, CreateSegmentKeys());
            }

            return returnValue;
        }

        /// <summary>
        /// Retrieves a sitemap path starting with the given menu.
        /// </summary>
        /// <param name="menuId">Specifies the required menu identifier.</param>
        /// <returns>The specified sitemap path if the operation is successful.</returns>
        public MenuData GetTree(long menuId)
        {
            // The ":tree:" suffix keeps the tree apart from the plain menu entry for the same id.
            string cacheKey = GetCacheKey(menuId) + ":tree:";
            MenuData returnValue = this[cacheKey] as MenuData;

            if (returnValue == null)
            {
                returnValue = Service.GetTree(menuId);
                string menuCacheKey = GetCacheKey(menuId);
                List<string> requiredCacheKeys = CreateSegmentKeys();
                // Adding the menu's own key ties the tree to the key that DeleteMenu and
                // Update(MenuData) clear.
                requiredCacheKeys.Add(menuCacheKey);
                CacheItem(cacheKey, returnValue, requiredCacheKeys);
            }

            return returnValue;
        }

        /// <summary>
        /// Retrieves a list of menus matching the given criteria.
        /// </summary>
        /// <param name="criteria">Specifies a criteria object with which to filter the results.</param>
        /// <returns>A list of menu items matching the given criteria if the operation is successful.</returns>
        public List<MenuData> GetMenuList(MenuCriteria criteria)
        {
            string listKey = "menulist";
            string key = GetCacheKey(criteria, listKey);
            List<MenuData> returnVal = this[key] as List<MenuData>;
            // The total is stored apart from the list because a cache hit skips the service call
            // that would fill in the criteria's total.
            string totalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria, listKey);
            if (returnVal == null)
            {
                returnVal = this.Service.GetMenuList(criteria);
                CacheList(key, returnVal);

                // Only positive totals are stored, so an empty or unpaged result leaves no paging
                // entry behind.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // if there is a cached record for paging info, use it:
                PagingInfo cachedPagingInfo = GetCachedPagingInfo(totalRecordsCacheKey);
                // The cached total is copied only when it is larger. Example: the caller passes 0
                // and the cached total is 42, so the caller sees 42; if the caller already holds
                // 50, 50 stays.
                if (cachedPagingInfo != null 
                    && (cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }
            return returnVal;
        }

        /// <summary>
        /// Retrieves a list of menu items matching the given criteria.
        /// </summary>
        /// <param name="criteria">Specifies a criteria object with which to filter the results.</param>
        /// <returns>A list of menu items matching the given criteria if the operation is successful.</returns>
        public List<IMenuItemData> GetMenuItemList(MenuItemCriteria criteria)
        {
            // The list name is part of both keys, so menu lists and menu item lists built from
            // equal criteria never share an entry.
            string listKey = "menuitem";
            string key = GetCacheKey(criteria, listKey);
            List<IMenuItemData> returnVal = this[key] as List<IMenuItemData>;
            string totalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria, listKey);
            if (returnVal == null)
            {
                returnVal = this.Service.GetMenuItemList(criteria);
                CacheItem(key, returnVal);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // if there is a cached record for paging info, use it:
                PagingInfo cachedPagingInfo = GetCachedPagingInfo(totalRecordsCacheKey);
                if (cachedPagingInfo != null 
                    && (cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }
            return returnVal;
        }

        #region private methods
        /// <summary>
        /// The ref argument is never reassigned here; both ref methods only forward to the public
        /// list methods.
        /// </summary>
        List<IMenuItemData> IMenuManager.GetMenuItemListRef(ref MenuItemCriteria criteria)
        {
            return GetMenuItemList(criteria);
        }

        List<MenuData> IMenuManager.GetMenuListRef(ref MenuCriteria criteria)
        {
            return GetMenuList(criteria);
        }
        #endregion private methods

        /// <summary>
        /// Updates a menu with the provided information.
        /// </summary>
        /// <param name="menuData">The information to update.</param>
        /// <returns>Updated menu information if the operation is successful.</returns>
        public MenuData Update(MenuData menuData)
        {
            MenuData returnValue = Service.Update(menuData);
            InvalidateCacheSegment(GetCacheKey(menuData.Id));

            return returnValue;
        }

        /// <summary>
        /// Updates a menu with the provided information.
        /// </summary>
        /// <param name="menuData">The information to update.</param>
        /// <returns>Updated menu information if the operation is successful.</returns>
        public SubMenuData Update(SubMenuData menuData)
        {
            SubMenuData returnValue = Service.Update(menuData);
            // A submenu is cleared under its parent menu's key and also as a menu item keyed by
            // its own id.
            InvalidateCacheSegment(GetCacheKey(menuData.ParentId));
            InvalidateCacheSegment(GetMenuItemCacheKey(menuData.Id));

            return returnValue;
        }

        /// <summary>
        /// Updates a menu item with the provided information.
        /// </summary>
        /// <param name="menuItemData">The information to update.</param>
        /// <returns>Updated menu information if the operation is successful.</returns>
        public MenuItemData Update(MenuItemData menuItemData)
        {
            MenuItemData returnValue = Service.Update(menuItemData);
            // The item's own key and the parent menu's segment are both cleared here.
            InvalidateCacheSegment(GetMenuItemCacheKey(menuItemData.Id));
            InvalidateCacheSegment(GetCacheKey(menuItemData.ParentId));

            return returnValue;
        }

        /// <summary>
        /// Caches a given list of menus.
        /// </summary>
        /// <param name="listKey">Specifies the list cache key.</param>
        /// <param name="list">Specifies the list of menus to cache.</param>
        private void CacheList(string listKey, IEnumerable<MenuData> list)
        {
            CacheListDescriptor<MenuData> cacheList = new CacheListDescriptor<MenuData>();
            // The check list starts with the module segments, so each item key is compared against
            // those and against earlier items.
            List<string> tmpSegmentKeys = CreateSegmentKeys();

            foreach (MenuData data in list)
            {
                string key = GetCacheKey(data.Id);
                bool contains = tmpSegmentKeys.Exists(delegate(string x) { return x == key; });
                // When two items share an id, only the first is stored and its key is listed once.
                if (!contains)
                {
                    tmpSegmentKeys.Add(key);
                    cacheList.Items[key] = data;
                }
            }

            cacheList.ListKey = listKey;
            // The required keys are only the module segments; the full set adds every item's key.
            // An empty list yields a full set equal to the required set.
            cacheList.RequiredSegmentKeys = CreateSegmentKeys().ToArray();
            cacheList.FullSetCacheSegmentKeys = tmpSegmentKeys.ToArray();
            base.CacheList(cacheList);
        }

        /// <summary>
        /// Retrieves a menu item cache key with the given menu identifier.
        /// </summary>
        /// <param name="id">The menu identifier.</param>
        /// <returns>A menu item cache key.</returns>
        protected virtual string GetMenuItemCacheKey(long id)
        {
            // Example: with ContentLanguage 1033 and id 12, the key is
            // "Segment:Jallavik:Menu:Item:lang:1033:id:12".
            return KeyPrefix + ":Item:lang:" + ContentLanguage + ":id:" + id;
        }

        /// <summary>
        /// Creates a list of parent segment keys.
        /// </summary>
        /// <returns>A list of parent segment keys.</returns>
        protected override List<string> CreateSegmentKeys()
        {
            // A new list is returned on every call, so callers can append keys without changing
            // what other callers receive.
            return new List<string>()
            {
                {"Segment:Jallavik"}
                , {"Segment:Jallavik:Menu"}
                , {"Segment:Jallavik:Menu:Item"}
            };
        }
    }
}
