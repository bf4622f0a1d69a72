/*
 * Clears cached menu entries after the base menu hooks have run. Deleting or updating a menu drops
 * both its menu key and its menu tree key, while deleting or updating a menu item drops only that
 * item's key. Each key is a fixed prefix followed by the numeric id.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms.Organization;
    /// <summary>
    /// CmsMenuStrategy
    /// </summary>
    public class CmsMenuStrategy : MenuStrategy
    {
        /// <summary>
        /// OnAfterDeleteMenu
        /// </summary>
        /// <param name="menuId">long</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterDeleteMenu(long menuId, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteMenu(menuId, eventArgs);
            // For menuId 42 this removes "menu:42" and then "menu:tree:42", and only when the base
            // hook returned without throwing.
            Context.Cache.Invalidate("menu:" + menuId);
            Context.Cache.Invalidate("menu:tree:" + menuId);
        }

        /// <summary>
        /// OnAfterUpdateMenu
        /// </summary>
        /// <param name="menuData">MenuData</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterUpdateMenu(MenuData menuData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateMenu(menuData, eventArgs);
            Context.Cache.Invalidate("menu:" + menuData.Id);
            Context.Cache.Invalidate("menu:tree:" + menuData.Id);
        }

        /// <summary>
        /// OnAfterDeleteMenuItem
        /// </summary>
        /// <param name="menuItemId">long</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterDeleteMenuItem(long menuItemId, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteMenuItem(menuItemId, eventArgs);
            // Item changes leave the owning menu's keys untouched, since only the item id is known
            // here.
            Context.Cache.Invalidate("menu:item:" + menuItemId);
        }

        /// <summary>
        /// OnAfterUpdateMenuItem
        /// </summary>
        /// <param name="menuItemData">MenuItemData</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterUpdateMenuItem(MenuItemData menuItemData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateMenuItem(menuItemData, eventArgs);
            Context.Cache.Invalidate("menu:item:" + menuItemData.Id);
        }
    }
}
