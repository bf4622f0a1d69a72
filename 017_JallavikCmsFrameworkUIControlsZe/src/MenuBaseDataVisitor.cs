namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    using MenuData = Jallavik.Cms.Organization.MenuData;
    using MenuItemData = Jallavik.Cms.Organization.MenuItemData;
    using Jallavik.Cms.Framework.UI.Tree;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Services;
    using System.Web;

    /// <summary>
    /// MenuBase Data visitor
    /// </summary>
    public class MenuBaseDataVisitor : CmsDataVisitorBase<MenuTreeNode>, IMenuBaseDataVisitor
    {
        /// <summary>
        /// Determine if the tree item will also create the child nodes
        /// </summary>
        public bool ShowItems { get; set; }

        /// <summary>
        /// Resolved lazily through the ContentManager property, so a caller can assign a
        /// replacement before first use.
        /// </summary>
        IContentManager _contentManager;
        long CurrentContentId;
        ContentData CurrentContentData;
        /// <summary>
        /// default constructor
        /// </summary>
        public MenuBaseDataVisitor()
        {
            // Menu items are built by default; setting this false keeps only menus and submenus.
            ShowItems = true;
            // Reads the current request in the constructor, so the visitor needs a live
            // HttpContext when it is created.
            GetCurrentSelectedMenuItem();
        }

        #region Visit (IMenuBaseDataVisitor)

        /// <summary>
        /// Visit method for MenuBaseData type
        /// </summary>
        /// <param name="menuBaseData"> menu base data </param>
        public void Visit(MenuBaseData menuBaseData)
        {
        }

        /// <summary>
        /// Visit method for MenuData type
        /// </summary>
        /// <param name="menuData"> menu base data </param>
        public void Visit(MenuData menuData)
        {
            IMenuTreeNode node = MakeNode(menuData);
            node.CanHaveChildren = true;
            //Note: additional properties not in ITreeNode
            node.Template = menuData.Template;
            node.FolderId = menuData.FolderId;
            node.AssociatedFolders = menuData.AssociatedFolders;
            node.AssociatedTemplates = menuData.AssociatedTemplates;
            node.ImagePath  =  menuData.ImagePath;
            node.ImageOverride  =  menuData.ImageOverride;
            // The menu opens when the current content lives in one of its associated folders; the
            // id and content checks guard against a page with no id query value.
            if (CurrentContentId > 0 && CurrentContentData != null && menuData.AssociatedFolders.Contains(CurrentContentData.FolderId))
            {
                node.Expanded = true;
            }
            node.Selected = IsSelectedByNavigationURL(node.NavigateUrl);
            node.Target = menuData.Target;


            // The node is added before its children are visited so that parents precede children
            // in the list.
            AddNodeToList(node);
            HandleChildNodes(menuData, node);
        }

        /// <summary>
        /// Visit method for SubMenuData type
        /// </summary>
        /// <param name="subMenuData"> sub menu base data </param>
        public void Visit(SubMenuData subMenuData)
        {
            IMenuTreeNode node = MakeNode(subMenuData);
            node.CanHaveChildren = true;
            node.Template = subMenuData.Template;
            node.FolderId = subMenuData.FolderId;
            node.AssociatedFolders = subMenuData.AssociatedFolders;
            node.AssociatedTemplates = subMenuData.AssociatedTemplates;
            node.ImagePath  =  subMenuData.ImagePath;
            node.ImageOverride  =  subMenuData.ImageOverride;
            node.ItemId = subMenuData.ItemId.ToString();
            node.ParentId = subMenuData.ParentId.ToString();
            // Unlike top-level menus, submenu links are rewritten to be site-relative before the
            // selection check compares them with the raw URL.
            node.NavigateUrl = AddSitePathToNavigationURL(node.NavigateUrl);
            if (CurrentContentId > 0 && CurrentContentData != null && subMenuData.AssociatedFolders.Contains(CurrentContentData.FolderId))
            {
                node.Expanded = true;
            }
            node.Selected = IsSelectedByNavigationURL(node.NavigateUrl);
            node.Target = subMenuData.Target;
            AddNodeToList(node);
            HandleChildNodes(subMenuData, node);
        }

        /// <summary>
        /// Visit method MenuItemData type
        /// </summary>
        /// <param name="menuItemData"> The menu item data (base class) for the visitor pattern </param>
        public void Visit(MenuItemData menuItemData)
        {
            if (!ShowItems)
            {
                return;
            }
            IMenuTreeNode node = MakeNode(menuItemData);
            // The id is made composite from the parent id that MakeNode set, before ParentId is
            // overwritten below, so the same item under two parents keeps distinct node ids.
            MakeIdComposite(node, node.ParentId);
            node.ItemId = menuItemData.ItemId.ToString();
            node.ParentId = menuItemData.ParentId.ToString();
            node.Selected = IsItemSelected(node.ItemId);
            // Expanded follows the same rule as Selected, so the current content item is both
            // highlighted and opened.
            node.Expanded = IsItemSelected(node.ItemId);
            node.Target = menuItemData.Target;
            AddNodeToList(node);
        }

        /// <summary>
        /// Visit the link menu item
        /// </summary>
        /// <param name="linkMenuItemData">
        /// The link menu item data type for the visitor pattern.  
        /// Calls the Menu Item Data as a base path to build out the tree view control
        /// </param>
        public void Visit(LinkMenuItemData linkMenuItemData)
        {
            if (!ShowItems)
            {
                return;
            }
            IMenuTreeNode node = MakeNode(linkMenuItemData);
            MakeIdComposite(node, node.ParentId);
            node.ItemId = linkMenuItemData.ItemId.ToString();
            // The site path must be added before the selection test so both sides of the
            // comparison use the same form.
            node.NavigateUrl = AddSitePathToNavigationURL(node.NavigateUrl);
            node.Selected = IsSelectedByNavigationURL(node.NavigateUrl);
            node.Target = linkMenuItemData.Target;
            AddNodeToList(node);
        }

        /// <summary>
        /// Visitor for the Library Menu Item Data type
        /// </summary>
        /// <param name="libraryMenuItemData"> the library menu item data type </param>
        public void Visit(LibraryMenuItemData libraryMenuItemData)
        {
            if (!ShowItems)
            {
                return;
            }
            IMenuTreeNode node = MakeNode(libraryMenuItemData);
            MakeIdComposite(node, node.ParentId);
            node.ItemId = libraryMenuItemData.ItemId.ToString();
            node.ContentType = libraryMenuItemData.ContentType.ToString();
            node.Target = libraryMenuItemData.Target;
            AddNodeToList(node);
        }

        /// <summary>
        /// Visitor for the Content Menu Item Data type
        /// </summary>
        /// <param name="contentMenuItemData"> the content menu item data type </param>
        public void Visit(ContentMenuItemData contentMenuItemData)
        {
            if (!ShowItems)
            {
                return;
            }
            IMenuTreeNode node = MakeNode(contentMenuItemData);
            MakeIdComposite(node, node.ParentId);
            node.ItemId = contentMenuItemData.ItemId.ToString();
            node.NavigateUrl = contentMenuItemData.Href;
            node.LinkType = contentMenuItemData.LinkType.ToString();
            node.ContentType = contentMenuItemData.ContentType.ToString();
            node.Selected = IsItemSelected(node.ItemId);
            node.Expanded = IsItemSelected(node.ItemId);
            node.Target = contentMenuItemData.Target;
            AddNodeToList(node);
        }

        #endregion

        #region MakeNode/HandleChildNodes

        /// <summary>
        /// Makes a node from the MenuBaseData node
        /// </summary>
        /// <param name="menuBaseData"> menu data type </param>
        /// <returns> <see cref="IMenuTreeNode"/>Menu tree node  </returns>
        public IMenuTreeNode MakeNode(MenuBaseData menuBaseData)
        {
            IMenuTreeNode result = MenuBaseDataAdapter.Convert(new MenuTreeNode(), menuBaseData);
            // Path and RootId depend on the current ParentNode and level set by HandleChildNodes,
            // so nodes must be made while the visitor is positioned at their parent.
            result.Path = GetNodePath(result);
            result.Level = NodeLevel;
            // Rank increases once per node made, giving document order across the whole visit.
            result.Rank = ++this.Rank;
            result.RootId = GetRootId(result);
            result.Visible = true;

            return result;
        }

        /// <summary>
        /// Take IMenuData and set the MenuTreeNode childrenNotLoaded to true.
        /// Makes sure that the parent node does not contain children, and all
        /// children nodes display with a LazyLoad object
        /// </summary>
        /// <param name="menuData"> menu data to add the child node items </param>
        /// <param name="node"> the node object </param>
        protected void HandleChildNodes(MenuData menuData, IMenuTreeNode node)
        {
            if (menuData != null && menuData.Items != null && menuData.Items.Count > 0)
            {
                node.HasChildren = true;
                // ParentNode and Level are shared state for the recursive visit; they are restored
                // at the end so siblings of this node get the right parent and depth.
                ITreeNode originalParentNode = ParentNode;  // save to restore after we handle kids !!
                ParentNode = node;
                ++Level;
                // A PageDepth of 0 means no depth limit; beyond the limit children are loaded only
                // if IncludeNodeChildren says so, otherwise the node is marked for lazy loading
                // with an action string.
                if(PageDepth == 0 || PageDepth >= Level || IncludeNodeChildren(node))
                {
                    foreach (IMenuItemData childMenuItem in menuData.Items)
                    {
                        ((MenuBaseData)(object)childMenuItem).Accept(this);
                    }
                }
                else
                {
                    node.ChildrenNotLoaded = true;
                    TreeUtility.SetNodeActionString(node);
                }
                --Level;
                ParentNode = originalParentNode;
            }
        }

        #endregion
        
        /// <summary>
        /// Checks the Response Query String for an id
        /// </summary>
        private void GetCurrentSelectedMenuItem()
        {
            string idQueryString = "id";
            if (!string.IsNullOrEmpty(HttpContext.Current.Request.QueryString[idQueryString]))
            {
                // A value that is not a number, or is out of range, leaves CurrentContentId at zero.
                long.TryParse(HttpContext.Current.Request.QueryString[idQueryString], out this.CurrentContentId);
                if (CurrentContentId > 0)
                {
                    // Content is looked up only for positive ids; zero or negative leaves
                    // CurrentContentData null, which turns off all id and folder based selection.
                    CurrentContentData = ContentManager.GetItem(CurrentContentId, false);
                }
            }
        }

        /// <summary>
        /// Content API object 
        /// </summary>
        public IContentManager ContentManager
        {
            get
            {
                return _contentManager ?? (_contentManager = ApiServiceFactory.Get<IContentManager>());
            }
            set { this._contentManager = value; }
        }
        
        /// <summary>
        /// Determine if this item should be selected on load by the navigation url
        /// </summary>
        /// <param name="navigationURL"> the navigation url </param>
        /// <returns> true/false </returns>
        private bool IsSelectedByNavigationURL(string navigationURL)
        {            
            // Matching is a case-insensitive substring test, so a short link such as "/a" marks
            // every node whose link it is contained in against the raw URL.
            if (!string.IsNullOrEmpty(navigationURL) && HttpContext.Current.Request.RawUrl.ToLower().Contains(navigationURL.ToLower()))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Add the slash to the start of url.
        /// Check if url does not start with: 
        /// http:
        /// https:
        /// </summary>
        /// <param name="navigationURL"> navigation url used </param>
        /// <returns>  string for the new url path </returns>
        private string AddSitePathToNavigationURL(string navigationURL)
        {
            string path = navigationURL;
            // Leading slashes are removed first so the site path can be joined with one separator.
            path = path.TrimStart(new [] { '/' });
            if ((!path.StartsWith("http:")) && (!path.StartsWith("https:")) && (!path.StartsWith("www.")))
            {
                string sitePath = ServiceFactory.CreateCmsContextService().SitePath;
                
                if (string.IsNullOrEmpty(sitePath))
                {
                    sitePath = "/";
                }
                // Paths under the workarea are mapped back to the site root; the whole site path
                // is lowercased when this applies.
                if (sitePath.ToLower().Contains("workarea"))
                {
                    sitePath = sitePath.ToLower().Replace("/workarea", "/");
                }
                if (sitePath.StartsWith("/"))
                {
                    path = sitePath + "/" + path;
                }
                else
                {
                    path = "/" + sitePath + "/" + path;
                }
                // Passes repeat until no pair of slashes remains, e.g. site path "/" and
                // "page.aspx" give "//page.aspx", then "/page.aspx".
                while (path.Contains("//"))
                {
                    path = path.Replace("//", "/");
                }
            } 
            
            return path;
        }
        
        /// <summary>
        /// Determine if the item is selected by the id
        /// </summary>
        /// <param name="menuItemID"> teh menu item id </param>
        /// <returns> true/false </returns>
        private bool IsItemSelected(string menuItemID)
        {
            // Ids are compared as strings, so a content id of 42 selects an item whose id is "42".
            if (CurrentContentId > 0 && CurrentContentData != null && !string.IsNullOrEmpty(menuItemID)
                && menuItemID.ToString() == CurrentContentId.ToString())
            {
                return true;
            }
            return false;
        }
    }
}
