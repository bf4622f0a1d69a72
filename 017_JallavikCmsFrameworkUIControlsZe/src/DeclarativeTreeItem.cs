using System;
using System.Collections;
using System.ComponentModel;
using System.Linq;
using System.Web.UI;

using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// An item within a treecontrol of generic type T.
    /// </summary>
    [
        EditorBrowsable(EditorBrowsableState.Never),
        ToolboxItem(false)
    ]
    [Serializable]
    public class DeclarativeTreeItem<TWrapper, TNode> : Control, ITreeNode where TWrapper : DeclarativeTreeItem<TWrapper, TNode> where TNode : TreeNode, new()
    {
        #region Public Properties

        /// <summary>
        /// Every tree property of this control reads from and writes to this node. The node, not
        /// the control, is what gets added to the tree's Items.
        /// </summary>
        public ITreeNode InnerNode { get; set; }

        public TreeNodeCollection Items
        {
            get { return this.InnerNode.Items; }
            set { this.InnerNode.Items = value; }
        }

        public string Id
        {
            get { return this.InnerNode.Id; }
            set { this.InnerNode.Id = value; }
        }

        public string ParentId
        {
            get { return this.InnerNode.ParentId; }
            set { this.InnerNode.ParentId = value; }
        }

        public string RootId
        {
            get { return this.InnerNode.RootId; }
            set { this.InnerNode.RootId = value; }
        }

        public string Path
        {
            get { return this.InnerNode.Path; }
            set { this.InnerNode.Path = value; }
        }

        public int Level
        {
            get { return this.InnerNode.Level; }
            set { this.InnerNode.Level = value; }
        }

        public long Rank
        {
            get { return this.InnerNode.Rank; }
            set { this.InnerNode.Rank = value; }
        }

        public bool CanHaveChildren
        {
            get { return this.InnerNode.CanHaveChildren; }
            set { this.InnerNode.CanHaveChildren = value; }
        }

        public string Text
        {
            get { return this.InnerNode.Text; }
            set { this.InnerNode.Text = value; }
        }

        public string Type
        {
            get { return this.InnerNode.Type; }
            set { this.InnerNode.Type = value; }
        }

        public string SubType
        {
            get { return this.InnerNode.SubType; }
            set { this.InnerNode.SubType = value; }
        }

        public string Action
        {
            get { return this.InnerNode.Action; }
            set { this.InnerNode.Action = value; }
        }

        public bool Enabled
        {
            get { return this.InnerNode.Enabled; }
            set { this.InnerNode.Enabled = value; }
        }

        public bool Selected
        {
            get { return this.InnerNode.Selected; }
            set { this.InnerNode.Selected = value; }
        }

        public bool More
        {
            get { return this.InnerNode.More; }
            set { this.InnerNode.More = value; }
        }

        public int NextPageNumber
        {
            get { return this.InnerNode.NextPageNumber; }
            set { this.InnerNode.NextPageNumber = value; }
        }

        public bool HasChildren
        {
            get { return this.InnerNode.HasChildren; }
            set { this.InnerNode.HasChildren = value; }
        }

        public bool Expanded
        {
            get { return this.InnerNode.Expanded; }
            set { this.InnerNode.Expanded = value; }
        }

        public bool ChildrenNotLoaded
        {
            get { return this.InnerNode.ChildrenNotLoaded; }
            set { this.InnerNode.ChildrenNotLoaded = value; }
        }

        public string CommandName
        {
            get { return this.InnerNode.CommandName; }
            set { this.InnerNode.CommandName = value; }
        }

        public string CommandArgument
        {
            get { return this.InnerNode.CommandArgument; }
            set { this.InnerNode.CommandArgument = value; }
        }

        public TreeSelectionMode SelectionMode
        {
            get { return this.InnerNode.SelectionMode; }
            set { this.InnerNode.SelectionMode = value; }
        }

        public string SelectionModeString
        {
            get { return this.InnerNode.SelectionModeString; }
        }

        /// <summary>
        /// Linked node do we just open a page 
        /// </summary>
        public string NavigateUrl
        {
            get { return this.InnerNode.NavigateUrl; }
            set { this.InnerNode.NavigateUrl = value; }
        }

        public string OnClientClick
        {
            get { return this.InnerNode.OnClientClick; }
            set { this.InnerNode.OnClientClick = value; }
        }

        public bool ClickCausesPostback
        {
            get { return this.InnerNode.ClickCausesPostback; }
            set { this.InnerNode.ClickCausesPostback = value; }
        }

        /// <summary>
        /// Allows you to add anything extra you might want to add that may not be anticipated at design.
        /// Inside the node to be passed back via javascript
        /// </summary>
        public Hashtable Custom
        {
            get { return this.InnerNode.Custom; }
            set { this.InnerNode.Custom = value; }
        }

        /// <summary>
        /// Not sure is is worth the overhead but this is to handle situations where 
        /// you only need a key in a Dictionary
        /// Inside the node to be passed back via javascript
        /// 
        /// </summary>
        public string CustomKey
        {
            set
            {
                if (this.Custom == null)
                {
                    this.Custom = new Hashtable();
                }
                // Hashtable.Add throws if the same key is set twice on one item. The key is also
                // stored as its own value.
                this.Custom.Add(value, value);
            }
        }

        #endregion Public Properties

        #region Constructors

        /// <summary>
        /// The public constructor for the DeclarativeTreeItem.
        /// </summary>
        public DeclarativeTreeItem()
        {
            this.InnerNode = new TNode();
            this.InnerNode.Visible = true;
        }

        /// <summary>
        /// Constructor for all TreeNodes
        /// </summary>
        /// <param name="source">Node whose values are copied into this item.</param>
        public DeclarativeTreeItem(ITreeNode source)
        {
            this.InnerNode = new TNode();
            this.InnerNode.Visible = true;
            if (source != null)
            {
                this.Clone(this, source);
            }
        }

        #endregion Constructors

        #region Public Methods

        /// <summary>
        /// With no target, this returns a new TreeNode copied from the source. With a target, it
        /// copies into that target and returns it. The source defaults to this item.
        /// </summary>
        public virtual ITreeNode Clone(ITreeNode target = null, ITreeNode source = null)
        {
            source = source ?? this;
            if (target == null)
            {
                return new TreeNode(source);
            }
            new TreeNode().Clone(target, source);
            return target;
        }

        #endregion Public Methods

        /// <summary>
        /// Recursively builds the Node hierarchy.
        /// Note - The Node hierarchy is defined in the markup.
        /// </summary>
        /// <param name="obj">Item to be added.</param>
        protected override void AddParsedSubObject(object obj)
        {
            // Only nested items of the same kind and whitespace literals are allowed in markup;
            // any other child control throws.
            if (obj is DeclarativeTreeItem<TWrapper, TNode>)
            {
                // Item controls are added to the Node Controls collection.
                this.Controls.Add((Control)obj);
            }
            else if (!(obj is LiteralControl))
            {
                // Anything other than an Item is unrecognized.
                throw new ArgumentException("Item type must be DeclarativeTreeItem");
            }
        }

        /// <summary>
        /// Called just before the item is rendered.
        /// </summary>
        /// <param name="e">Pass-through of the event args.</param>
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            // Items that were never data-bound explicitly bind themselves here, so they still join
            // their parent's Items. The flag stops the binding from running twice.
            if (!this._hasDataBound)
            {
                this._hasDataBound = true;
                this.DataBind();
            }
        }

        /// <summary>
        /// The main focus of the DataBind method.
        /// Each Node is added to the collection of Items in its parent.
        /// </summary>
        /// <param name="e">Pass-through of the event args.</param>
        protected override void OnDataBinding(EventArgs e)
        {
            base.OnDataBinding(e);
            this._hasDataBound = true;

            // Hidden items are never added to the tree.
            if (this.Visible)
            {
                if (this.Parent is ITreeControl)
                {
                    // An item is added to a tree control only while that control is data binding;
                    // otherwise its node stays out of the control's Items.
                    if ((this.Parent as ITreeControl).IsDataBinding)
                    {
                        // The parent is a control.
                        // Add the item to its collection of Items.
                        (this.Parent as ITreeControl).Items.Add(this.InnerNode);
                    }
                }
                else if (this.Parent is TWrapper)
                {
                    // The parent is an Item within the collection.
                    // Add the item to the parent Item's collection of Items.
                    var parent = (this.Parent as TWrapper).InnerNode;
                    // A parent item's collection may not exist yet, so it is created on first use.
                    if (parent.Items == null)
                    {
                        parent.Items = new TreeNodeCollection();
                    }

                    // This check stops a second bind, such as an explicit DataBind after the one
                    // in OnPreRender, from adding the same node twice.
                    if (!parent.Items.Contains(this.InnerNode))
                    {
                        // Each item is only allowed to be added once.
                        parent.Items.Add(this.InnerNode);
                    }
                }
            }
        }

        /// <summary>
        /// Renders the Node control.
        /// </summary>
        /// <param name="writer">Control writer.</param>
        protected override void Render(HtmlTextWriter writer) { }
        private bool _hasDataBound;
        private TreeNodeCollection _children;
    }
}
