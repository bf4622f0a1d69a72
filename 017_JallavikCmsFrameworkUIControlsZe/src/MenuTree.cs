namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
    using Jallavik.Cms.Framework.UI.Tree;
    using System;
    using System.ComponentModel;
    using System.Web.UI;

    /// <summary>
    /// Generic class for displaying a Menu as a tree structure
    /// </summary>
    [
        System.Drawing.ToolboxBitmap( typeof( TextField ), "Resources.Jallavik.bmp" ),
        ToolboxItem( true ),
        ToolboxData( "<{0}:MenuTree runat=\"server\"></{0}:MenuTree>" ),
        ParseChildren( typeof( MenuTreeItem ) )
    ]
    public class MenuTree : TreeBase<MenuTreeNode>
    {
        /// <summary>
        /// Created lazily by MenuManager on first use; it can be replaced through the internal
        /// setter.
        /// </summary>
        private MenuTreeDataSource _menuManager;

        public MenuTree()
        {
            // Paging is turned off on the base members: size 0, first page, depth 0.
            this.DefaultProcessor = new MenuTreeDataProcessor();
          
            this.ShowItems = true;
            // base.PageSize is written explicitly because the class declares its own hidden
            // PageSize, PageNumber and PageDepth, which hide the base members.
            base.PageSize = 0;
            base.PageNumber = 1;
            base.PageDepth = 0;
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not to show menu items
        /// in the tree
        /// </summary>
        public bool ShowItems { get; set; }

        #region Browsable( false ) Properties -------------------------------------------------
        /// <summary>
        /// Gets the Size of the list. This is not supported by the MenuTree. 
        /// There are no paged results for a MenuTree
        /// </summary>
        [
            Browsable( false ),
            EditorBrowsable( EditorBrowsableState.Never )
        ]
        public int PageSize { get; set; }

        /// <summary>
        /// Gets the Number of the page. This is not supported by the MenuTree. 
        /// There are no paged results for a MenuTree
        /// </summary>
        [
            Browsable( false ),
            EditorBrowsable( EditorBrowsableState.Never )
        ]
        public int PageNumber { get; set; }

        /// <summary>
        /// Gets the Number of levels deep this tree goes. This is not supported by 
        /// the MenuTree. There is no pagination for a MenuTree
        /// </summary>
        [
            Browsable( false ),
            EditorBrowsable( EditorBrowsableState.Never )
        ]
        public int PageDepth { get; set; }


        /// <summary>
        /// Gets the Paging Text. This is not supported by 
        /// the MenuTree. There is no pagination for a menutree
        /// </summary>
        [
            Browsable( false ),
            EditorBrowsable( EditorBrowsableState.Never )
        ]
        public string PagingText { get; set; }
        #endregion

        /// <summary>
        /// Get the Path of the Template for this control
        /// </summary>
        protected override string DefaultTemplatePath
        {
            get
            {
                // Only the two built-in template modes map to menu-specific paths; any other value
                // falls back to the base path.
                switch ( DefaultTemplate )
                {
                    case TreeDefaultTemplate.ClientRender:
                        return ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/MenuTree/ClientRender/MenuTreeTemplate.ascx";
                    case TreeDefaultTemplate.ServerRender:
                        return ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/MenuTree/ServerRender/MenuTreeTemplate.ascx";
                }

                return base.DefaultTemplatePath;
            }
        }



        /// <summary>
        /// Override to check parsing of our child controls to ensure that we are 
        /// dealing with a valid type
        /// </summary>
        protected override void AddParsedSubObject( object obj )
        {
            // Only MenuTreeItem children are kept; literal whitespace between tags is ignored and
            // anything else throws while the markup is parsed.
            if ( obj is MenuTreeItem )
            {
                Controls.Add( (Control)obj );
            }
            else if ( !( obj is LiteralControl ) )
            {
                throw new ArgumentException( "Item type must be MenuTreeItem" );
            }
        }

        /// <summary>
        /// Get the data for display in the field
        /// </summary>
        /// <param name="treeCriteria"></param>
        [Browsable( false )]
        [EditorBrowsable( EditorBrowsableState.Never )]
        public override TreeNodeCollection GetData( Jallavik.Cms.Common.TreeCriteria treeCriteria )
        {
            // The admin setting must be copied before GetTree so the data source queries in the
            // same mode as the control.
            this.MenuManager.UseInternalAdmin = this.UseInternalAdmin;
            Cms.Organization.MenuData menuData = this.MenuManager.GetTree( treeCriteria );

            // The visitor walks the menu data and converts it into tree nodes.
            MenuBaseDataVisitor visitor = new MenuBaseDataVisitor();

            // ShowItems has to be set before Accept, because the visitor decides during the walk
            // whether to emit items.
            visitor.ShowItems = this.ShowItems;

            // Base setup of the visitor from the criteria has to happen before the walk too.
            this.InitializeDataVisitor( visitor, treeCriteria );

            menuData.Accept( visitor );

            return visitor.Items;
        }

        internal MenuTreeDataSource MenuManager
        {
            get
            {
                // The data source is created on first access and reused for the life of this
                // control.
                return this._menuManager ?? ( this._menuManager = new MenuTreeDataSource() );
            }

            set
            {
                this._menuManager = value;
            }
        }
    }
}
