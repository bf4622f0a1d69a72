using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Web.UI;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Declared children are parsed as FolderTreeItem controls rather than properties, so markup
    /// inside the tag must be FolderTreeItem elements; whitespace literals are tolerated.
    /// </summary>
    [
    ToolboxItem(true),
    ToolboxData("<{0}:FolderTree runat=\"server\"></{0}:FolderTree>"),
    ToolboxBitmap(typeof(TextField), "Resources.Jallavik.bmp"),
    ParseChildren(typeof(FolderTreeItem))
    ]
    public class FolderTree : TreeBase<FolderTreeNode>
    {
        private FolderTreeDataSource _folderManager;

        /// <summary>
        /// The default constructor
        /// </summary>
        public FolderTree()
            : base()
        {
            // Defaults here can be overridden by markup attributes, which are applied after
            // construction: folders come back ascending by name unless the page says otherwise.
            DefaultProcessor = new FolderTreeDataProcessor();
            OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
            OrderByField = FolderProperty.Name;
        }

        /// <summary>
        /// Relative path of the web user control template to render
        /// </summary>
        protected override string DefaultTemplatePath
        {
            get
            {
                // Only the two built-in template modes map to a folder-specific template; any
                // other value defers to the base path.
                if (DefaultTemplate == TreeDefaultTemplate.ClientRender)
                {
                    return ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/FolderTree/ClientRender/FolderTreeTemplate.ascx";
                }
                else if (DefaultTemplate == TreeDefaultTemplate.ServerRender)
                {
                    return ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/FolderTree/ServerRender/FolderTreeTemplate.ascx";
                }
                else
                {
                    return base.DefaultTemplatePath;
                }
            }
        }

        /// <summary>
        /// LiteralControl is silently dropped so whitespace and line breaks between child tags do
        /// not fail parsing; anything else that is not a FolderTreeItem throws.
        /// </summary>
        protected override void AddParsedSubObject(object obj)
        {
            if (obj is FolderTreeItem)
            {
                Controls.Add((Control)obj);
            }
            else if (!(obj is LiteralControl))
            {
                throw new ArgumentException("Item type must be FolderTreeItem");
            }
        }

        /// <summary>
        /// Whether or not refreshing posted data by AJAX is supported.
        /// </summary>
        protected override bool RefreshPostedDataSupported
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Gets the data.
        /// </summary>
        /// <param name="treeCriteria">The tree criteria.</param>
        /// <returns></returns>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public override TreeNodeCollection GetData(TreeCriteria treeCriteria)
        {
            // Copied on every call because the data source is cached and the property may change
            // after it was created.
            FolderManager.UseInternalAdmin = this.UseInternalAdmin;
            var data = FolderManager.GetTree(treeCriteria, OrderByDirection, OrderByField);
            var visitor = new FolderDataVisitor();
            // Passing null criteria here is the path for loading children under a given root, as
            // opposed to the full tree.
            InitializeDataVisitor(visitor, treeCriteria);
            data.Accept(visitor);
            return visitor.Items;
        }

        /// <summary>
        /// Fetch data of child node for specified id
        /// </summary>
        /// <param name="rootId">id of root node</param>
        /// <param name="countTable">the specified table for storing count of children for each node</param>
        /// <returns>TreeNodeCollection</returns>
        protected override TreeNodeCollection GetData(string rootId, Dictionary<string, int> countTable)
        {
            FolderManager.UseInternalAdmin = this.UseInternalAdmin;
            var data = FolderManager.GetTree(rootId, countTable, OrderByDirection, OrderByField);
            var visitor = new FolderDataVisitor();
            InitializeDataVisitor(visitor, null);
            data.Accept(visitor);
            return visitor.Items;
        }

        /// <summary>
        /// Get or set the orderby direction
        /// </summary>
        public EkEnumeration.OrderByDirection OrderByDirection { get; set; }
        /// <summary>
        /// Get or set the orderby field
        /// </summary>
        public FolderProperty OrderByField { get; set; }

        /// <summary>
        /// The FolderManager
        /// </summary>
        internal FolderTreeDataSource FolderManager
        {
            get
            {
                // Created lazily on first use; a value assigned through the setter replaces it and
                // is kept for the life of the control.
                return _folderManager ?? (_folderManager = new FolderTreeDataSource());
            }
            set
            {
                _folderManager = value;
            }
        }
    }
}
