/*
 * Hooks around menu administration, with a before and an after hook for each add, update and
 * delete of three kinds of object: menus, menu items and submenus. Add and update hooks receive
 * the full MenuData, MenuItemData or SubMenuData object, while delete hooks receive only the long
 * id, so a delete override gets no other detail of the object from its parameters. Each hook also
 * gets a CmsEventArgs, which an override can pass to the inherited CheckCancelAction. Every body
 * is empty, so a subclass overrides only the hooks it cares about and the rest do nothing.
 */
using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Organization;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Abstract although it has no abstract members, so it can only be used through a subclass; its
    /// eighteen virtual hooks are all optional to override.
    /// </summary>
    public abstract class MenuStrategy : StrategyBase
    {
        /// <summary>
        /// Public, but because the class is abstract only a derived class's constructor can reach
        /// it; it does no work.
        /// </summary>
        public MenuStrategy() 
        { }

        /// <param name="menuData">MenuData</param>
        public virtual void OnBeforeAddMenu(MenuData menuData, CmsEventArgs eventArgs)
        { }

        /// <param name="menuData">MenuData</param>
        public virtual void OnAfterAddMenu(MenuData menuData, CmsEventArgs eventArgs)
        { }

        /// <param name="menuItemData">MenuItemData</param>
        public virtual void OnBeforeAddMenuItem(MenuItemData menuItemData, CmsEventArgs eventArgs)
        { }

        /// <param name="menuItemData">MenuItemData</param>
        public virtual void OnAfterAddMenuItem(MenuItemData menuItemData, CmsEventArgs eventArgs)
        { }

        /// <param name="subMenuData">SubMenuData</param>
        public virtual void OnBeforeAddSubMenu(SubMenuData subMenuData, CmsEventArgs eventArgs)
        { }

        /// <param name="subMenuData">SubMenuData</param>
        public virtual void OnAfterAddSubMenu(SubMenuData subMenuData, CmsEventArgs eventArgs)
        { }

        /// <param name="menuId">MenuID</param>
        public virtual void OnBeforeDeleteMenu(long menuId, CmsEventArgs eventArgs)
        { }

        /// <param name="menuId">MenuID</param>
        public virtual void OnAfterDeleteMenu(long menuId, CmsEventArgs eventArgs)
        { }

        /// <param name="menuItemId">MenuItemID</param>
        public virtual void OnBeforeDeleteMenuItem(long menuItemId, CmsEventArgs eventArgs)
        { }

        /// <param name="menuItemId">MenuItemID</param>
        public virtual void OnAfterDeleteMenuItem(long menuItemId, CmsEventArgs eventArgs)
        { }

        /// <param name="subMenuId">SubMenuID</param>
        public virtual void OnBeforeDeleteSubMenu(long subMenuId, CmsEventArgs eventArgs)
        { }

        /// <param name="subMenuId">SubMenuID</param>
        public virtual void OnAfterDeleteSubMenu(long subMenuId, CmsEventArgs eventArgs)
        { }

        /// <param name="menuData">MenuData</param>
        public virtual void OnBeforeUpdateMenu(MenuData menuData, CmsEventArgs eventArgs)
        { }

        /// <param name="menuData">MenuData</param>
        public virtual void OnAfterUpdateMenu(MenuData menuData, CmsEventArgs eventArgs)
        { }

        /// <param name="menuItemData">MenuItemData</param>
        public virtual void OnBeforeUpdateMenuItem(MenuItemData menuItemData, CmsEventArgs eventArgs)
        { }

        /// <param name="menuItemData">MenuItemData</param>
        public virtual void OnAfterUpdateMenuItem(MenuItemData menuItemData, CmsEventArgs eventArgs)
        { }

        /// <param name="subMenuData">SubMenuData</param>
        public virtual void OnBeforeUpdateSubMenu(SubMenuData subMenuData, CmsEventArgs eventArgs)
        { }

        /// <param name="subMenuData">SubMenuData</param>
        public virtual void OnAfterUpdateSubMenu(SubMenuData subMenuData, CmsEventArgs eventArgs)
        { }

    }
}
