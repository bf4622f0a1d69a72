/*
 * Lets a ContextMenuTreeNode be declared as a nested item in page markup and adds one string that
 * reads and writes straight through to that inner node. The value therefore travels with the node
 * that the base class adds to its parent's Items during data binding.
 */
using System;
using System.ComponentModel;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// An item within the TreeView containing ContextMenu controller information.
    /// </summary>
    [
        EditorBrowsable(EditorBrowsableState.Never),
        ToolboxItem(false),
        ParseChildren(typeof(ContextMenuTreeItem))
    ]
    [Serializable]
    public class ContextMenuTreeItem : DeclarativeTreeItem<ContextMenuTreeItem, ContextMenuTreeNode>, IContextMenuTreeNode
    {
        #region Constructors

        /// <summary>
        /// The public constructor for the ContextMenuTreeItem.
        /// </summary>
        public ContextMenuTreeItem()
        {
        }

        #endregion Constructors

        #region Public Properties

        /// <summary>
        /// Relies on InnerNode being a ContextMenuTreeNode. If InnerNode has been replaced with
        /// another node type, the cast yields null and either accessor throws.
        /// </summary>
        public string SomeContextMenuValue
        {
            get
            {
                var node = this.InnerNode as ContextMenuTreeNode;
                return node.SomeContextMenuValue;
            }
            set
            {
                var node = this.InnerNode as ContextMenuTreeNode;
                node.SomeContextMenuValue = value;
            }
        }

        #endregion Public Properties
    }
}
