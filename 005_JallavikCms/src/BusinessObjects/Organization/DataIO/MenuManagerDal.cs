/*
 * Reads menus and menu items from SQL Server stored procedures and list views and maps each result
 * row onto menu and item objects. Each query method opens its own connection from the request's
 * connection string and reads through a DbDataReader opened with CloseConnection, most passing the
 * request's content language. GetMenuFromReader turns menu rows into menus,
 * GetTypeOfMenuItemFromReader and GetMenuItemFromReader turn item rows into typed items, and the
 * link helpers build URLs from the request's site, asset and application paths. GetTree joins two
 * result sets into a nested tree and sorts every level by ordinal through ReOrder.
 */
namespace Jallavik.Cms.BusinessObjects.Organization.DataIO
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Linq;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Organization;
    using MenuData = Jallavik.Cms.Organization.MenuData;
    using MenuItemData = Jallavik.Cms.Organization.MenuItemData;

    using Microsoft.Practices.EnterpriseLibrary.Common.Utility;

    /// <summary>
    /// Declares no fields besides two constant view names; every query reads the connection string,
    /// language, user id and paths from RequestInformation at call time.
    /// </summary>
    internal class MenuManagerDal : BaseBusinessDal
    {
        #region Constants

        /// <summary>
        /// View that GetMenuList hands to the criteria's PopulateCommand; its column names match
        /// the values in GetColumnMap and the columns read by PopulateMenuProperties.
        /// </summary>
        private const string cms_getMenuList = "cms_MenuListView";
        /// <summary>
        /// View queried by GetMenuItemList; GetMenuItemColumnMap maps criteria properties onto its
        /// raw mti_ and mnu_ column names, the same names the item row readers below take by name.
        /// </summary>
        private const string cms_getMenuItemList = "cms_MenuItemListView";

        #endregion

        #region Construction and destruction

        /// <summary>
        /// Hands the request information to the base class; it supplies the connection string,
        /// content language, user id and the site, asset, application and host paths used
        /// throughout.
        /// </summary>
        public MenuManagerDal(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #endregion

        #region DAL methods

        /// <summary>
        /// Returns mti_id from the first row cms_GetSingleMenu yields for the menu in the current
        /// language. The loop returns on its first row, so later rows are ignored. Returning inside
        /// the using blocks still disposes the reader and connection and runs the finally that
        /// writes the end log entry.
        /// </summary>
        public long GetSubMenusMenuToItemTableID(long id)
        {
            Log.WriteStartMethod();
            try
            {
                using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = sqlConnection.CreateCommand())
                    {
                        command.CommandText = "cms_GetSingleMenu";
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("menuid", id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", this.RequestInformation.ContentLanguage, DbType.Int32, 4));
                        sqlConnection.Open();
                        // CloseConnection ties the connection to the reader, so disposing the
                        // reader also closes it, on top of the using block that disposes the
                        // connection.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                return EkFunctions.ReadDbLong(reader["mti_id"], 0);
                            }
                        }
                    }
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }

            // Reached only when the procedure returns no rows, so 0 also means the menu was not
            // found.
            return 0;
        }

        /// <summary>
        /// Runs the same procedure as GetSubMenusMenuToItemTableID but maps the row through
        /// GetMenuFromReader. Every row overwrites data, so with several rows the last one wins;
        /// with no rows, or when mnu_type is neither 0 nor 1, the result is null. The object is a
        /// MenuData or SubMenuData typed as IMenuData.
        /// </summary>
        public IMenuData GetMenu(long id)
        {
            Log.WriteStartMethod();
            IMenuData data = null;
            try
            {
                using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = sqlConnection.CreateCommand())
                    {
                        command.CommandText = "cms_GetSingleMenu";
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("menuid", id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", this.RequestInformation.ContentLanguage, DbType.Int32, 4));
                        sqlConnection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                data = this.GetMenuFromReader(reader);
                            }
                        }
                    }
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }

            return data;
        }

        /// <summary>
        /// Loads one item by id for the current language and user, letting
        /// GetTypeOfMenuItemFromReader pick the concrete class from mti_item_type and cast it to T.
        /// With no rows it returns default(T), which is null since T is a class; with several rows
        /// the last one is kept. A built item that is not a T makes that cast throw
        /// InvalidCastException.
        /// </summary>
        public T GetMenuItem<T>(long menuItemId) where T : MenuItemData
        {
            Log.WriteStartMethod();
            T data = default(T);
            try
            {
                using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = sqlConnection.CreateCommand())
                    {
                        command.CommandText = "cms_GetSingleMenuItem";
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("menuitemid", menuItemId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", this.RequestInformation.ContentLanguage, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", this.RequestInformation.UserId, DbType.Int64, 8));
                        sqlConnection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                data = GetTypeOfMenuItemFromReader<T>(reader);
                            }
                        }
                    }
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }

            return data;
        }

        /// <summary>
        /// Builds the menu with the given id as a tree from two result sets of cms_getmenutree. The
        /// first set holds menu rows: the row whose mnu_id equals id becomes the root, and other
        /// sub-menus are registered in menuItems. The second set holds item rows, each attached to
        /// the registered sub-menu or root it belongs to. ReOrder then sorts every level by
        /// Ordinal. Returns null when no row matches id or its mnu_type is neither 0 nor 1.
        /// </summary>
        public MenuData GetTree(long id)
        {
            Log.WriteStartMethod();
            MenuData data = null;
            // Sub-menus keyed by their menu id (mnu_id); item rows that point at a sub-menu carry
            // that same id in mti_item_id, which is how the second pass finds them.
            var menuItems = new Dictionary<long, SubMenuData>();
            try
            {
                using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = sqlConnection.CreateCommand())
                    {
                        command.CommandText = "cms_getmenutree";
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("menuid", id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", this.RequestInformation.ContentLanguage, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", this.RequestInformation.UserId, DbType.Int64, 8));
                        sqlConnection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                long menuId = EkFunctions.ReadDbLong(reader["mnu_id"], 0);
                                if (id == menuId)
                                {
                                    // A top-level root (type 0) stays out of menuItems, so items
                                    // whose parent is the root reach it through the data.Id check
                                    // in the second pass. A sub-menu root is registered, so its
                                    // items reach it through the dictionary instead.
                                    if (EkFunctions.ReadDbWholeNumber(reader["mnu_type"], 0) == 0)
                                    {
                                        data = this.GetMenuFromReader(reader);
                                    }
                                    else
                                    {
                                        data = this.GetMenuFromReader(reader);
                                        menuItems.Add(menuId, data as SubMenuData);
                                    }
                                }
                                else
                                {
                                    // Only menus with a positive parent id that are SubMenuData
                                    // get registered; Dictionary.Add throws ArgumentException if
                                    // the same mnu_id appears twice in this result set.
                                    IMenuData curMenu = this.GetMenuFromReader(reader);
                                    if (curMenu.ParentId > 0)
                                    {
                                        var tmpMenu = curMenu as SubMenuData;
                                        if (tmpMenu != null)
                                        {
                                            menuItems.Add(curMenu.Id, tmpMenu);
                                            // Attaching a direct child of the root here needs data
                                            // to be set already, that is, the root row must have
                                            // been read before this row.
                                            if (tmpMenu.ParentId == id)
                                            {
                                                if (data != null)
                                                {
                                                    data.Items.Add(tmpMenu);
                                                }
                                            }
                                        }
                                    }
                                }
                            }

                            // Moves to the second result set, which holds item rows rather than
                            // menu rows.
                            reader.NextResult();

                            while (reader.Read())
                            {
                                // Rows whose mti_item_type reads as -1, the value also passed to
                                // ReadDbWholeNumber as its second argument, are skipped entirely.
                                if (EkFunctions.ReadDbWholeNumber(reader["mti_item_type"], -1) != -1)
                                {
                                    IMenuItemData curItem = this.GetMenuItemFromReader(reader);

                                    // For a sub-menu item, the item row's id, target and ordinal
                                    // are copied onto the SubMenuData registered in the first
                                    // pass, and curItem is then swapped for that registered
                                    // object, so the menu with any children already attached is
                                    // what goes into the tree. The indexer needs that sub-menu's
                                    // id (ItemId) to have been registered in the first pass;
                                    // otherwise it throws KeyNotFoundException.
                                    if (curItem.Type == EkEnumeration.MenuItemType.SubMenu)
                                    {
                                        // PopulateMenuItemProperties has already replaced Id with
                                        // ItemId for sub-menu rows, so for a row with mti_id 501
                                        // and mti_item_id 30, menuItems[30].Id becomes 30, not
                                        // 501, and Ordinal takes that row's mti_order_loc.
                                        menuItems[curItem.ItemId].Id = curItem.Id;
                                        menuItems[curItem.ItemId].ItemId = curItem.ItemId;
                                        menuItems[curItem.ItemId].Target = curItem.Target;
                                        menuItems[curItem.ItemId].Ordinal = curItem.Ordinal;

                                        // Placement uses the row's mti_parent_id column, not
                                        // curItem.ParentId, which PopulateMenuItemProperties read
                                        // from mti_mnu_id.
                                        long parentId = EkFunctions.ReadDbLong(reader["mti_parent_id"]);
                                        curItem = menuItems[curItem.ItemId];

                                        if (parentId != 0 && menuItems.ContainsKey(parentId))
                                        {
                                            var parentMenu = menuItems[parentId];
                                            // The Contains check stops a second copy: a sub-menu
                                            // root is both data and menuItems[id], so a child the
                                            // first pass already added to data.Items would
                                            // otherwise be added again.
                                            if (parentMenu != null && !parentMenu.Items.Contains(curItem))
                                            {
                                                parentMenu.Items.Add(curItem);
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // Other item types use ParentId, read from mti_mnu_id, to
                                        // find a registered sub-menu; this also covers a sub-menu
                                        // root, which is in menuItems.
                                        if (curItem.ParentId != 0 && menuItems.ContainsKey(curItem.ParentId))
                                        {
                                            var parentMenu = menuItems[curItem.ParentId];
                                            if (parentMenu != null)
                                            {
                                                parentMenu.Items.Add(curItem);
                                            }
                                        }
                                        else
                                        {
                                            // Fallback for items directly under a top-level root,
                                            // which is not in menuItems. Items whose parent is
                                            // neither registered nor the root are left out of the
                                            // tree.
                                            if (data != null && curItem.ParentId == data.Id)
                                            {
                                                data.Items.Add(curItem);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }

            // Sorting runs after the reader is closed and only when a root was found.
            if (data != null) 
            {
                data.Items = ReOrder(data.Items);
            }
            
            return data;
        }

        /// <summary>
        /// Returns a new List sorted by Ordinal and recurses into each item that has children,
        /// assigning the sorted child list back to that item. An empty collection comes back as the
        /// same instance, uncopied.
        /// </summary>
        public ICollection<IMenuItemData> ReOrder(ICollection<IMenuItemData> menuItems)
        {
            if (menuItems.Any()) {
                // OrderBy is a stable sort: items with ordinals 3, 1, 1 come out as 1, 1, 3, the
                // two 1s in the order they were added.
                menuItems = new List<IMenuItemData>(menuItems.OrderBy(mi => mi.Ordinal));
                // ForEach here is the Enterprise Library extension imported above, since
                // ICollection has no ForEach of its own.
                menuItems.ForEach(mi => {
                    if (mi.Items.Any()) {
                        mi.Items = this.ReOrder(mi.Items);
                    }
                });
            }

            return menuItems;
        }

        /// <summary>
        /// Returns the menu's items for the current language and user in the order the procedure
        /// yields them. No rows gives an empty list rather than null; an item type the builders do
        /// not handle adds a null element.
        /// </summary>
        public IEnumerable<MenuItemData> GetMenuItems(long menuId)
        {
            Log.WriteStartMethod();
            IList<MenuItemData> data = new List<MenuItemData>();
            try
            {
                using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = sqlConnection.CreateCommand())
                    {
                        command.CommandText = "cms_GetMenuItems";
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("menuid", menuId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", this.RequestInformation.ContentLanguage, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", this.RequestInformation.UserId, DbType.Int64, 8));
                        sqlConnection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                var currentMenuItem = this.GetTypeOfMenuItemFromReader<MenuItemData>(reader);
                                data.Add(currentMenuItem);
                            }
                        }
                    }
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }

            return data;
        }

        public List<MenuBaseData> GetList(MenuCriteria criteria)
        {
            var dataList = new List<MenuBaseData>();
            var columnMap = GetColumnMap();

            using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand command = sqlConnection.CreateCommand())
                {
                    criteria.PopulateCommand(command, columnMap, cms_getMenuList);

                    sqlConnection.Open();
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                        }

                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }

            return dataList;
        }

        /// <summary>
        /// Pages through cms_MenuListView: the criteria writes the command using GetColumnMap to
        /// turn its properties into view columns, and the reader yields the page's rows, then a
        /// second result set whose first row and column hold the total row count. That count is
        /// written back into criteria.PagingInfo, so the call changes the criteria object.
        /// </summary>
        public List<MenuData> GetMenuList(MenuCriteria criteria)
        {
            var dataList = new List<MenuData>();
            var columnMap = GetColumnMap();

            using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand command = sqlConnection.CreateCommand())
                {
                    criteria.PopulateCommand(command, columnMap, cms_getMenuList);

                    sqlConnection.Open();
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            dataList.Add(GetMenuDataFromReader(reader));
                        }

                        // The reader must be advanced past the rows into the second set before the
                        // count can be read; GetInt32 needs a non-null integer there.
                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }

            return dataList;
        }

        /// <summary>
        /// Same paging pattern as GetMenuList over cms_MenuItemListView, with each row built by
        /// GetTypeOfMenuItemFromReader so it gets its item type's class.
        /// </summary>
        public List<IMenuItemData> GetMenuItemList(MenuItemCriteria criteria)
        {
            var dataList = new List<IMenuItemData>();
            var columnMap = GetMenuItemColumnMap();

            using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand command = sqlConnection.CreateCommand())
                {
                    criteria.PopulateCommand(command, columnMap, cms_getMenuItemList);

                    sqlConnection.Open();
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            // Asking for IMenuItemData lets the helper's cast accept any item
                            // class, and the helper's SubMenuData-only Id swap does not apply, so
                            // sub-menu items keep mti_id as Id.
                            IMenuItemData currentMenuItem = this.GetTypeOfMenuItemFromReader<IMenuItemData>(reader);
                            dataList.Add(currentMenuItem);
                        }

                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }

            return dataList;
        }

        /// <summary>
        /// Returns the id and ordinal of each row cms_GetMenuItemSiblingsIds lists for the menu in
        /// the current language, as ExpandoObjects that callers can read as .Id and .Ordinal
        /// through dynamic.
        /// </summary>
        public IList<object> GetSiblings(long menuId)
        {
            Log.WriteStartMethod();
            IList<object> data = new List<object>();
            try
            {
                using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = sqlConnection.CreateCommand())
                    {
                        command.CommandText = "cms_GetMenuItemSiblingsIds";
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("mnuid", menuId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", this.RequestInformation.ContentLanguage, DbType.Int32, 4));
                        sqlConnection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // Values are parsed from their string form; a DBNull converts to
                                // an empty string, and any value that does not parse leaves 0,
                                // since TryParse sets its out value to 0 on failure.
                                long.TryParse(reader[reader.GetOrdinal("id")].ToString(), out long id);
                                long.TryParse(reader[reader.GetOrdinal("order_loc")].ToString(), out long order);
                                // Members are added through the ExpandoObject's IDictionary view,
                                // which creates properties named Id and Ordinal holding long
                                // values.
                                var siblings = new System.Dynamic.ExpandoObject();
                                ((IDictionary<String, Object>)siblings).Add("Id", id);
                                ((IDictionary<String, Object>)siblings).Add("Ordinal", order);

                                data.Add(siblings);
                            }
                        }
                    }
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }

            return data;
        }
        #endregion

        #region Private Methods

        #region Column Maps

        /// <summary>
        /// Maps each MenuProperty to its column name in cms_MenuListView for
        /// criteria.PopulateCommand; a new dictionary is built on each call, so no caller can alter
        /// another's map.
        /// </summary>
        private static Dictionary<MenuProperty, string> GetColumnMap()
        {
            return new Dictionary<MenuProperty, string>
            {
                {MenuProperty.Id, "Id"},
                {MenuProperty.Text, "Text"},
                {MenuProperty.Description, "Description"},
                {MenuProperty.AssociatedFolders, "AssociatedFolders"},
                {MenuProperty.Type, "Type"},
                {MenuProperty.Href, "Href"},
                {MenuProperty.AssociatedTemplates, "AssociatedTemplates"},
                {MenuProperty.FolderId, "FolderId"},
                {MenuProperty.ImageOverride, "ImageOverride"},
                {MenuProperty.Lang, "Lang"}
            };
        }

        /// <summary>
        /// Maps each MenuItemProperty to its column in cms_MenuItemListView; several names, such as
        /// mti_item_type and mti_order_loc, are the same columns the item readers below take by
        /// name.
        /// </summary>
        private static Dictionary<MenuItemProperty, string> GetMenuItemColumnMap()
        {
            return new Dictionary<MenuItemProperty, string>
            {
                {MenuItemProperty.Id, "mti_item_id"},
                {MenuItemProperty.ItemDescription, "mti_item_description"},
                {MenuItemProperty.ItemType, "mti_item_type"},
                {MenuItemProperty.Language, "mti_content_language"},
                {MenuItemProperty.MenuId, "mti_mnu_id"},
                {MenuItemProperty.MenuItemId, "mti_id"},
                {MenuItemProperty.ParentMenuName, "mnu_name"},
                {MenuItemProperty.Title, "mti_item_title"},
                {MenuItemProperty.ParentId, "mti_ancestor_id"},
                {MenuItemProperty.OrderLocation, "mti_order_loc"},
                {MenuItemProperty.Href, "mti_item_link"},
                {MenuItemProperty.Target, "mti_item_target"},
                {MenuItemProperty.ImagePath, "mti_item_image"},
                {MenuItemProperty.ImageOverride, "mti_item_image_override"},
                {MenuItemProperty.MenuImagePath, "mnu_image"},
                {MenuItemProperty.MenuImageOverride, "mnu_image_override"},
                {MenuItemProperty.FolderId, "folder_id"},
                {MenuItemProperty.Template, "mti_menu_template"},
                {MenuItemProperty.AssociatedFolderIds, "mnu_to_folders"},
                {MenuItemProperty.AssociatedTemplateNames, "mnu_to_templates"},
                {MenuItemProperty.ContentTitle, "con_content_title"},
                {MenuItemProperty.FileName, "lib_filename"},
                {MenuItemProperty.Private, "private"},
                {MenuItemProperty.AliasPageName, "alias_pagename"},
                {MenuItemProperty.FileName2, "lib_filename2"},
                {MenuItemProperty.LinkType, "mti_link_type"},
                {MenuItemProperty.LibTitle, "lib_lib_title"},
                {MenuItemProperty.ContentType, "con_content_type"},
                {MenuItemProperty.ProductionHost, "productionhost_domain_name"},
                {MenuItemProperty.StagingHost, "staginghost_domain_name"}
            };
        }

        #endregion

        #region Populate Properties

        /// <summary>
        /// Copies the columns every item type shares from an item row onto menuItemData. The cast
        /// to MenuBaseData for AncestorId needs the object to derive from it, or
        /// InvalidCastException is thrown. ParentId is the owning menu (mti_mnu_id) and ItemId
        /// comes from mti_item_id; for sub-menu rows Id ends up as ItemId instead of mti_id.
        /// </summary>
        private static void PopulateMenuItemProperties(DbDataReader reader, IMenuItemData menuItemData)
        {
            menuItemData.Id = EkFunctions.ReadDbLong(reader["mti_id"], 0);
            menuItemData.Text = EkFunctions.ReadDbString(reader["mti_item_title"]);
            ((MenuBaseData)menuItemData).AncestorId = EkFunctions.ReadDbLong(reader["mti_ancestor_id"], 0);
            menuItemData.Description = EkFunctions.ReadDbString(reader["mti_item_description"]);
            menuItemData.Ordinal = EkFunctions.ReadDbWholeNumber(reader["mti_order_loc"], 0);
            menuItemData.ParentId = EkFunctions.ReadDbLong(reader["mti_mnu_id"]);
            menuItemData.ItemId = EkFunctions.ReadDbLong(reader["mti_item_id"]);
            menuItemData.Href = EkFunctions.ReadDbString(reader["mti_item_link"]);
            menuItemData.Target = GetTarget(EkFunctions.ReadDbString(reader["mti_item_target"]));
            menuItemData.ImagePath = EkFunctions.ReadDbString(reader["mti_item_image"]);
            // Image paths are made root-relative: "img/a.png" becomes "/img/a.png", while
            // "/img/a.png" and an empty path are left as they are.
            if (String.IsNullOrEmpty(menuItemData.ImagePath) == false)
            {
                if (menuItemData.ImagePath.Substring(0, 1) != "/")
                {
                    menuItemData.ImagePath = "/" + menuItemData.ImagePath;
                }
            }

            menuItemData.ImageOverride = EkFunctions.ReadDbBool(reader["mti_item_image_override"]);
            if (EkFunctions.ReadDbWholeNumber(reader["mti_item_type"]) == Convert.ToInt32(EkEnumeration.MenuItemType.SubMenu))
            {
                menuItemData.Id = menuItemData.ItemId;
            }
        }

        /// <summary>
        /// Fills a MenuData from a cms_MenuListView row, whose column names are the ones in
        /// GetColumnMap. Items is set to null, so menus from list queries carry no items.
        /// </summary>
        private static void PopulateMenuProperties(DbDataReader reader, IMenuData menuData)
        {
            menuData.Id = EkFunctions.ReadDbLong(reader["Id"], 0);
            menuData.Text = EkFunctions.ReadDbString(reader["Text"]);
            menuData.Description = EkFunctions.ReadDbString(reader["Description"]);

            var folderIds = new List<long>();
            var folders = EkFunctions.ReadDbString(reader["AssociatedFolders"]);
            // Each ';'-separated entry yields one id; TryParse sets the out value to 0 when an
            // entry is not a number, so "12;x" gives 12 and 0.
            foreach (var folder in folders.Split(';'))
            {
                long id;
                long.TryParse(folder, out id);
                folderIds.Add(id);
            }

            menuData.AssociatedFolders = folderIds;
            // Templates are split on ';' with no filtering, so empty entries stay in the list.
            menuData.AssociatedTemplates = EkFunctions.ReadDbString(reader["AssociatedTemplates"]).Split(';').ToList();
            menuData.Href = EkFunctions.ReadDbString(reader["Href"]);
            menuData.Items = null;
            menuData.FolderId = EkFunctions.ReadDbLong(reader["FolderId"]);
        }

        #endregion
        #region Create Data from Reader

        /// <summary>
        /// Builds a menu from a menu row, choosing the class by mnu_type: 0 gives MenuData, 1 gives
        /// SubMenuData, any other value null. Both branches read the same columns; SubMenuData also
        /// sets ItemId to mnu_id, and GetTree keys its dictionary by this Id.
        /// </summary>
        private MenuData GetMenuFromReader(IDataRecord reader)
        {
            var menuType = EkFunctions.ReadDbWholeNumber(reader["mnu_type"], 0);

            switch (menuType)
            {
                case 0: // top-level menu
                    var menuData = new MenuData
                    {
                        Id = EkFunctions.ReadDbLong(reader["mnu_id"], 0),
                        Text = EkFunctions.ReadDbString(reader["mnu_name"]),
                        AncestorId = EkFunctions.ReadDbLong(reader["mti_ancestor_id"], 0),
                        Description = EkFunctions.ReadDbString(reader["mnu_description"]),
                        Template = EkFunctions.ReadDbString(reader["mti_menu_template"]),
                        AssociatedFolders = GetFolderIdList(EkFunctions.ReadDbString(reader["mnu_to_folders"])),
                        AssociatedTemplates = GetTemplateList(EkFunctions.ReadDbString(reader["mnu_to_templates"])),
                        FolderId = EkFunctions.ReadDbLongNumber(reader["folder_id"], 0),
                        ParentId = EkFunctions.ReadDbLong(reader["mti_parent_id"], 0)
                    };
                    // A column missing from the result set makes the by-name indexer throw
                    // IndexOutOfRangeException, which the catch swallows. Fields are set in order,
                    // so if mti_item_image is missing, none of image, link, target or ordinal is
                    // set and they keep their defaults.
                    try
                    {
                        menuData.ImagePath = EkFunctions.ReadDbString(reader["mti_item_image"]);
                        if (String.IsNullOrEmpty(menuData.ImagePath) == false)
                        {
                            if (menuData.ImagePath.Substring(0, 1) != "/")
                            {
                                menuData.ImagePath = "/" + menuData.ImagePath;
                            }
                        }

                        menuData.ImageOverride = EkFunctions.ReadDbBool(reader["mti_item_image_override"], -1, true);
                        menuData.Href = EkFunctions.ReadDbString(reader["mnu_link"]);
                        // The link gets the site path in front unless it is empty, absolute or a
                        // javascript: link; see PrependSitePath.
                        menuData.Href = PrependSitePath(menuData.Href);
                        menuData.Target = GetTarget(EkFunctions.ReadDbString(reader["mti_item_target"]));
                        menuData.Ordinal = EkFunctions.ReadDbWholeNumber(reader["mti_order_loc"], 0);
                    }
                    catch (IndexOutOfRangeException) { }

                    return menuData;
                case 1: // sub-menu
                    // Id and ItemId both hold the menu id here, whereas GetSubMenuItemFromReader,
                    // reading an item row, puts mti_id in Id.
                    var subMenuData = new SubMenuData
                    {
                        Id = EkFunctions.ReadDbLong(reader["mnu_id"], 0),
                        ItemId = EkFunctions.ReadDbLong(reader["mnu_id"], 0),
                        Text = EkFunctions.ReadDbString(reader["mnu_name"]),
                        AncestorId = EkFunctions.ReadDbLong(reader["mti_ancestor_id"], 0),
                        Description = EkFunctions.ReadDbString(reader["mnu_description"]),
                        Template = EkFunctions.ReadDbString(reader["mti_menu_template"]),
                        AssociatedFolders = GetFolderIdList(EkFunctions.ReadDbString(reader["mnu_to_folders"])),
                        AssociatedTemplates = GetTemplateList(EkFunctions.ReadDbString(reader["mnu_to_templates"])),
                        FolderId = EkFunctions.ReadDbLongNumber(reader["folder_id"], 0),
                        ParentId = EkFunctions.ReadDbLong(reader["mti_parent_id"], 0)
                    };
                    try
                    {
                        subMenuData.ImagePath = EkFunctions.ReadDbString(reader["mti_item_image"]);
                        if (String.IsNullOrEmpty(subMenuData.ImagePath) == false)
                        {
                            if (subMenuData.ImagePath.Substring(0, 1) != "/")
                            {
                                subMenuData.ImagePath = "/" + subMenuData.ImagePath;
                            }
                        }

                        subMenuData.ImageOverride = EkFunctions.ReadDbBool(reader["mti_item_image_override"], -1, true);
                        subMenuData.Href = EkFunctions.ReadDbString(reader["mnu_link"]);
                        subMenuData.Href = PrependSitePath(subMenuData.Href);
                        subMenuData.Target = GetTarget(EkFunctions.ReadDbString(reader["mti_item_target"]));
                        subMenuData.Ordinal = EkFunctions.ReadDbWholeNumber(reader["mti_order_loc"], 0);
                    }
                    catch (IndexOutOfRangeException) { }

                    return subMenuData;
                default:
                    // Unknown menu types give null, which GetMenu returns as is.
                    return null;
            }
        }

        /// <summary>
        /// Builds an item of the class matching mti_item_type and returns it cast to T through
        /// object; a null item stays null, and an object that is not a T makes the cast throw
        /// InvalidCastException.
        /// </summary>
        private T GetTypeOfMenuItemFromReader<T>(DbDataReader reader) where T : IMenuItemData
        {
            IMenuItemData menuItemData;
            EkEnumeration.MenuItemType menuItemType = (EkEnumeration.MenuItemType)(EkFunctions.ReadDbWholeNumber(reader["mti_item_type"], 0));

            switch (menuItemType)
            {
                // Sub-menu items come from item-row columns with Id = mti_id; only when the caller
                // asks for SubMenuData is Id replaced by ItemId, the same swap
                // PopulateMenuItemProperties makes for sub-menu rows.
                case EkEnumeration.MenuItemType.SubMenu:
                    var itemType = typeof(T);
                    menuItemData = GetSubMenuItemFromReader(reader);
                    if (itemType == typeof(SubMenuData))
                    {
                        menuItemData.Id = menuItemData.ItemId;
                    }
                    break;
                case EkEnumeration.MenuItemType.Content:
                    var contentMenuItemData = GetMenuItemFromReader(reader) as ContentMenuItemData;
                    this.LoadContentMenuItemFromReader(reader, contentMenuItemData);
                    menuItemData = contentMenuItemData;
                    break;
                case EkEnumeration.MenuItemType.Library:
                    var libMenuItemData = GetMenuItemFromReader(reader) as LibraryMenuItemData;
                    this.LoadLibraryMenuItemFromReader(reader, libMenuItemData);
                    menuItemData = libMenuItemData;
                    break;
                // Link items return early: Href is re-read from mti_item_link, prefixed with the
                // site path when relative, then HTML-decoded, so a stored "&amp;" in the link
                // becomes "&".
                case EkEnumeration.MenuItemType.Link:
                    var linkMenuItemData = GetMenuItemFromReader(reader) as LinkMenuItemData;

                    // A failed as-cast returns default(T), which is null for reference types.
                    if (linkMenuItemData == null) { return default(T); }

                    linkMenuItemData.Href = EkFunctions.ReadDbString(reader["mti_item_link"]);
                    linkMenuItemData.Href = EkFunctions.HtmlDecode(PrependSitePath(linkMenuItemData.Href));

                    var returnItemType = (T)(object)linkMenuItemData;
                    return returnItemType;
                // GetMenuItemFromReader's switch returns null for every type not handled above, so
                // this branch yields null.
                default:
                    menuItemData = GetMenuItemFromReader(reader);
                    break;
            }

            var returnSetType = (T)(object)menuItemData;
            return returnSetType;
        }

        /// <summary>
        /// Prefixes a relative link with the request's site path. Empty paths, anything containing
        /// "://" and links containing "javascript:" in any letter case come back unchanged.
        /// Example: site path "/site/" and "about.aspx" give "/site/about.aspx".
        /// </summary>
        private string PrependSitePath(string path)
        {
            if ((String.IsNullOrEmpty(path) == false) && (path.Contains("://") == false) && (path.ToLower().Contains("javascript:") == false))
            {
                path = combineUri(this.RequestInformation.SitePath, path);
            }

            return path;
        }

        /// <summary>
        /// Joins two URL parts with one slash: the base loses trailing slashes and the relative
        /// part leading ones, so "/app/" and "/x.aspx" give "/app/x.aspx". A null, empty or
        /// whitespace part makes the other part come back unchanged.
        /// </summary>
        private string combineUri(string baseUri, string relativeUri)
        {
            if (String.IsNullOrWhiteSpace(baseUri))
                return relativeUri;
            if (String.IsNullOrWhiteSpace(relativeUri))
                return baseUri;

            return string.Format("{0}/{1}", baseUri.TrimEnd('/'), relativeUri.TrimStart('/'));
        }

        /// <summary>
        /// Sets a library item's Href from lib_filename2, and fills Text from lib_lib_title when
        /// the item has no text yet.
        /// </summary>
        private void LoadLibraryMenuItemFromReader(DbDataReader reader, LibraryMenuItemData item)
        {
            if (string.IsNullOrEmpty(item.Text))
            {
                item.Text = EkFunctions.ReadDbString(reader["lib_lib_title"]);
            }

            string strFileName2 = EkFunctions.ReadDbString(reader["lib_filename2"]);
            string strLink = strFileName2;
            var contentType = (EkEnumeration.CMSContentType)EkFunctions.ReadDbWholeNumber(reader["con_content_type"]);

            // Links that call window.open(, go through downloadasset.aspx or contain "://" skip
            // the prefixing below.
            if (!strLink.ContainsInsensitive("window.open(") &&
                !strLink.ContainsInsensitive("downloadasset.aspx") &&
                !strFileName2.Contains("://") &&
                strFileName2 == strLink)
            {
                // Types that are neither assets nor the deprecated web event get the site path;
                // the rest get the private assets folder under the site path when the row is
                // private, otherwise the asset path.
                if (contentType != EkEnumeration.CMSContentType.WebEvent_Deprecated && !EkConstants.IsAssetContentType((long)contentType, true))
                {
                    // combination of site path and content file
                    strLink = this.RequestInformation.SitePath + strLink;
                }
                else if (EkFunctions.ReadDbBool(reader["private"]))
                {
                    strLink = ((this.RequestInformation.SitePath + "/privateassets/").Replace("//", "/")) + strLink;
                }
                else
                {
                    strLink = this.RequestInformation.AssetPath + strLink;
                }

                // Collapses every "//" in the joined link: site path "/cms/" and file "/a.htm"
                // give "/cms//a.htm" and then "/cms/a.htm". This runs only on this branch, so
                // stored links containing "://" are not altered by it.
                strLink = strLink.Replace("//", "/");
            }

            // handle file download link
            if (strLink.ContainsInsensitive("downloadasset.aspx"))
            {
                // Download links, which skipped the prefixing above, get the application path in
                // front.
                strLink = this.RequestInformation.ApplicationPath + strLink;
            }

            item.Href = strLink;
        }

        /// <summary>
        /// Sets ContentType, Text and Href of a content item. The link is chosen in steps: an alias
        /// page name replaces lib_filename; a known file name becomes a download, javascript or
        /// quicklink URL; without one a Linkit.aspx URL is built; a template link type with a
        /// template set replaces all of that; and the result is HTML-decoded and re-encoded.
        /// </summary>
        private void LoadContentMenuItemFromReader(DbDataReader reader, ContentMenuItemData contentmenu)
        {
            if (reader["con_content_type"] != null)
            {
                contentmenu.ContentType = (EkEnumeration.CMSContentType)EkFunctions.ReadDbWholeNumber(reader["con_content_type"]);
            }
            else
            {
                contentmenu.ContentType = (EkEnumeration.CMSContentType)EkFunctions.ReadDbWholeNumber(reader["mti_item_type"]);
            }

            // A non-empty content title replaces the title read from the item row; a DBNull
            // converts to an empty string and leaves Text unchanged.
            if (string.IsNullOrEmpty(reader["con_content_title"].ToString()) == false)
            {
                contentmenu.Text = EkFunctions.ReadDbString(reader["con_content_title"]);
            }

            // see if there is a filename, this indicates that the quicklink need to be a forward propagated link
            string strFileName = EkFunctions.ReadDbString(reader["lib_filename"]);
            string strFileName2 = string.Empty;
            string strPageName = string.Empty;
            bool bIsPrivate = EkFunctions.ReadDbBool(reader["private"]);

            // An alias page name takes precedence over the library file name and is also passed to
            // GetQuicklink as the page name.
            if (reader["alias_pagename"] != null && string.IsNullOrEmpty(reader["alias_pagename"].ToString()) == false)
            {
                // This is an alias page
                strPageName = reader["alias_pagename"].ToString();
                strFileName = strPageName;
            }

            // if link is known then set it here
            if (string.IsNullOrEmpty(strFileName) == false)
            {
                strFileName2 = strFileName;
            }
            else if (reader["lib_filename2"] != null)
            {
                strFileName2 = EkFunctions.ReadDbString(reader["lib_filename2"]);
            }

            // create Link
            if (string.IsNullOrEmpty(strFileName) == false)
            {
                // Download links are joined to the application path, a name starting with
                // "javascript:" is used as is, and anything else goes through GetQuicklink with
                // the item id, language, content type, host URL, private flag and the production
                // and staging host names.
                if (strFileName.ToLower().Contains("downloadasset.aspx"))
                {
                    strFileName2 = this.combineUri(this.RequestInformation.ApplicationPath, strFileName2);
                }
                else if (strFileName.ToLower().IndexOf("javascript:") == 0)
                {
                    strFileName2 = strFileName;
                }
                else
                {
                    // handle forward propogration menu link, perform quicklink process
                    // ReSharper disable MaximumChainedReferences
                    strFileName2 = GetQuicklink(
                        strFileName2,
                        contentmenu.ItemId,
                        this.RequestInformation.ContentLanguage,
                        (int)contentmenu.ContentType,
                        this.RequestInformation.HostUrl,
                        bIsPrivate,
                        EkFunctions.ReadDbString(reader["productionhost_domain_name"]),
                        EkFunctions.ReadDbString(reader["staginghost_domain_name"]),
                        strPageName);

                    // ReSharper restore MaximumChainedReferences
                }
            }
            else
            {
                // create backward compatible link
                strFileName2 = "Linkit.aspx?ItemID=" + contentmenu.ItemId;
                // Example: item id 42 of an ordinary content type gives
                // "Linkit.aspx?ItemID=42&LinkIdentifier=id", forum types use LinkIdentifier=ekfrm,
                // and the application path is prepended to either.
                if (contentmenu.ContentType == EkEnumeration.CMSContentType.Forum
                    || contentmenu.ContentType == EkEnumeration.CMSContentType.DiscussionForum)
                {
                    strFileName2 += "&LinkIdentifier=ekfrm";
                }
                else
                {
                    strFileName2 += "&LinkIdentifier=id";
                }

                strFileName2 = this.RequestInformation.ApplicationPath + strFileName2;
            }

            // handle template driven menu link, convert link into appropriate for a template driven menu
            if (EkFunctions.ReadDbWholeNumber(reader["mti_link_type"]) == (int)EkEnumeration.MenuItemLinkType.Template)
            {
                // LinkType is set to Template first and reset to Default only after a template URL
                // is built, so a template link type with no template name keeps LinkType as
                // Template and the link built above.
                contentmenu.LinkType = EkEnumeration.MenuItemLinkType.Template;
                if (string.IsNullOrEmpty(EkFunctions.ReadDbString(reader["mti_menu_template"])) == false)
                {
                    strFileName2 = EkFunctions.ReadDbString(reader["mti_menu_template"]);
                    // The id is joined with "&" when the template already has a query string,
                    // otherwise with "?": template "page.aspx?x=1" and item id 42 give
                    // "page.aspx?x=1&id=42" before the site path is prepended; forum types use
                    // ekfrm= instead of id=.
                    if (strFileName2.IndexOf("?") > -1)
                    {
                        strFileName2 += "&";
                    }
                    else
                    {
                        strFileName2 += "?";
                    }

                    if (contentmenu.ContentType == EkEnumeration.CMSContentType.Forum || contentmenu.ContentType == EkEnumeration.CMSContentType.DiscussionForum)
                    {
                        strFileName2 += "ekfrm=";
                    }
                    else
                    {
                        strFileName2 += "id=";
                    }

                    strFileName2 += contentmenu.ItemId;

                    strFileName2 = this.RequestInformation.SitePath + strFileName2;
                    contentmenu.LinkType = EkEnumeration.MenuItemLinkType.Default;
                }
            }

            // Decoding first keeps already-encoded text from being encoded twice. After encoding,
            // "&amp;" is turned back into "&" so query strings stay usable, while other characters
            // stay encoded.
            strFileName2 = EkFunctions.HtmlDecode(strFileName2);
            contentmenu.Href = EkFunctions.HtmlEncode(strFileName2);
            // Example: "a.aspx?x=1&amp;y=2" decodes to "a.aspx?x=1&y=2", encodes back to
            // "a.aspx?x=1&amp;y=2", and the replace leaves "a.aspx?x=1&y=2".
            if (contentmenu.Href.Contains("&amp;"))
            {
                contentmenu.Href = contentmenu.Href.Replace("&amp;", "&");
            }
        }

        /// <summary>
        /// Builds a sub-menu from an item row: Id is the row's mti_id, ItemId comes from
        /// mti_item_id, ParentId is the owning menu, and the image comes from the menu's own
        /// mnu_image columns rather than the item's image columns. The image path gets the same
        /// leading-slash rule as elsewhere.
        /// </summary>
        private SubMenuData GetSubMenuItemFromReader(DbDataReader reader)
        {
            var submenu = new SubMenuData
            {
                Id = EkFunctions.ReadDbLong(reader["mti_id"], 0),
                Text = EkFunctions.ReadDbString(reader["mnu_name"]),
                AncestorId = EkFunctions.ReadDbLong(reader["mti_ancestor_id"], 0),
                Description = EkFunctions.ReadDbString(reader["mti_item_description"]),
                Ordinal = EkFunctions.ReadDbWholeNumber(reader["mti_order_loc"], 0),
                ParentId = EkFunctions.ReadDbLong(reader["mti_mnu_id"], 0),
                ItemId = EkFunctions.ReadDbLong(reader["mti_item_id"]),
                Href = EkFunctions.ReadDbString(reader["mti_item_link"]),
                Target = GetTarget(EkFunctions.ReadDbString(reader["mti_item_target"])),
                ImagePath = EkFunctions.ReadDbString(reader["mnu_image"]),
                ImageOverride = EkFunctions.ReadDbBool(reader["mnu_image_override"], -1, true),
                FolderId = EkFunctions.ReadDbLongNumber(reader["folder_id"], 0),
                Template = EkFunctions.ReadDbString(reader["mti_menu_template"]),
                AssociatedFolders = GetFolderIdList(EkFunctions.ReadDbString(reader["mnu_to_folders"])),
                AssociatedTemplates = GetTemplateList(EkFunctions.ReadDbString(reader["mnu_to_templates"]))
            };

            if (String.IsNullOrEmpty(submenu.ImagePath) == false)
            {
                if (submenu.ImagePath.Substring(0, 1) != "/")
                {
                    submenu.ImagePath = "/" + submenu.ImagePath;
                }
            }

            return submenu;
        }

        /// <summary>
        /// Wraps PopulateMenuProperties for cms_MenuListView rows, as read by GetMenuList.
        /// </summary>
        private MenuData GetMenuDataFromReader(DbDataReader reader)
        {
            var currentObject = new MenuData();
            PopulateMenuProperties(reader, currentObject);
            return currentObject;
        }

        /// <summary>
        /// Builds an item of the class for its mti_item_type and fills the shared columns through
        /// PopulateMenuItemProperties; content and library items then get their links built, while
        /// link and sub-menu items keep the raw mti_item_link as Href. Other types return null.
        /// </summary>
        private IMenuItemData GetMenuItemFromReader(DbDataReader reader)
        {
            var menuItemType = (EkEnumeration.MenuItemType)(EkFunctions.ReadDbWholeNumber(reader["mti_item_type"]));
            switch (menuItemType)
            {
                case EkEnumeration.MenuItemType.Content:
                    var contentMenuItemData = new ContentMenuItemData();
                    PopulateMenuItemProperties(reader, contentMenuItemData);
                    LoadContentMenuItemFromReader(reader, contentMenuItemData);

                    return contentMenuItemData;

                case EkEnumeration.MenuItemType.Library:
                    var libMenuItemData = new LibraryMenuItemData();
                    PopulateMenuItemProperties(reader, libMenuItemData);
                    LoadLibraryMenuItemFromReader(reader, libMenuItemData);

                    return libMenuItemData;

                case EkEnumeration.MenuItemType.Link:
                    var linkMenuItemData = new LinkMenuItemData();
                    PopulateMenuItemProperties(reader, linkMenuItemData);

                    return linkMenuItemData;

                case EkEnumeration.MenuItemType.SubMenu:
                    var subMenuItemData = new SubMenuData();
                    PopulateMenuItemProperties(reader, subMenuItemData);
                    return subMenuItemData;
                default:
                    return null;
            }
        }

        #endregion

        #region Misc Parsing

        /// <summary>
        /// Turns a stored target code into an HTML target name: "1" to _blank, "2" to _self, "3" to
        /// _parent, "4" to _top. Any other value, including null or a name already stored as text,
        /// is returned unchanged.
        /// </summary>
        private static string GetTarget(string target)
        {
            switch (target)
            {
                case "1":
                    target = "_blank";
                    break;
                case "2":
                    target = "_self";
                    break;
                case "3":
                    target = "_parent";
                    break;
                case "4":
                    target = "_top";
                    break;
            }

            return target;
        }

        /// <summary>
        /// Parses a ';'-separated id list, skipping entries that are not numbers: "12;x;7" gives 12
        /// and 7. Null or empty input gives an empty list, not null.
        /// </summary>
        private static List<long> GetFolderIdList(string valuesList)
        {
            var items = new List<long>();

            if (!string.IsNullOrEmpty(valuesList))
            {
                foreach (string value in valuesList.Split(';'))
                {
                    long id = 0;
                    if (long.TryParse(value, out id))
                    {
                        items.Add(id);
                    }
                }
            }

            return items;
        }

        /// <summary>
        /// Splits a ';'-separated template list without trimming or dropping empty entries, so
        /// "a.aspx;" gives "a.aspx" and an empty string. Null or empty input gives an empty list.
        /// </summary>
        private static List<string> GetTemplateList(string valuesList)
        {
            var items = new List<string>();

            if (!string.IsNullOrEmpty(valuesList))
            {
                items = valuesList.Split(';').ToList();
            }

            return items;
        }
        #endregion

        #endregion

    }
}
