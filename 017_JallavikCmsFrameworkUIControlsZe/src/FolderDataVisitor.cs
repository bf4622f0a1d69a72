namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    #region Namespaces

    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
    using Jallavik.Cms.Framework.UI.Tree;

    #endregion Namespaces

    /// <summary>
    /// A folder content data visitor.
    /// </summary>
    public class FolderDataVisitor : CmsDataVisitorBase<FolderTreeNode>, IFolderDataVisitor
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="FolderDataVisitor"/> class.
        /// </summary>
        public FolderDataVisitor()
        {
        }

        #endregion Constructors

        #region Members

        /// <summary>
        /// Visits the folder content data.
        /// </summary>
        /// <param name="folderData">The folder data.</param>        
        public void Visit(FolderData folderData)
        {
            // The node is added before its children are visited, so FlatList and Rank follow
            // pre-order.
            var node = this.MakeNode(folderData);

            this.AddNodeToList(node);

            this.HandleChildNodes(folderData, node);
        }

        #endregion

        /// <summary>
        /// Makes a node.
        /// </summary>
        /// <param name="folderData">
        /// The folder data.
        /// </param>
        /// <returns>
        /// A tree node.
        /// </returns>
        protected IFolderTreeNode MakeNode(FolderData folderData)
        {
            var node = FolderDataAdapter.Convert(new FolderTreeNode(), folderData);
            node.Level = this.NodeLevel;

            node.Path = this.GetNodePath(node);

            // Rank counts up across the whole walk, so it gives each node's visit order.
            node.Rank = ++this.Rank;

            node.RootId = this.GetRootId(node);


            var folderDataPageNode = folderData as FolderDataPageNode;

            if (folderDataPageNode != null)
            {
                // A page node marks the "more" entry, and SkipNode leaves its children out.
                node.More = true;
                node.NextPageNumber = folderDataPageNode.NextPageNumber;
            }

            return node;
        }

        /// <summary>
        /// Handles the child nodes.
        /// </summary>
        /// <param name="folderData">
        /// The folder data.
        /// </param>
        /// <param name="node">
        /// The node.
        /// </param>
        protected void HandleChildNodes(FolderData folderData, IFolderTreeNode node)
        {
            // Both the HasChildren flag and a non-empty ChildFolders array are required; otherwise
            // HasChildren stays unset.
            if (folderData != null && folderData.HasChildren && folderData.ChildFolders != null && folderData.ChildFolders.Length > 0)
            {
                node.HasChildren = true;

                // ParentNode and Level are saved here and restored below, so siblings visited
                // later see the correct parent and depth.
                var parentNode = this.ParentNode;

                this.ParentNode = node;

                this.Level++;

                // A PageDepth of 0 means no limit; past the limit, children are left for later
                // loading unless the node's id is in the ajaxed list.
                if (this.PageDepth != 0 && this.PageDepth < this.Level && !this.IncludeNodeChildren(node))
                {
                    node.ChildrenNotLoaded = true;
                    TreeUtility.SetNodeActionString(node);
                }
                else
                {
                    foreach (var childNode in folderData.ChildFolders)
                    {
                        childNode.Accept(this);
                    }
                }

                this.Level--;

                this.ParentNode = parentNode;
            }
        }
    }
}
