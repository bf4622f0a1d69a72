/*
 * Handles menu management over an IMenuManager service obtained lazily from ObjectFactory with the
 * current RequestInformation. It adds and updates menus, menu items and submenus, deletes menus
 * and items, and reads single menus, items, trees and filtered lists. Add and Update are
 * overloaded by data type, so the argument's compile-time type picks which service overload runs.
 * Most methods log any exception through EkException.LogException and rethrow it. GetMenuList and
 * GetMenuItemList have no such wrapper, so their exceptions reach the caller without being logged
 * here.
 */
using Jallavik.Cms.Organization;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Organization
{
    public class MenuManager : CmsApi<MenuManager>
    {
        /// <summary>
        /// Cached service, created by MenuManagerService on first read.
        /// </summary>
        private IMenuManager _menuManagerService;

        public MenuManager() : base() { }
        public MenuManager(ApiAccessMode mode) : base(mode) { }

        protected IMenuManager MenuManagerService
        {
            get
            {
                // Builds the service only when the field is null and stores it; a null from the
                // factory means it is requested again on the next read.
                return _menuManagerService ?? (_menuManagerService = ObjectFactory.GetMenuManager(RequestInformation));
            }
        }

        public MenuData Add(MenuData menuData)
        {
            try
            {
                return MenuManagerService.Add(menuData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The overload is chosen at compile time from the argument's declared type, not its
        /// runtime type.
        /// </summary>
        public MenuItemData Add(MenuItemData menuItemData)
        {
            try
            {
                return MenuManagerService.Add(menuItemData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public SubMenuData Add(SubMenuData subMenuData)
        {
            try
            {
                return MenuManagerService.Add(subMenuData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Menus and menu items are deleted through separately named methods, because both take
        /// just a long ID and could not be told apart as overloads.
        /// </summary>
        public void DeleteMenu(long id)
        {
            try
            {
                MenuManagerService.DeleteMenu(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void DeleteMenuItem(long id)
        {
            try
            {
                MenuManagerService.DeleteMenuItem(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public MenuData GetMenu(long id)
        {
            try
            {
                return MenuManagerService.GetMenu(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public MenuItemData GetMenuItem(long id)
        {
            try
            {
                return MenuManagerService.GetMenuItem(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        public MenuData GetTree(long menuId)
        {
            try
            {
                return MenuManagerService.GetTree(menuId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// No try/catch: exceptions from the service propagate without being logged by this class.
        /// </summary>
        public List<MenuData> GetMenuList(MenuCriteria criteria)
        {
            return MenuManagerService.GetMenuList(criteria);
        }

        /// <summary>
        /// Returns items typed as IMenuItemData, so callers must cast to reach concrete item types.
        /// Like GetMenuList, it does not log exceptions.
        /// </summary>
        public List<IMenuItemData> GetMenuItemList(MenuItemCriteria criteria)
        {
            return MenuManagerService.GetMenuItemList(criteria);
        }

        public MenuData Update(MenuData menuData)
        {
            try
            {
                return MenuManagerService.Update(menuData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public MenuItemData Update(MenuItemData menuItemData)
        {
            try
            {
                return MenuManagerService.Update(menuItemData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public SubMenuData Update(SubMenuData subMenuData)
        {
            try
            {
                return MenuManagerService.Update(subMenuData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
