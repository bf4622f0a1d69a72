using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.ServiceModel;

namespace Jallavik.Cms.Organization
{
    using Common;

    /// <summary>
    /// Read-only members such as AncestorId, ParentId and Type have no setter, so implementations
    /// set them and callers cannot assign them through this interface.
    /// </summary>
    public interface IMenuData
    {
        /// <summary>
        /// Id is settable, while the tree position given by AncestorId and ParentId is read-only
        /// here.
        /// </summary>
        long Id { get; set; }

        /// <summary>
        /// AncestorId has no setter on this interface.
        /// </summary>
        long AncestorId { get; }
        string Description { get; set; }

        string Text { get; set; }

        /// <summary>
        /// ParentId is read-only on menus but settable on IMenuItemData, where an item can be moved
        /// to another parent.
        /// </summary>
        long ParentId { get; }
        string Template { get; set; }

        long FolderId { get; set; }

        /// <summary>
        /// Folder ids associated with the menu.
        /// </summary>
        List<long> AssociatedFolders { get; set; }

        /// <summary>
        /// Template strings associated with the menu, held as strings rather than ids.
        /// </summary>
        List<string> AssociatedTemplates { get; set; }

        string Href { get; set; }

        string ImagePath { get; set; }

        bool ImageOverride { get; set; }

        /// <summary>
        /// Child items; each may hold its own Items, so this forms a tree of any depth.
        /// </summary>
        ICollection<IMenuItemData> Items { get; set; }

        /// <summary>
        /// Type is fixed by the implementing class and cannot be changed through this interface.
        /// </summary>
        EkEnumeration.MenuItemType Type { get; }
    }

    /// <summary>
    /// Contract for an entry in a menu tree; it exposes both ItemId and Id as separate settable
    /// values.
    /// </summary>
    public interface IMenuItemData
    {
        long ItemId { get; set; }

        string Text { get; set; }

        EkEnumeration.MenuItemType Type { get; }

        string Href { get; set; }

        string Target { get; set; }

        /// <summary>
        /// AncestorId is read-only, but ParentId below can be set.
        /// </summary>
        long AncestorId { get; }
        long ParentId { get; set; }

        string Description { get; set; }

        /// <summary>
        /// Ordinal sets the item's position among its siblings.
        /// </summary>
        int Ordinal { get; set; }

        /// <summary>
        /// Nested items allow submenus to recurse without limit.
        /// </summary>
        ICollection<IMenuItemData> Items { get; set; }

        long Id { get; set; }

        string ImagePath { get; set; }

        bool ImageOverride { get; set; }
    }

    /// <summary>
    /// Interface for Menu manager
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(MenuBaseData))]
    [ServiceKnownType(typeof(MenuData))]
    [ServiceKnownType(typeof(MenuItemData))]
    [ServiceKnownType(typeof(ContentMenuItemData))]
    [ServiceKnownType(typeof(LibraryMenuItemData))]
    [ServiceKnownType(typeof(LinkMenuItemData))]
    [ServiceKnownType(typeof(SubMenuData))]
    [ServiceKnownType(typeof(MenuCriteria))]
    [ServiceKnownType(typeof(MenuProperty))]
    public interface IMenuManager : ICmsObject
    {

        /// <summary>
        /// Add menu
        /// </summary>
        /// <param name="menuData">menu data to add</param>
        [OperationContract(Name = "AddMenu", Action = "AddMenu")]
        MenuData Add(MenuData menuData);

        /// <summary>
        /// Add menu item
        /// </summary>
        /// <param name="menuItemData">menu item data</param>
        [OperationContract(Name = "AddMenuItem", Action = "AddMenuItem")]
        MenuItemData Add(MenuItemData menuItemData);

        /// <summary>
        /// Add sub menu
        /// </summary>
        /// <param name="subMenuData">sub menu data</param>
        [OperationContract(Name = "AddSubMenu", Action = "AddSubMenu")]
        SubMenuData Add(SubMenuData subMenuData);

        /// <summary>
        /// Deletes the menu by id.
        /// </summary>
        /// <param name="id">The id.</param>
        [OperationContract(Name = "DeleteMenu", Action = "DeleteMenu")]
        void DeleteMenu(long id);

        /// <summary>
        /// Deletes the menu item by id.
        /// </summary>
        /// <param name="id">The id.</param>
        [OperationContract(Name = "DeleteMenuItem", Action = "DeleteMenuItem")]
        void DeleteMenuItem(long id);

        /// <summary>
        /// Gets the menu.
        /// </summary>
        /// <param name="id">The id.</param>
        [OperationContract(Name = "GetMenu", Action = "GetMenu")]
        MenuData GetMenu(long id);

        /// <summary>
        /// Gets the menu item.
        /// </summary>
        /// <param name="id">The id.</param>
        [OperationContract(Name = "GetMenuItem", Action = "GetMenuItem")]
        MenuItemData GetMenuItem(long id);

        /// <summary>
        /// Gets the menu item list.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        [OperationContract(Name = "GetMenuItemList", Action = "GetMenuItemList")]
        List<IMenuItemData> GetMenuItemList(MenuItemCriteria criteria);

        /// <summary>
        /// This shares the "GetListInternal" name with other contracts, which is allowed only
        /// because each name must be unique within its own contract; the ref criteria returns the
        /// service's changes.
        /// </summary>
        [OperationContract(Action = "GetListInternal" , Name="GetListInternal")]
        List<IMenuItemData> GetMenuItemListRef(ref MenuItemCriteria criteria);

        /// <summary>
        /// Gets the menu tree.
        /// </summary>
        /// <param name="menuId">The menu id.</param>
        [OperationContract(Name = "GetTree", Action = "GetTree")]
        MenuData GetTree(long menuId);

        /// <summary>
        /// Update menu
        /// </summary>
        /// <param name="menuData">menu data</param>
        [OperationContract(Name = "UpdateMenu", Action = "UpdateMenu")]
        MenuData Update(MenuData menuData);

        /// <summary>
        /// Update sub menu
        /// </summary>
        /// <param name="menuData">sub menu data</param>
        [OperationContract(Name = "UpdateSubMenu", Action = "UpdateSubMenu")]
        SubMenuData Update(SubMenuData menuData);

        /// <summary>
        /// Update menu Item
        /// </summary>
        /// <param name="menuItemData">menu item data</param>
        [OperationContract(Name = "UpdateMenuItem", Action = "UpdateMenuItem")]
        MenuItemData Update(MenuItemData menuItemData);

        /// <summary>
        /// Gets the menu list.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        [OperationContract(Action = "GetList" , Name="GetList")]
        List<MenuData> GetMenuList(MenuCriteria criteria);

        /// <summary>
        /// The suffix 1 keeps this name apart from the menu item "GetListInternal" above in the
        /// same contract, since WCF rejects duplicate operation names.
        /// </summary>
        [OperationContract(Action = "GetListInternal1" , Name="GetListInternal1")]
        List<MenuData> GetMenuListRef(ref MenuCriteria criteria);
    }
}
