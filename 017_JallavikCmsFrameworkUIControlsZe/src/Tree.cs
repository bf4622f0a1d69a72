namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo {
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
    using Jallavik.Cms.Framework.UI.Tree;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    [
        System.Drawing.ToolboxBitmap(typeof(TextField), "Resources.Jallavik.bmp"),
        ToolboxData("<{0}:Tree runat=\"server\"></{0}:Tree>"),
        ToolboxItem(true),
        ParseChildren(typeof(TreeItem))
    ]
    public class Tree : TreeBase<TreeNode> {
        /// <summary>
        /// Public class constructor
        /// </summary>
        public Tree() : base() {
        }

        /// <summary>
        /// Passes straight through to the base; the override adds no behaviour.
        /// </summary>
        public override TreeDefaultTemplate DefaultTemplate {
            get {
                return base.DefaultTemplate;
            }
            set {
                base.DefaultTemplate = value;
            }
        }

        /// <summary>
        /// Get the Path of the Template for this control
        /// </summary>
        protected override string DefaultTemplatePath {
            get {
                // Unknown modes fall back to the base template path.
                switch (DefaultTemplate) {
                    case TreeDefaultTemplate.ClientRender:
                        return ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/Tree/ClientRender/TreeTemplate.ascx";
                    case TreeDefaultTemplate.ServerRender:
                        return ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/Tree/ServerRender/TreeTemplate.ascx";
                }

                return base.DefaultTemplatePath;
            }
        }

        /// <summary>
        /// Override to check parsing of our child controls to ensure that we are 
        /// dealing with a valid type
        /// </summary>
        protected override void AddParsedSubObject(object obj) {
            // Only TreeItem children are accepted; literals are dropped and other types throw.
            if (obj is TreeItem) {
                Controls.Add((Control)obj);
            } else if (!(obj is LiteralControl)) {
                throw new System.ArgumentException("Item type must be TreeItem");
            }
        }

        /// <summary>
        /// Sets the SelectionMode on each of the items (recursive)
        /// </summary>
        /// <param name="items">The items to update</param>
        protected override void SetItemsProperties(Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection items) {
            // Applies this tree's SelectionMode to every node at every depth; recursion stops at
            // nodes whose Items is null.
            foreach (ITreeNode node in items) {
                node.SelectionMode = SelectionMode;

                if (node.Items != null) {
                    SetItemsProperties(node.Items);
                }
            }
        }

        /// <summary>
        /// Use the internal admin
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override bool UseInternalAdmin { get; set; }
    }
}
