/*
 * Client-side implementation of IMenuManager that forwards each menu, menu item and submenu
 * operation to a remote service through the inherited ServiceInstance. Each public method makes
 * one ServiceInstance call inside try/finally, so CloseService runs after the call whether it
 * returns or throws. No state is kept in this class between calls. The Add overloads copy the
 * returned Id back onto the caller's object, and the list methods copy the paging total back onto
 * the caller's criteria. The ref-style interface members are implemented explicitly and route
 * through the public list methods.
 */
using System.ServiceModel;
using System;
namespace Jallavik.Cms.Framework.Services.Organization
{
    using Jallavik.Cms;
    using Jallavik.Cms.Organization; 
    using Jallavik.Cms.Common; 
    using MenuData = Jallavik.Cms.Organization.MenuData;
    using MenuItemData = Jallavik.Cms.Organization.MenuItemData;
    using Jallavik.Cms.Framework; 
    using System.Collections.Generic;
    using Microsoft.Practices.Unity;

    public class MenuServiceClient  : ServiceClient<IMenuManager>, IMenuManager, ICmsObject
    {
        /// <summary>
        /// Marks this parameterless constructor as the one Unity uses when it resolves the class.
        /// Only the service file name is passed to the base.
        /// </summary>
        [InjectionConstructor]
        public MenuServiceClient()
            : base("MenuService.svc")
        {
        }
        /// <summary>
        /// Passes the same service name to the base, plus an authentication token.
        /// </summary>
        public MenuServiceClient (string authenticationToken)
            : base("MenuService.svc", authenticationToken)
        {
        }
        public MenuData Add(MenuData menuData)
        {
            try
            {
                var result = ServiceInstance.Add(menuData);
                // Writes the service-assigned Id onto the argument, so the caller's own menuData
                // object carries the new Id as well as the returned object.
                menuData.Id = result.Id;
                return result;
            }
            finally
            {
                // Runs after the call returns or throws, so the service is closed even when Add
                // fails.
                CloseService();
            }
        }
        public MenuItemData Add(MenuItemData menuItemData)
        {
            try
            {
                var result = ServiceInstance.Add(menuItemData);
                // Copies the Id back onto the caller's object, the same way the MenuData overload
                // does.
                menuItemData.Id = result.Id;
                return result;
            }
            finally
            {
                CloseService();
            }
        }
        public SubMenuData Add(SubMenuData subMenuData)
        {
            try
            {
                var result = ServiceInstance.Add(subMenuData);
                // Same Id copy-back, so the caller's subMenuData object holds the new Id.
                subMenuData.Id = result.Id;
                return result;
            }
            finally
            {
                CloseService();
            }
        }
        public void DeleteMenu(Int64 id)
        {
            try
            {
                ServiceInstance.DeleteMenu(id);
            }
            finally
            {
                CloseService();
            }
        }
        public void DeleteMenuItem(Int64 id)
        {
            try
            {
                ServiceInstance.DeleteMenuItem(id);
            }
            finally
            {
                CloseService();
            }
        }
        public MenuData GetMenu(Int64 id)
        {
            try
            {
                return ServiceInstance.GetMenu(id);
            }
            finally
            {
                CloseService();
            }
        }
        public MenuItemData GetMenuItem(Int64 id)
        {
            try
            {
                return ServiceInstance.GetMenuItem(id);
            }
            finally
            {
                CloseService();
            }
        }
        public MenuData GetTree(Int64 menuId)
        {
            try
            {
                return ServiceInstance.GetTree(menuId);
            }
            finally
            {
                CloseService();
            }
        }
        public System.Collections.Generic.List<MenuData> GetMenuList(MenuCriteria criteria)
        {
            try
            {
                // The reference is copied into a local because the ref call may reassign it. The
                // caller's criteria variable keeps pointing at its original object.
                var requestCriteria = criteria;
                var result = ServiceInstance.GetMenuListRef(ref requestCriteria);
                // Only TotalRecords flows back to the caller's criteria. Both the caller's
                // criteria and the one left in requestCriteria need a non-null PagingInfo here,
                // and this step runs only after the remote call has completed.
                criteria.PagingInfo.TotalRecords = requestCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                CloseService();
            }
        }
        public System.Collections.Generic.List<IMenuItemData> GetMenuItemList(MenuItemCriteria criteria)
        {
            try
            {
                var requestCriteria = criteria;
                var result = ServiceInstance.GetMenuItemListRef(ref requestCriteria);
                criteria.PagingInfo.TotalRecords = requestCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// This explicit implementation is reachable only through an IMenuManager reference. It
        /// passes criteria by value, so the ref argument is never reassigned, and the caller sees
        /// only the TotalRecords update that GetMenuItemList makes.
        /// </summary>
        List<IMenuItemData> IMenuManager.GetMenuItemListRef(ref MenuItemCriteria criteria)
        {
            return this.GetMenuItemList(criteria);
        }
        /// <summary>
        /// Same routing for menus: the ref argument is left as is, and GetMenuList updates only its
        /// paging total.
        /// </summary>
        List<MenuData> IMenuManager.GetMenuListRef(ref MenuCriteria criteria)
        {
            return this.GetMenuList(criteria);
        }
        /// <summary>
        /// Unlike Add, Update returns the service's object without copying anything back onto
        /// menuData.
        /// </summary>
        public MenuData Update(MenuData menuData)
        {
            try
            {
                return ServiceInstance.Update(menuData);
            }
            finally
            {
                CloseService();
            }
        }
        public SubMenuData Update(SubMenuData menuData)
        {
            try
            {
                return ServiceInstance.Update(menuData);
            }
            finally
            {
                CloseService();
            }
        }
        public MenuItemData Update(MenuItemData menuItemData)
        {
            try
            {
                return ServiceInstance.Update(menuItemData);
            }
            finally
            {
                CloseService();
            }
        }
        #region "ICmsObject Members"
        /// <summary>
        /// Exposes the inherited RequestInformation through ICmsObject. Both get and set pass
        /// straight through to it.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            { 
                return RequestInformation; 
            }
            set 
            { 
                RequestInformation = value; 
            }
        }
        #endregion
    }
}
