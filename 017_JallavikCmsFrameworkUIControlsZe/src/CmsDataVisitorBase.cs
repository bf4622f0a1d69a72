namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    #region Namespaces

    using System.Collections.Generic;

    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
    using Jallavik.Cms.Framework.UI.Tree;

    #endregion Namespaces

    /// <summary>
    /// Base class for all EkComponentData visitors
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class CmsDataVisitorBase<T> where T : class, ITreeNode, new()
    {
        #region Fields

        /// <summary>
        /// These collections are created lazily and reused, so one visitor instance gathers a
        /// single tree; reusing it adds to the earlier results.
        /// </summary>
        private TreeNodeCollection _items;

        private List<T> _flatList;

        private Dictionary<string, T> _lookupTable;

        private Dictionary<string, T> _pathLookupTable;

        private List<string> _ajaxedContainerIdTable;

        private string _startId;

        private TreePager _pager;

        /// <summary>
        /// Page numbers are 1-based; the setter clamps anything below 1 to 1.
        /// </summary>
        private int _pageNumber = 1;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="CmsDataVisitorBase"/> class.
        /// </summary>
        public CmsDataVisitorBase()
        {
        }

        #endregion Constructors

        #region Properties

        private TreePager TreePager
        {
            get
            {
                // The pager copies IncludeRoot, PageSize, PageNumber and StartId on first use;
                // changing them after the visit has begun has no effect on paging.
                return this._pager ?? (this._pager = new TreePager(this.IncludeRoot, this.PageSize, this.PageNumber, this.StartId));
            }
        }

        /// <summary>
        /// Gets or sets the RootId.
        /// If not set the ansciter is the root.
        /// </summary>
        /// <value>The id of the root node. </value>
        public string RootId { get; set; }

        /// <summary>
        /// Gets or sets the StartId.
        /// If not set the ansciter is used.
        /// </summary>
        /// <value>The id of the start node.</value>
        public string StartId
        {
            get
            {
                // Falls back to RootId, which GetRootId fills from the first visited node.
                return this._startId ?? this.RootId;
            }

            set
            {
                this._startId = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the include the root node.
        /// If it is not the start it is a sibling.
        /// </summary>
        /// <value><c>true</c> if [include root]; otherwise, <c>false</c>.</value>
        public bool IncludeRoot { get; set; }

        /// <summary>
        /// Gets or sets the selection mode.
        /// </summary>
        /// <value>The selection mode.</value>
        public TreeSelectionMode SelectionMode { get; set; }

        /// <summary>
        /// Gets or sets the PagingText.
        /// This should be rendered when a user selects the more link.
        /// </summary>
        /// <value>The PagingText.</value>
        public string PagingText { get; set; }

        /// <summary>
        /// Gets or sets the level off set.
        /// </summary>
        /// <value> The level off set.</value>
        public int LevelOffSet { get; set; }

        /// <summary>
        /// Gets or sets the Path.
        /// </summary>
        /// <value>The path.</value>
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets the rank.
        /// </summary>
        /// <value>The rank.</value>
        public long Rank { get; set; }

        /// <summary>
        /// Gets or sets the depth of the page for children.
        /// Children are intilized depending upoon the ppage levle.
        /// </summary>
        /// <value>The depth of the page.</value>
        public int PageDepth { get; set; }

        /// <summary>
        /// Gets or sets the size of the page.
        /// The size of children on one level.
        /// This is a soft limit. If the node is selected then its siblings are also shown.
        /// </summary>
        /// <value>The size of the page.</value>
        public int PageSize { get; set; }

        /// <summary>
        /// Gets or sets the page number.
        /// </summary>
        /// <value>The page number.</value>
        public int PageNumber
        {
            get
            {
                return this._pageNumber;
            }

            set
            {
                // Example: 0 or -3 are stored as 1.
                this._pageNumber = value < 1 ? 1 : value;
            }
        }

        /// <summary>
        /// Gets the ecData items.
        /// </summary>
        /// <value>The ec data items.</value>
        public TreeNodeCollection Items
        {
            get { return this._items ?? (this._items = new TreeNodeCollection()); }
        }

        /// <summary>
        /// Gets a flat version of the Items
        /// </summary>
        /// <value>A list of type T</value>
        public List<T> FlatList
        {
            get { return this._flatList ?? (this._flatList = new List<T>()); }
        }

        /// <summary>
        /// Gets the lookup table.
        /// </summary>
        /// <value>The lookup table.</value>
        public Dictionary<string, T> LookupTable
        {
            get { return this._lookupTable ?? (this._lookupTable = new Dictionary<string, T>()); }
        }

        /// <summary>
        /// Gets the path lookup table.
        /// </summary>
        /// <value>The path lookup table.</value>
        public Dictionary<string, T> PathLookupTable
        {
            get { return this._pathLookupTable ?? (this._pathLookupTable = new Dictionary<string, T>()); }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Gets and/or sets the root id.
        /// </summary>
        /// <param name="node">The node being visited. </param>
        /// <returns>The root Id.</returns>
        protected string GetRootId(ITreeNode node)
        {
            // The first node visited fixes RootId for the rest of the walk unless it was already
            // set.
            return this.RootId ?? (this.RootId = node.Id);
        }

        /// <summary>
        /// Gets or sets the parent node.
        /// </summary>
        /// <value>The parent node.</value>
        protected ITreeNode ParentNode { get; set; }

        /// <summary>
        /// Gets or sets the current level of the tree.
        /// </summary>
        /// <value>The level.</value>
        protected int Level { get; set; }

        /// <summary>
        /// Gets the actual current level considering any offsets.
        /// </summary>
        /// <value>The node level.</value>
        protected int NodeLevel
        {
            get
            {
                // Example: Level 2 with LevelOffSet 3 gives 5, so a subtree can be numbered as if
                // it sat deeper in a larger tree.
                return this.Level + this.LevelOffSet;
            }
        }

        /// <summary>
        /// Gets the node path.
        /// </summary>
        /// <param name="node">The node</param>
        /// <returns>The path.</returns>
        protected string GetNodePath(ITreeNode node)
        {
            string path = string.Empty;

            if (this.ParentNode != null && !string.IsNullOrEmpty(this.ParentNode.Path))
            {
                path = this.ParentNode.Path;
            }
            else if (!string.IsNullOrEmpty(this.Path))
            {
                path = this.Path;
            }

            // Segments are joined with "^". Example: parent path "12^40" and node id "57" give
            // "12^40^57"; with no parent path and no Path, the path is just "57".
            path += !string.IsNullOrEmpty(path) ? @"^" : string.Empty;
            return path + node.Id;
        }

        /// <summary>
        /// Adds the node to list.
        /// </summary>
        /// <param name="node">The node.</param>
        protected void AddNodeToList(ITreeNode node)
        {
            // Nodes above StartLevel, and children of a "more" paging node, are left out of every
            // collection.
            if (this.TreePager.SkipNode(node, this.ParentNode, this.Level))
            {
                return;
            }

            // The node is cast to T with as, so a node of another type is added as null.
            this.FlatList.Add(node as T);

            // Nodes at the start level, or with no parent, become top-level Items; deeper ones are
            // nested under their parent.
            if (this.Level > this.TreePager.StartLevel && this.ParentNode != null)
            {
                this.ParentNode.Items.Add(node);
            }
            else
            {
                this.Items.Add(node);
            }

            this.SetNodeAction(node);

            this.SetNodeType(node);

            // On a duplicate id or path, the first node is kept and later ones are only left out
            // of the lookups.
            if (!this.LookupTable.ContainsKey(node.Id))
            {
                this.LookupTable.Add(node.Id, node as T);
            }

            if (!this.PathLookupTable.ContainsKey(node.Path))
            {
                this.PathLookupTable.Add(node.Path, node as T);
            }
        }

        /// <summary>
        /// Includes the node container.
        /// </summary>
        /// <param name="node">
        /// The node.
        /// </param>
        /// <returns>
        /// <c>true</c> if [include node children]; otherwise, <c>false</c>.
        /// </returns>
        protected bool IncludeNodeChildren(ITreeNode node)
        {
            // A null or empty list, a null node or an empty id all mean the children are not
            // loaded eagerly.
            if (this._ajaxedContainerIdTable == null || this._ajaxedContainerIdTable.Count == 0 || node == null || string.IsNullOrEmpty(node.Id))
            {
                return false;
            }

            return this._ajaxedContainerIdTable.Contains(node.Id);
        }

        /// <summary>
        /// Sets the node action string.
        /// </summary>
        /// <param name="node">
        /// The node.
        /// </param>
        protected virtual void SetNodeAction(ITreeNode node)
        {
            // Start-level nodes point their action at the next page (PageNumber + 1); deeper
            // levels always start at page 2.
            var startLevel = this.Level == this.TreePager.StartLevel ? this.PageNumber + 1 : 2;

            TreeUtility.SetNodeAction(node, this.SelectionMode, this.PagingText, startLevel);
        }

        /// <summary>
        /// Sets the type of the node.
        /// </summary>
        /// <param name="node">The node.</param>        
        protected virtual void SetNodeType(ITreeNode node)
        {
            // A type already set is kept; otherwise it is derived from HasChildren, which
            // HandleChildNodes sets only after this runs.
            node.Type = node.Type ?? (node.HasChildren ? @"folder" : @"item");
        }

        /// <summary>
        /// Makes the id composite.
        /// </summary>
        /// <param name="node">The node.</param>        
        /// <param name="itemId">The item id.</param>
        protected void MakeIdComposite(ITreeNode node, string itemId)
        {
            // Example: id "40" with item "7" becomes "40|7".
            node.Id = node.Id + @"|" + itemId;
        }

        #endregion
    }
}
