using Jallavik.Cms.Framework.UI.Controls.ZenteTo;
using Jallavik.Cms.Framework.UI.Tree;
using System;
using System.Collections;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Node data carried by the tree controls; serialized through the DataMember properties, and
    /// declared in markup because ParseChildren maps child elements to properties.
    /// </summary>
    [Serializable]
    [ToolboxItem(false)]
    [ParseChildren(ChildrenAsProperties = true)]
    [DataContract]
    public class TreeNode : ITreeNode
    {
        /// <summary>
        /// Creates a new instance of <see cref="TreeNode" />.
        /// </summary>
        public TreeNode()
        {
            // Visible is the only default that differs from the type default, so a new node shows
            // unless hidden on purpose.
            Visible = true;
        }

        /// <summary>
        /// Creates a new instance of <see cref="TreeNode" />, and copies all values from <paramref name="source" /> into the new instance.
        /// </summary>
        /// <param name="source">
        /// Node to copy values from. If <paramref name="source" /> is <c>null</c>, the new instance is just the default.
        /// </param>
        public TreeNode(ITreeNode source)
            : this()
        {
            if (null == source)
            {
                return;
            }

            // Copies into this instance, so Items and Custom end up shared with the source, not
            // duplicated.
            Clone(this, source);
        }

        private TreeNodeCollection _children;

        #region ITreeNode

        [DataMember]
		public string Id { get; set; }

		[DataMember]
		public string ParentId { get; set; }

		[DataMember]
		public string RootId { get; set; }

		[DataMember]
		public string Path { get; set; }

		[DataMember]
		public int Level { get; set; }

		[DataMember]
		public long Rank { get; set; }

		[DataMember]
		public bool CanHaveChildren { get; set; }

		[DataMember]
		public string Text { get; set; }

		[DataMember]
		public string Type { get; set; }

		[DataMember]
		public string SubType { get; set; }

		[DataMember]
		public string Action { get; set; }

		[DataMember]
		public bool Enabled { get; set; }

		[DataMember]
		public bool Visible { get; set; }

		[DataMember]
		public bool Selected { get; set; }

		[DataMember]
		public bool More { get; set; }

		[DataMember]
		public int NextPageNumber { get; set; }

        private bool _hasChildren;

		[DataMember]
        public bool HasChildren
        {
            get { return this._hasChildren; }
            set { this._hasChildren = value; }
        }

		[DataMember]
		public bool Expanded { get; set; }

        private bool _childrenNotLoaded;

		[DataMember]
        public bool ChildrenNotLoaded
        {
            get { return this._childrenNotLoaded; }
            set { this._childrenNotLoaded = value; }
        }

		[DataMember]
		public string CommandName { get; set; }

		[DataMember]
		public string CommandArgument { get; set; }

		[DataMember]
		public TreeSelectionMode SelectionMode { get; set; }

        [DataMember]
        public string SelectionModeString
        {
            get
            {
                // Exposes the enum name as text for serializers; the empty private setter exists
                // only so DataContract serialization accepts a read-write member.
                return "" + SelectionMode;
            }

            private set
            {
                
            }
        }

		[DataMember]
		public string NavigateUrl { get; set; }

		[DataMember]
		public string OnClientClick { get; set; }

		[DataMember]
		public bool ClickCausesPostback { get; set; }

		[DataMember]
		public Hashtable Custom { get; set; }

		/// <summary>
        /// Convenient for externally adding single "key" values to <see cref="Custom" />. <see cref="Custom" /> is created
        /// when it is <c>null</c>.
        /// </summary>
        [DataMember]
        public virtual string CustomKey
        {
            private get
            {
                // Write-only in practice: reading always yields null, so a round trip never
                // carries the keys back through this member.
                return null;
			}

            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    return;
                }

                if (null == Custom)
                {
                    Custom = new Hashtable();
                }

                // Hashtable.Add throws on a duplicate key, so setting the same key twice on one
                // node fails.
                Custom.Add(value, value);
            }
        }

        [DataMember]
        public bool TopLevel { get; set; }

         /// <summary>
        /// Convenient access to Children, used by various serializations.
        /// </summary>
        [DataMember]
        public TreeNodeCollection Items
        {
            // Created lazily so Items is never null, even after deserialization leaves the field
            // empty.
            get { return _children ?? (_children = new TreeNodeCollection()); }
            set { _children = value; }
        }

        #endregion ITreeNode

        #region Methods

        /// <summary>
        /// Copies all the values of <paramref name="source" /> into <paramref name="target" />.
        /// </summary>
        /// <param name="target">Node to copy values into. If <c>null</c> a new <see cref="TreeNode" /> is created.</param>
        /// <param name="source">Node to copy values from. If <c>null</c> <see cref="TreeNode" /> is <c>this</c>.</param>
        /// <remarks>
        /// This is called by <see cref="Clone()" /> but it is intended to be called by a derived class when it overrides the <see cref="Clone()" /> method.
        /// </remarks>
        public virtual ITreeNode Clone(ITreeNode target = null, ITreeNode source = null)
        {
            // With both arguments null this returns a new TreeNode copied from this instance.
            target = target ?? new TreeNode();
            source = source ?? this;

            target.Id = source.Id;
            target.ParentId = source.ParentId;
            target.RootId = source.RootId;
            target.Path = source.Path;
            target.Level = source.Level;
            target.Rank = source.Rank;
            target.CanHaveChildren = source.CanHaveChildren;
            target.Text = source.Text;
            target.Type = source.Type;
            target.SubType = source.SubType;
            target.Action = source.Action;
            target.Enabled = source.Enabled;
            target.Visible = source.Visible;
            target.Selected = source.Selected;
            target.More = source.More;
            target.NextPageNumber = source.NextPageNumber;
            target.HasChildren = source.HasChildren;
            target.Expanded = source.Expanded;
            target.ChildrenNotLoaded = source.ChildrenNotLoaded;
            target.CommandName = source.CommandName;
            target.CommandArgument = source.CommandArgument;
            target.SelectionMode = source.SelectionMode;
            target.NavigateUrl = source.NavigateUrl;
            target.OnClientClick = source.OnClientClick;
            target.ClickCausesPostback = source.ClickCausesPostback;
            // Reference copies: target and source share the same Custom table and the same
            // children collection afterwards.
            target.Custom = source.Custom;
            target.Items = source.Items;

            // Called last so an override can rely on the base values already being on the target.
            return CloneTypeSpecificValues(target, source);
        }

        /// <summary>
        /// Inheritors are expected to override this method and copy values from <paramref name="source" /> into <paramref name="target" />, which of course
        /// are specific to the inherited type, which is why only their base functionality is being cloned by default.
        /// </summary>
        protected virtual ITreeNode CloneTypeSpecificValues(ITreeNode target, ITreeNode source)
        {
            return target;
        }

        #endregion Methods
	}
}
