namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using System.ComponentModel;
    using System.Web.UI;

    /// <summary>
    /// A tree item to be used in the ASCX.  This object is placed as a child within an ASCX TREE element.
    /// </summary>
    [ToolboxItem(false)]
    [ParseChildren(typeof(TreeItem))]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Serializable]
    public class TreeItem : DeclarativeTreeItem<TreeItem, TreeNode>
    {
        /// <summary>
        /// Initializes a new instance of the TreeItem class.
        /// </summary>
        public TreeItem()
        { }
    }
}
