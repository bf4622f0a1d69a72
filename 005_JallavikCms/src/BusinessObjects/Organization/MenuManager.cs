using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using static Jallavik.Cms.Common.EkEnumeration;
using Jallavik.Cms.Content;
using Jallavik.Cms.Organization;
using Jallavik.Cms.BusinessObjects.Organization.DataIO;
using MenuData = Jallavik.Cms.Organization.MenuData;
using MenuItemData = Jallavik.Cms.Organization.MenuItemData;

namespace Jallavik.Cms.BusinessObjects.Organization
{
    /// <summary>
    /// Manages content menus
    /// </summary>
    public class MenuManager : CmsBusinessObject, IMenuManager
    {
        private MenuManagerDal _menuMgrDal;

        /// <summary>
        /// Provides access to the MenuManager data access layer
        /// </summary>
        /// <exception cref="InvalidObjectException">
        /// <see cref="RequestInformation" /> uses the default
        /// property value of <exception cref="EkRequestInformation" />.
        /// </exception>
        private MenuManagerDal MenuManagerDal
        {
            get
            {
                if (_menuMgrDal == null)
                {
                    // The DAL is created once, on first use, from RequestInformation. Changing
                    // RequestInformation afterwards does not rebuild it.
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }

                    _menuMgrDal = new MenuManagerDal(RequestInformation);
                }

                return _menuMgrDal;
            }
        }

        /// <summary>
        /// Implements IMenuManager.GetMenuItemList
        /// Retrieve a list of menu items for the site from the database.
        /// </summary>
        /// <param name="criteria">Search and sort parameters; see <see cref="MenuItemCriteria"/></param>
        /// <returns>
        /// A list of menus.  The list contains either MenuData objects or SubMenuData objects
        /// depending on what the item is.
        /// </returns>
        List<IMenuItemData> IMenuManager.GetMenuItemListRef(ref MenuItemCriteria criteria)
        {
            return this.GetMenuItemList(criteria);
        }

        /// <summary>
        /// Implements IMenuManager.GetMenuList
        /// Retrieve a list of menus for the site from the database.
        /// </summary>
        /// <param name="criteria">Search and sort parameters; see <see cref="MenuCriteria"/></param>
        /// <returns>
        /// A list of menus.  The list contains either MenuData objects or SubMenuData objects
        /// depending on what the menu is.
        /// </returns>
        List<MenuData> IMenuManager.GetMenuListRef(ref MenuCriteria criteria)
        {
            return this.GetMenuList(criteria);
        }
        #region Default Constructors

        /// <summary>
        /// Default Constructor
        /// </summary>
        public MenuManager()
        {
        }

        /// <summary>
        /// Constructor using EkRequestInformation
        /// </summary>
        /// <param name="requestInformation">Jallavik server API information</param>
        public MenuManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        #endregion

        #region Implement IMenuManager

        /// <summary>
        /// Implements IMenuManager.Add for a MenuData
        /// Adds a new menu with the information in MenuData.
        /// The Id in MenuData gets assigned during the
        /// save process.
        /// </summary>
        /// <param name="menuData">Menu information to save <see cref="MenuData"/></param>
        /// <returns>MenuData populated with new Id</returns>
        public MenuData Add(MenuData menuData)
        {
            ValidateDataObject<MenuBaseData>(menuData);
            this.AddMenuData(menuData);

            return menuData;
        }

        /// <summary>
        /// Implements IMenuManager.Add for a MenuItemData
        /// Gets the MenuData object corresponding to the
        /// ParentId value of the passed in MenuItemData
        /// object.  Assigns the Ancestor ID of the MenuData
        /// to the MenuBaseData object before the validation
        /// process begins.  Add menu adds the given MenuItemData
        /// to the parent menu.
        /// </summary>
        /// <param name="menuItemData">Information about the menu item <see cref="MenuItemData"/></param>
        /// <returns>MenuItemData populated with the new ID</returns>
        public MenuItemData Add(MenuItemData menuItemData)
        {
            ValidateDataObject<MenuBaseData>(menuItemData);

            // The ancestor is taken from the parent menu and overrides whatever the caller set. A
            // missing parent gives null, and the next line throws.
            MenuData menu = this.GetMenu(menuItemData.ParentId);
            // A menu item belongs to the same tree as its parent. If the parent's AncestorId is 0,
            // ValidateAncestor rejects the item.
            menuItemData.AncestorId = menu.AncestorId;

            this.ValidateAncestor(menuItemData);

            this.AddMenuItem(menuItemData);
            // The item is reloaded so the caller gets the stored state, including the ordinal
            // corrected by reordering.
            return this.GetMenuItem(menuItemData.Id);
        }

        /// <summary>
        /// Implements IMenuManager.Add for a SubMenuData
        /// Gets the MenuData object corresponding to the
        /// ParentId value of the passed in MenuItemData
        /// object.  Assigns the Ancestor ID of the MenuData
        /// to the SubMenuData object before the validation
        /// process begins.  The SubMenuData gets added as
        /// a new Menu.  If the ParentId is 0, only adds the
        /// MenuItemData, otherwise, adds the MenuItemData
        /// to the parent menu.
        /// </summary>
        /// <param name="subMenuData">Information about a submenu <see cref="SubMenuData"/></param>
        /// <returns>SubMenuData populated with the new Id</returns>
        public SubMenuData Add(SubMenuData subMenuData)
        {
            ValidateDataObject<MenuBaseData>(subMenuData);

            MenuData menu = this.GetMenu(subMenuData.ParentId);
            subMenuData.AncestorId = menu.AncestorId;

            this.ValidateAncestor(subMenuData);

            this.AddSubMenuData(subMenuData);
            // The reload comes back through GetMenu. The as-cast yields null if the stored menu
            // does not load as a SubMenuData.
            return (this.GetMenu(subMenuData.Id) as SubMenuData);

        }
        
        /// <summary>
        /// Implements IMenuManager.DeleteMenu.
        /// Deletes the menu, (along with all submenus).
        /// </summary>
        /// <param name="id">The ID of the menu to delete</param>
        public void DeleteMenu(long id)
        {
            this.ValidatePermissions();
            // Deleting a menu goes straight through EkContent, with no lookup or validation beyond
            // the permission check.
            EkContent menuManager = new EkContent(this.RequestInformation);
            menuManager.DeleteMenu(id);
        }

        /// <summary>
        /// Implements IMenuManager.DeleteMenuItem.
        /// Deletes an individual menu item.
        /// </summary>
        /// <param name="id">The ID (ItemId) of the menu to delete</param>
        public void DeleteMenuItem(long id)
        {
            this.ValidatePermissions();
            // A missing item is ignored without error. The parent Id is needed because items are
            // removed from a specific menu.
            MenuItemData menuItem = this.GetMenuItem(id);

            if (menuItem != null)
            {
                EkContent menuManager = new EkContent(this.RequestInformation);
                menuManager.DeleteItemFromMenu(menuItem.ParentId, id);
            }
        }

        /// <summary>
        /// Implements IMenuManager.GetMenu
        /// Returns the information about a menu of the provided ID.
        /// </summary>
        /// <param name="menuId">The ID of the menu</param>
        /// <returns>The menu if it exists, null if the menu was not found.</returns>
        public MenuData GetMenu(long menuId)
        {
            return (this.MenuManagerDal.GetMenu(menuId) as MenuData);
        }

        /// <summary>
        /// Implements IMenuManager.GetMenuItem
        /// Returns the information about a menu item
        /// of the given ID.
        /// </summary>
        /// <param name="id">The ID of the menu item to fetch</param>
        /// <returns>The menu item</returns>
        public MenuItemData GetMenuItem(long id)
        {
            return this.MenuManagerDal.GetMenuItem<MenuItemData>(id);
        }

        /// <summary>
        /// Implements IMenuManager.GetMenuItem
        /// Gets a MenuItem by its ID.  Will use this
        /// method when generics are supported.  Since it's
        /// an interface this should be good. In order to
        /// take advantage of casting from one object to 
        /// the other, you would call GetMenuItem, pass
        /// a type and then access the desired value.
        /// MenuItemData MenuItemMenuData = new MenuItemData();
        /// ContentMenuData = MenuItemMenuData.GetMenuData<ContentMenuData>(id);
        /// </summary>
        /// <typeparam name="T">The type of menu item to cast to</typeparam>
        /// <param name="id">The ID of the menu item to fetch</param>
        /// <returns>The menu item</returns>
        public T GetMenuItem<T>(long id) where T : MenuItemData
        {
            return this.MenuManagerDal.GetMenuItem<T>(id);
        }

        /// <summary>
        /// Implements IMenuManager.GetTree
        /// Returns a menu, submenu tree with the associated
        /// menu items for the given menu id.  The root is the
        /// menu item with id = menuId.  All children of the
        /// menu item (either submenu, content or other object)
        /// are fetched along with the root node.
        /// </summary>
        /// <param name="menuId">The menu id to fetch the tree for</param>
        /// <returns>The tree menu</returns>
        public MenuData GetTree(long menuId)
        {
            return this.MenuManagerDal.GetTree(menuId);
        }

        /// <summary>
        /// Implements IMenuManager.GetMenuList
        /// Retrieve a list of menus for the site from the database.
        /// </summary>
        /// <param name="criteria">Search and sort parameters; see <see cref="MenuCriteria"/></param>
        /// <returns>
        /// A list of menus.  The list contains either MenuData objects or SubMenuData objects
        /// depending on what the menu is.
        /// </returns>
        public List<MenuData> GetMenuList(MenuCriteria criteria)
        {
            // A language filter is added only when the caller gave none. ContentLanguage 0 means
            // use the default language, -1 means all languages and adds no filter, and any other
            // value filters to that language.
            if (criteria.FindAllFieldFilters(MenuProperty.LanguageId).Count == 0)
            {
                if (RequestInformation.ContentLanguage == 0)
                {
                    criteria.RequiredFilterGroup.AddFilter(MenuProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.DefaultContentLanguage);
                }
                else if (RequestInformation.ContentLanguage != -1)
                {
                    criteria.RequiredFilterGroup.AddFilter(MenuProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);
                }
            }

            return MenuManagerDal.GetMenuList(criteria);
        }

        /// <summary>
        /// Implements IMenuManager.GetMenuItemList
        /// Retrieve a list of menu items for a site from the database.
        /// The criteria can specify the menu id for which the items
        /// retrieved will belong to. If MenuId is not specified, all
        /// menu items are retrieved.
        /// </summary>
        /// <param name="criteria">Search and sort parameters; see <see cref="MenuItemCriteria"/></param>
        /// <returns>
        /// A list of menus.  The list contains either MenuData objects or SubMenuData objects
        /// depending on what the menu is.
        /// </returns>
        public List<IMenuItemData> GetMenuItemList(MenuItemCriteria criteria)
        {
            // This uses the same language rule as GetMenuList: 0 means the default, -1 means no
            // filter, and other values filter to that language.
            if (criteria.FindAllFieldFilters(MenuItemProperty.LanguageId).Count == 0)
            {
                if (RequestInformation.ContentLanguage == 0)
                {
                    criteria.RequiredFilterGroup.AddFilter(MenuItemProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.DefaultContentLanguage);
                }
                else if (RequestInformation.ContentLanguage != -1)
                {
                    criteria.RequiredFilterGroup.AddFilter(MenuItemProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);
                }
            }
            
            return MenuManagerDal.GetMenuItemList(criteria);
        }

        /// <summary>
        /// Implements IMenuManager.Update for a MenuData
        /// Updates the info for this menu.
        /// </summary>
        /// <param name="menuData">The menu information to update.</param>
        /// <returns>The MenuData object populated with the updated information.</returns>
        public MenuData Update(MenuData menuData)
        {
            ValidateDataObject<MenuBaseData>(menuData);
            this.UpdateMenuData(menuData);
            return this.GetMenu(menuData.Id);
        }

        /// <summary>
        /// Implements IMenuManager.Update for a MenuItemData
        /// calls UpdateMenuData with the passed in MenuData
        /// and ParentId. 
        /// </summary>
        /// <param name="menuItemData">The menu item information to update.</param>
        /// <returns>The MenuItemData object populated with the updated information.</returns>
        public MenuItemData Update(MenuItemData menuItemData)
        {
            this.ValidateDataObject<MenuBaseData>(menuItemData);
            // An item whose Id is not found makes GetMenuItem's result null here, unless the DAL
            // throws first. ItemId, the referenced content, library item or submenu, cannot be
            // changed by an update.
            if (this.GetMenuItem(menuItemData.Id).ItemId != menuItemData.ItemId)
            {
                throw new Exception("ItemId of MenuItem should not be updated");
            }

            this.UpdateMenuItem(menuItemData);
            return this.GetMenuItem(menuItemData.Id);
        }

        /// <summary>
        /// Implements IMenuManager.Update for a SubMenuData
        /// Gets the MenuData object corresponding to the
        /// ParentId value of the passed in SubMenuData
        /// object.  Assigns the Ancestor ID of the MenuData
        /// to the SubMenuData object before the validation
        /// process begins.  Calls UpdateMenuData to update 
        /// the menu properties and then two menu items are
        /// updated, the first is the menu items that enables
        /// the submenu to be a part of this menu (having the 
        /// submenu ID as the itemid and the Parent ID as the 
        /// original parent of the menu (the "menu we are in")
        /// Then the current menu_to_item table is also updated
        /// to include the menu items that exist within the submenu.
        /// </summary>
        /// <param name="subMenuData">The sub menu to update</param>
        /// <returns>The updated sub menu</returns>
        public SubMenuData Update(SubMenuData subMenuData)
        {
            this.ValidateDataObject<MenuBaseData>(subMenuData);
            // GetMenu returns null when the parent does not exist, and then reading AncestorId
            // throws NullReferenceException before any validation message can be shown.
            MenuData menu = this.GetMenu(subMenuData.ParentId);
            subMenuData.AncestorId = menu.AncestorId;

            this.ValidateAncestor(subMenuData);

            // A submenu cannot be its own parent. This check runs after the parent lookup, so a
            // missing parent fails first.
            if (subMenuData.Id == subMenuData.ParentId)
            {
                throw new CmsException(this.GetMessage("menu ValidateMenuCannotAssignToSelf"));
            }

            //First update the menu
            Microsoft.VisualBasic.Collection itemObject;
            itemObject = MenuItemToCollection(subMenuData);
            this.SubMenuToCollection(subMenuData, itemObject);

            EkContent manager = new EkContent(this.RequestInformation);
            manager.UpdateSubMenu(itemObject);

            //Next update the menu_to_item order info
            IList<object> menuSiblings = this.MenuManagerDal.GetSiblings(subMenuData.ParentId);
            OrdinalHelper oHelper = new OrdinalHelper();
            // An ordering value of -1 means there is no special menu-to-item row Id for the moved
            // item, unlike when a submenu is added.
            string orderedList = oHelper.GetOrderedListOfIds(subMenuData, menuSiblings, -1L);

            if (orderedList != null)
            {
                manager.UpdateEcmMenuItemOrder(subMenuData.ParentId.ToString(), orderedList);
            }

            return this.GetMenu(subMenuData.Id) as SubMenuData;
        }

        #endregion

        #region Helpers
        /// <summary>
        /// Implements CmsBusinessObject.ValidatePermissions
        /// Validates that the user has the correct permissions
        /// to create or update menus.
        /// </summary>
        /// <exception cref="CmsException">
        /// Thrown when the end user does not have permission to
        /// perform the add, delete or edit.
        /// </exception>
        protected override void ValidatePermissions()
        {
            // Any one of these is enough: being an admin, holding the AccessMenus role, or holding
            // the EditContent role.
            if (!(this.IsAdmin() || //user is admin
                  this.IsARoleMember(CmsRoleIds.AccessMenus) || //user can access menus
                  this.IsARoleMember(CmsRoleIds.EditContent))) //user can edit content
            {
                throw new CmsException(GetMessage("menu ValidateRoleForCreateUpdateDelete"));
            }
        }

        private void ValidateAncestor(MenuBaseData menuBaseData)
        {
            // AncestorId 0 means the item is not connected to any menu tree.
            if (menuBaseData.AncestorId == 0)
            {
                ArgumentException ae = new ArgumentException(GetMessage("menu ValidateMenuAncestorId"), 
                                                             "menuBaseData");
                throw new CmsException(GetMessage("menu ValidateMenuMustHaveParent"), 
                                       ae);
            }
        }
        /// <summary>
        /// Implements CmsBusinessObject.ValidateDataObject
        /// Validates the given MenuBaseData. Type is set, if the type is
        /// content then content item id is set, otherwise checks to
        /// see if the item exists in the database, (as an ID),
        /// then validates that the ParentId is set in that the object
        /// must have a parent to be saved (this parent is how the 
        /// tree will be formed.)
        /// </summary>
        /// <param name="data">the data object to validate.</param>
        /// <exception cref="CmsException">
        /// thrown if the data object is of unknown type; if the
        /// data object is a MenuData but the type is not one of
        /// the enumered types; if the data object is a sub menu 
        /// but it's ID is zero; if the type of the data object is
        /// content but the item id is not provided or there is no
        /// matching content with the given id; if the Parent ID is
        /// not provided.
        /// </exception>
        protected override void ValidateDataObject<T>(CmsData<T> data)
        {
            // Every add or update runs the permission check first, through this method.
            this.ValidatePermissions();

            MenuBaseData baseData = data as MenuBaseData;
            if (baseData != null)
            {
                // The zero value of the enum means no type was set.
                if (baseData.Type.GetHashCode() == 0)
                {
                    throw new CmsException(GetMessage("menu ValidateMenuItemType"));
                }
   
                // Content items may have no text of their own. Every other type needs text.
                if (baseData.Type != MenuItemType.Content &&
                    string.IsNullOrEmpty(baseData.Text))
                {
                    throw new CmsException(GetMessage("menu ValidateMenumnuItemTitle"));
                }

                // Only top-level menus may have no parent. Every other type needs ParentId set.
                if ((baseData.Type != MenuItemType.Menu) &&
                    (baseData.ParentId == 0))
                {
                    ArgumentException ae = new ArgumentException(GetMessage("menu ValidateParentId"), 
                                                                 "data");
                    throw new CmsException(GetMessage("menu ValidateMenuMustHaveParent"), 
                                           ae);
                }

                switch (baseData.Type)
                {
                    case MenuItemType.Menu:
                        if (baseData.Text == null || string.IsNullOrEmpty(baseData.Text.Trim()))
                        {
                            ArgumentException ae = new ArgumentException(GetMessage("menu ValidateMenuText"), 
                                                                         "data");
                            throw new CmsException(GetMessage("menu ValidateMenuTitle"), 
                                                   ae);
                        }
                        break;

                    case MenuItemType.SubMenu:
                        if (!(baseData is SubMenuData))
                        {
                            ArgumentException ae = new ArgumentException(GetMessage("menu ValidateMenuInvalidSubMenuData"), 
                                                                         "data");
                            throw new CmsException(GetMessage("menu ValidateMenuSubMenuDataRequired"), 
                                                   ae);
                        }
                        break;

                    case MenuItemType.Link:
                        if (string.IsNullOrEmpty(baseData.Href))
                        {
                            throw new CmsException(GetMessage("menu ValidateMenuLinkMenuItemHrefRequired"));
                        }
                        break;

                    case MenuItemType.Content:
                        ContentMenuItemData contentData = baseData as ContentMenuItemData;
                        if (contentData == null)
                        {
                            ArgumentException ae = new ArgumentException(GetMessage("menu ValidateMenuInvalidContentMenuData"), 
                                                                         "data");
                            throw new CmsException(GetMessage("menu ValidateMenuInvalidContentMenuItemData"), 
                                                   ae);
                        }

                        if (contentData.ItemId == 0)
                        {
                            ArgumentException ae = new ArgumentException(GetMessage("menu ValidateMenuItemId"), 
                                                                         "data");
                            throw new CmsException(GetMessage("menu ValidateContentMenuItemDataNull"), 
                                                   ae);
                        }

                        EkContent manager = new EkContent(this.RequestInformation);
                        // The content must exist in its staged form. Content that exists only as
                        // published may not be found.
                        if (manager.GetContentById(contentData.ItemId, EkContent.ContentResultType.Staged) == null)
                        {
                            throw new CmsException(GetMessage("menu ValidateMenuItemId"));
                        }
                        break;

                    case MenuItemType.Library:
                        LibraryMenuItemData libraryData = baseData as LibraryMenuItemData;
                        if (libraryData == null)
                        {
                            ArgumentException ae = new ArgumentException(GetMessage("menu ValidateInvalidLibraryMenuItemData"), 
                                                                         "data");
                            throw new CmsException(GetMessage("menu ValidateLibraryMenuItemDataNull"), 
                                                   ae);
                        }

                        if (libraryData.ItemId == 0)
                        {
                            ArgumentException ae = new ArgumentException(GetMessage("menu ValidateMenuItemIdRequired"), 
                                                                         "data");
                            throw new CmsException(GetMessage("menu ValidateMenuLibraryMenuItemDataRequired"), 
                                                   ae);
                        }

                        // A library item counts as present only when its ContentId is nonzero.
                        if (Jallavik.Cms.DataIO.QuickLinkRW.GetItem(RequestInformation, libraryData.ItemId).ContentId == 0)
                        {
                            throw new CmsException(GetMessage("menu ValidateMenuItemIdRequired"));

                        }
                        break;
                }
            }
            else
            {
                throw new CmsException(GetMessage("menu ValidateMenuMustBeMenuBase"));
            }
            // The base validation runs last, after the menu-specific checks have passed.
            base.ValidateDataObject<T>(data);
        }

        /// <summary>
        /// Helper method to add a new menu.
        /// Creates a collection out of the passed in
        /// menu data, assigns adds the new menu, sets
        /// the menu id to the passed in MenuData Id
        /// and is assigned back to the ancestor of the
        /// passed in menu data (as it is a new menu, and
        /// should be the ancestor of this menu tree.)
        /// </summary>
        /// <param name="menuData">The menu data to save.</param>
        private void AddMenuData(MenuData menuData)
        {
            Microsoft.VisualBasic.Collection itemObject = MenuToCollection(menuData);

            EkContent manager = new EkContent(this.RequestInformation);

            menuData.Id = manager.AddEcmMenu(itemObject);
            // A new top-level menu is its own ancestor. Submenus and items added under it inherit
            // this Id.
            menuData.AncestorId = menuData.Id;
        }

        /// <summary>
        /// Helper method to save a submenu. First creates
        /// a collection out of the given menu data.  This
        /// menu collection doesn't have the item values as
        /// the menu item object is not for the menu itself.
        /// </summary>
        /// <param name="menuData">The submenu information to save</param>
        private void AddSubMenuData(SubMenuData menuData)
        {
            Microsoft.VisualBasic.Collection itemObject = MenuToCollection(menuData);

            EkContent manager = new EkContent(this.RequestInformation);

            // Unlike AddMenuData, AncestorId is not reset here. It keeps the parent's ancestor set
            // by Add(SubMenuData).
            menuData.Id = manager.AddEcmMenu(itemObject);

            //
            //have to set the item id to the menu id first ;((   Urgh!!!!!!
            //and then set the menu id back to the parent menu id AFTER
            //ContentAPI has been called with the menu data and that the menu has been saved!
            if (menuData.ParentId == 0)
            {
                return;
            }

            menuData.ItemId = menuData.Id;
            this.AddMenuItem(menuData);
        }

        /// <summary>
        /// Helper method to save a menu item to an existing menu.
        /// Handles both object types in that it checks to see
        /// what type of object the menuItem is first.  It 
        /// then calls ContentAPI, adding the item, gets the
        /// value back of what order it got added in (no matter
        /// what order was passed in), then gets the rest of the
        /// ordered list (if any) to change and changes those items
        /// as well so that the ordinal data is correct.
        /// </summary>
        /// <param name="menuItem">The object of the menu item to save</param>
        private void AddMenuItem(IMenuItemData menuItem)
        {
            Microsoft.VisualBasic.Collection itemObject;
            long parentId = -1;

            //Check to see if this is saving a sub menu data, requires a bit of special handling as the
            //getting of favoritesdata from ekcontent results in a submenu actually being created as a 'root' menu
            //(Bug FB64332)

            EkContent manager = new EkContent(this.RequestInformation);

            
            if (menuItem.Type == MenuItemType.SubMenu)
            {
                SubMenuData s = menuItem as SubMenuData;
                if (s == null)
                {
                    throw new ArgumentException("Object does not implement SubMenuItem type.", "menuItem");
                }

                // The submenu row is built by hand instead of through MenuItemToCollection. Its
                // title, link and description are empty and its LinkType is "0", because the
                // visible text lives on the submenu menu itself.
                itemObject = new Microsoft.VisualBasic.Collection
                {
                    {
                        menuItem.ItemId, "ItemID"
                    },

                    {
                        "submenu", "ItemType"
                    },

                    {
                        menuItem.Target, "ItemTarget"
                    },

                    {
                        "", "ItemLink"
                    },

                    {
                        "", "ItemDescription"
                    },

                    {
                        "", "ItemTitle"
                    },

                    {
                        "0", "LinkType"
                    },

                    {
                        s.ParentId, "ParentID"
                    },

                    {
                        menuItem.Ordinal, "ItemOrderLoc"
                    }
                };

                manager.AddMenuItem(menuItem.ParentId, itemObject);

                // The submenu branch keeps no Id from AddMenuItem. Instead it looks up the
                // submenu's menu-to-item row by the submenu Id, and the ordering helper gets that
                // row Id as parentId. The other branches pass -1.
                parentId = this.MenuManagerDal.GetSubMenusMenuToItemTableID(s.Id);
            }
            else
            {
                itemObject = MenuItemToCollection(menuItem);
                // For plain items, the Id returned by AddMenuItem becomes the item's Id.
                // Add(MenuItemData) then reloads the item by this Id.
                menuItem.Id = manager.AddMenuItem(menuItem.ParentId, itemObject);
            }

            //Copy ordinal back into the menu item
            if (itemObject.Contains("ItemOrderLoc"))
            {
                string ordinalValue = itemObject["ItemOrderLoc"].ToString();
                int ordinalNumber = 0;

                //If the value is somehow reset, just continue as this won't affect the saving ( overhead ) of the item
                int.TryParse(ordinalValue, out ordinalNumber);
                menuItem.Ordinal = ordinalNumber;
            }

            //Order the results

            IList<object> menuSiblings = this.MenuManagerDal.GetSiblings(menuItem.ParentId);
            OrdinalHelper oHelper = new OrdinalHelper();
            // A null result means no reordering is needed, and no order update is sent.
            string orderedList = oHelper.GetOrderedListOfIds(menuItem, menuSiblings, parentId);

            if (orderedList != null)
            {
                manager.UpdateEcmMenuItemOrder(menuItem.ParentId.ToString(), orderedList);
            }
        }

        /// <summary>
        /// Helper method for updating a menu.  Creates a collection
        /// out of the menu data object, removes the MenuId, Adds 
        /// the new menu id from the passed in menu item object for
        /// the menu id, so updating a menu doesn't purposely change
        /// the menu id.  Calls ContentAPI with the new collection
        /// to update the menu.
        /// </summary>
        /// <param name="menuData">The menu to update</param>
        private void UpdateMenuData(IMenuData menuData)
        {
            Microsoft.VisualBasic.Collection itemObject = MenuToCollection(menuData);

            // MenuToCollection adds a null MenuID placeholder. It is swapped for the real Id so
            // the update targets this menu.
            itemObject.Remove("MenuID");
            itemObject.Add(menuData.Id, "MenuID");

            EkContent manager = new EkContent(this.RequestInformation);

            manager.UpdateMenu(itemObject);
        }

        /// <summary>
        /// Helper method for updating a menu item.  Creates a collection
        /// out of the menu item data object, removes the ItemId,
        /// Then adds the new item id from the passed in menu item object for
        /// the item id, so updating a menu doesn't purposely change
        /// the item id. Calls ContentAPI with the new collection
        /// to update the menu item.
        /// </summary>
        /// <param name="menuItem">The menu item to update</param>
        private void UpdateMenuItem(IMenuItemData menuItem)
        {
            //First get an updated collection based on the new menu item data

            Microsoft.VisualBasic.Collection itemObject = MenuItemToCollection(menuItem);
            // The collection key here is "ItemId", while MenuItemToCollection adds "ItemID".
            // Collection keys match without regard to case, so this replaces that entry: the row
            // Id (Id) is sent in place of the referenced ItemId.
            itemObject.Remove("ItemId");
            itemObject.Add(menuItem.Id, "ItemId");

            //Have to remove the ordinal PRIOR to calling this method 
            //otherwise it overrides the order change.  Will now be remembered.
            itemObject.Remove("ItemOrderLoc");

            EkContent manager = new EkContent(this.RequestInformation);
            manager.UpdateMenuItem(itemObject);

            // Re-order the siblings
            IList<object> menuSiblings = this.MenuManagerDal.GetSiblings(menuItem.ParentId);
            OrdinalHelper oHelper = new OrdinalHelper();
            string orderedList = oHelper.GetOrderedListOfIds(menuItem, menuSiblings, -1L);

            if (orderedList != null)
            {
                manager.UpdateEcmMenuItemOrder(menuItem.ParentId.ToString(), orderedList);
            }



        }

        /// <summary>
        /// Takes the given menu information object and places
        /// it into a Microsoft.VisualBasic.Collection.
        /// !!!!
        /// YUCK!
        /// OLD API USED!!
        /// </summary>
        /// <param name="menuData">The menu information to put into the collection.</param>
        /// <returns>A Filled in collection based on the menu data</returns>
        private static Microsoft.VisualBasic.Collection MenuToCollection(IMenuData menuData)
        {
            Microsoft.VisualBasic.Collection itemObject = new Microsoft.VisualBasic.Collection();
            //!!!!!! Yuck !!!!! Old API Used !!!!!
            //null values are required :(

            switch (menuData.Type)
            {
                    //This adds the menu
                case MenuItemType.Menu:
                    itemObject.Add("doAddMenu", "SaveType");
                    break;

                case MenuItemType.SubMenu:
                    itemObject.Add("doAddSubMenu", "SaveType");
                    break;
            }

            // Folder and template Ids are sent as a semicolon-separated string. For example, {3,
            // 8} becomes "3;8", and an empty list becomes "".
            string associatedFolders = String.Join(";", menuData.AssociatedFolders);

            itemObject.Add(associatedFolders, "AssociatedFolderIdList");

            string associatedTemplates = String.Join(";", menuData.AssociatedTemplates);

            itemObject.Add(associatedTemplates, "AssociatedTemplates");

            itemObject.Add(menuData.Template, "MenuTemplate");

            itemObject.Add(menuData.Type == MenuItemType.SubMenu, "IsSubMenu");

            //Just need an empty value here
            itemObject.Add(null, "MenuID");
            itemObject.Add(menuData.ParentId, "MenuParentID");
            itemObject.Add(menuData.AncestorId, "MenuAncestorID");

            itemObject.Add(menuData.Text, "MenuTitle");
            itemObject.Add(menuData.Href, "MenuLink");
            itemObject.Add(menuData.Description, "MenuDescription");
            itemObject.Add(menuData.ImagePath, "MenuImage");
            itemObject.Add(menuData.ImageOverride, "ImageOverride");
            itemObject.Add(menuData.FolderId, "FolderID");
            // These fixed values are always sent: Recursive is 1 and EnableReplication is 0.
            itemObject.Add(1, "Recursive");
            itemObject.Add(0, "EnableReplication");

            return itemObject;
        }

        /// <summary>
        /// Helper method to update an existing submenu. The old API does
        /// not use "MenuID" as the sum of the other menu info to save,
        /// this method will copy MenuId to ID after the initial collection
        /// has been filled.  Otherwise, it will simply fill the collection.
        /// </summary>
        /// <param name="menuData">The information of the menu to be saved</param>
        /// <param name="itemObj">The current additions to placed into the collection so far.</param>
        private void SubMenuToCollection(SubMenuData menuData, Microsoft.VisualBasic.Collection itemObj)
        {
            // These keys are not in the collection from MenuItemToCollection, so the Adds do not
            // clash. Adding a key that already exists would throw.
            itemObj.Add(menuData.Text, "MenuTitle");
            itemObj.Add(menuData.Description, "MenuDescription");
            itemObj.Add(menuData.Href, "MenuLink");
            itemObj.Add(menuData.ImagePath, "MenuImage");
            itemObj.Add(menuData.Template, "MenuTemplate");
            itemObj.Add(menuData.FolderId, "FolderID");
            itemObj.Add(menuData.ParentId, "MenuParentID");
            itemObj.Add(menuData.AncestorId, "MenuAncestorID");

            // The submenu's own Id goes under "ID". This is what identifies which menu to update.
            itemObj.Add(menuData.Id, "ID");

            string associatedFolders = String.Join(";", menuData.AssociatedFolders);

            itemObj.Add(associatedFolders, "AssociatedFolderIdList");

            string associatedTemplates = String.Join(";", menuData.AssociatedTemplates);

            itemObj.Add(associatedTemplates, "AssociatedTemplates");

            // MenuID is given the parent Id, while the submenu's own Id goes under "ID".
            itemObj.Add(menuData.ParentId, "MenuID");

            // The submenu update always carries the request's current ContentLanguage.
            itemObj.Add(this.RequestInformation.ContentLanguage, "Language");
        }

        /// <summary>
        /// Takes the given menu item information object and places
        /// it into a Microsoft.VisualBasic.Collection.
        /// !!!!
        /// YUCK!
        /// OLD API USED!!
        /// </summary>
        /// <param name="menuItem">The menu item information to put into the collection.</param>
        /// <returns>A Filled in collection based on the menu data</returns>
        private static Microsoft.VisualBasic.Collection MenuItemToCollection(IMenuItemData menuItem)
        {
            Microsoft.VisualBasic.Collection itemObject = new Microsoft.VisualBasic.Collection();

            itemObject.Add(menuItem.ItemId, "ItemID");
            itemObject.Add(menuItem.Text, "ItemTitle");
            itemObject.Add(GetTarget(menuItem.Target), "ItemTarget");
            itemObject.Add(menuItem.Description, "ItemDescription");
            itemObject.Add(menuItem.Href, "ItemLink");
            itemObject.Add(menuItem.ImagePath, "ItemImage");
            // The image override flag is sent as a short, 0 or 1.
            itemObject.Add(Convert.ToInt16(menuItem.ImageOverride), "ImageOverride");
            itemObject.Add(menuItem.ParentId, "ParentID");
            itemObject.Add(menuItem.Ordinal, "ItemOrderLoc");

            //!!!!!! Yuck !!!!! Old API Used !!!!!
            //Null values are required :(

            switch (menuItem.Type)
            {
                case MenuItemType.Content:
                    itemObject.Add("content", "ItemType");
                    ContentMenuItemData conMenuItem = menuItem as ContentMenuItemData;
                    if (conMenuItem != null)
                    {
                        // The LinkType enum is sent as its underlying number.
                        itemObject.Add((conMenuItem).LinkType.GetHashCode(), "LinkType");
                    }
                    break;

                case MenuItemType.Link:
                    itemObject.Add("link", "ItemType");
                    break;

                case MenuItemType.Library:
                    itemObject.Add("library", "ItemType");
                    break;

                case MenuItemType.SubMenu:
                    itemObject.Add("submenu", "ItemType");
                    break;
            }

            // Every type except content gets LinkType 0. Content also gets 0 when the object is
            // not a ContentMenuItemData.
            if (!itemObject.Contains("LinkType"))
            {
                itemObject.Add(0, "LinkType");
            }

            return itemObject;
        }

        /// <summary>
        /// Translates the values that exists within the framework
        /// for the target property of an HTML anchor as displayed
        /// in IMenuItemData to the unfriendly number mapping 
        /// expected by the old API.
        /// </summary>
        /// <param name="target">The friendly target name.</param>
        /// <returns>A numerical value for the target, used by the old API.</returns>
        private static string GetTarget(string target)
        {
            // => Public Const cv_blank As Integer = 1
            // => Public Const cv_self As Integer = 2
            // => Public Const cv_parent As Integer = 3
            // => Public Const cv_top As Integer = 4
            switch (target)
            {
                case "_blank":
                case "blank":
                    target = "1";
                    break;

                case "_self":
                case "self":
                    target = "2";
                    break;

                case "_parent":
                case "parent":
                    target = "3";
                    break;

                case "_top":
                case "top":
                    target = "4";
                    break;
            }
            return target;
        }
        #endregion
    }
}
