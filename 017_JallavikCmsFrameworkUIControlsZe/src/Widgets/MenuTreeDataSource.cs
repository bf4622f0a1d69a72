namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    using MenuData = Jallavik.Cms.Organization.MenuData;

    /// <summary>
    /// A Menu implementation of ITreeDataSOurce
    /// </summary>
    internal class MenuTreeDataSource : TreeDataSource
    {
        // the Menu manager
        private IMenuManager _menuManager;

        /// <summary>
        /// Default constructor
        /// </summary>
        internal MenuTreeDataSource() { }

        #region Properties

        /// <summary>
        /// Gets the current menu manager object.
        /// </summary>
        private IMenuManager MenuManager
        {
            get
            {
                return this._menuManager ?? (this._menuManager = ApiServiceFactory.Get<IMenuManager>(RequestInformation));
            }
        }
        #endregion

        /// <summary>
        /// Get the tree item for a Menu Criteria.
        /// </summary>
        /// <param name="criteria">The tree criteria object defining the data to fetch.</param>
        /// <returns>The menu tree, or null when nothing was found.</returns>
        internal MenuData GetTree(TreeCriteria criteria)
        {
            // The criteria id is narrowed to int; an id 0 means build a synthetic root over all
            // menus in the content language.
            int id = (int)criteria.Id;

            return this.RunWithInternalAdmin(() => this.GetTreeHelper(id));
        }

        /// <summary>
        /// Gets the menu tree for an id, or a synthetic root over all menus for id 0.
        /// </summary>
        private MenuData GetTreeHelper(int id)
        {
            MenuData result = null;
            if (id == 0)
            {
                MenuCriteria menuCriteria = new MenuCriteria();
                menuCriteria.AddFilter(MenuProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);

                List<MenuData> menuList = this.MenuManager.GetMenuList(menuCriteria);
                if (menuList != null && menuList.Count > 0)
                {
                    // The synthetic root is created only when at least one menu exists; otherwise
                    // the result stays null.
                    result = new MenuData { Text = "Root", Id = 0 };
                    foreach (MenuData item in menuList)
                    {
                        MenuData menu = this.MenuManager.GetTree(item.Id);
                        // Only top-level menus of Submenu type are copied under the root; they are
                        // re-parented to 0 to hang under the synthetic node.
                        if (menu != null && menu.Type == EkEnumeration.MenuItemType.SubMenu)
                        {
                            var sub = new SubMenuData
                                {
                                    Description = menu.Description,
                                    FolderId = menu.FolderId,
                                    Href = menu.Href,
                                    Id = menu.Id,
                                    ImageOverride = menu.ImageOverride,
                                    ImagePath = menu.ImagePath,
                                    Items = menu.Items,
                                    ParentId = 0,
                                    Target = menu.Target,
                                    Template = menu.Template,
                                    Text = menu.Text
                                };

                            result.Items.Add(sub);
                        }
                    }
                }
            }
            else
            {
                result = this.MenuManager.GetTree(id);
            }

            return result;
        }
    }
}
