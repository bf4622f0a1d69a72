/*
 * Declares a markup tree item around a MenuTreeNode and adds menu values as plain auto-properties.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// An item within the TreeView containing menu information.
    /// </summary>
    [
        EditorBrowsable(EditorBrowsableState.Never),
        ToolboxItem(false),
        ParseChildren(typeof(MenuTreeItem))
    ]
    [Serializable]
    public class MenuTreeItem : DeclarativeTreeItem<MenuTreeItem, MenuTreeNode>, IMenuTreeNode
    {
        #region Constructors

        /// <summary>
        /// The public constructor for the MenuTreeItem.
        /// </summary>
        public MenuTreeItem()
        {
        }

        #endregion Constructors

        #region Public Properties

        /// <summary>
        /// Unlike the inherited properties, these values are kept in this item's own backing fields
        /// and are not written to InnerNode here. The node that data binding adds to the parent's
        /// Items therefore does not receive them from this class.
        /// </summary>
        public string Description { get; set; }

        public bool ImageOverride { get; set; }

        public string ImagePath { get; set; }

        public int Ordinal { get; set; }

        public string Target { get; set; }

        public string ItemId { get; set; }

        public string Template { get; set; }

        /// <summary>
        /// Both lists stay null until set; nothing here creates them.
        /// </summary>
        public List<long> AssociatedFolders { get; set; }

        public List<string> AssociatedTemplates { get; set; }

        public long FolderId { get; set; }

        public string ContentType { get; set; }

        public string LinkType { get; set; }

        #endregion Public Properties
    }
}
