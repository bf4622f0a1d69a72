namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Runtime.Serialization;
    using System.Web.UI;

    /// <summary>
    /// Menu tree node object.
    /// </summary>
    [ToolboxItem(false)]
    [ParseChildren(ChildrenAsProperties = true)]
    [DataContract]
    [Serializable]
    public class MenuTreeNode : TreeNode,
                                    Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode
    {
        /// <summary>
        /// Initializes a new instance of the MenuTreeNode class.
        /// </summary>
        public MenuTreeNode()
            : base()
        { }

        /// <summary>
        /// Initializes a new instance of the MenuTreeNode class.
        /// </summary>
        /// <param name="source">The <see cref="Jallavik.Cms.Framework.UI.Tree.ITreeNode"/> which is used to populate the object.</param>
        public MenuTreeNode(Jallavik.Cms.Framework.UI.Tree.ITreeNode source)
            : base(source)
        { }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.Description</summary>
        [DataMember]
        public string Description { get; set; }
        
        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.ImageOverride</summary>
        [DataMember]
        public bool ImageOverride { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.ImagePath</summary>
        [DataMember]
        public string ImagePath { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.Ordinal</summary>
        [DataMember]
        public int Ordinal { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.Target</summary>
        [DataMember]
        public string Target { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.ItemId</summary>
        [DataMember]
        public string ItemId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.Template</summary>
        [DataMember]
        public string Template { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.AssociatedFolders</summary>
        [DataMember]
        public List<long> AssociatedFolders { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.AssociatedTemplates</summary>
        [DataMember]
        public List<string> AssociatedTemplates { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.FolderId</summary>
        [DataMember]
        public long FolderId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.ContentType</summary>
        [DataMember]
        public string ContentType { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode"/>.LinkType</summary>
        [DataMember]
        public string LinkType { get; set; }

        /// <summary>Creates a deep copy of this object.</summary>
        /// <param name="target">If provided, the target will be the subject for population (using <paramref name="source"/> or <see langword="this"/> as the template).</param>
        /// <param name="source">If provided, source will be used as the template for population.</param>
        /// <returns>A deep copy of the object.</returns>
        public override Jallavik.Cms.Framework.UI.Tree.ITreeNode Clone(Jallavik.Cms.Framework.UI.Tree.ITreeNode target = null,
                                                                      Jallavik.Cms.Framework.UI.Tree.ITreeNode source = null)
        {
            // Without a target, the result is always a MenuTreeNode. A supplied target of another
            // type gets no menu fields.
            target = target ?? new MenuTreeNode();
            // Clone() with no arguments copies this node. Passing only a source copies that source
            // into a new MenuTreeNode.
            source = source ?? this;
            // base.Clone receives non-null arguments and performs the copy, including the call
            // into the type-specific step.
            return base.Clone(target: target, source: source);
        }

        /// <summary>Menu tree node object </summary>
        /// <param name="target">If provided, the target will be the subject for population (using <paramref name="source"/> as the template).</param>
        /// <param name="source">If provided, source will be used as the template for population.</param>
        /// <returns>A deep copy of the object.</returns>
        protected override Jallavik.Cms.Framework.UI.Tree.ITreeNode CloneTypeSpecificValues(Jallavik.Cms.Framework.UI.Tree.ITreeNode target,
                                                                                           Jallavik.Cms.Framework.UI.Tree.ITreeNode source)
        {
            /// Use the cast even though this target isn't a IMenuTreeNode as it is optional since the source is
            Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode copy = target as Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode;
            // Both casts may be null. The menu fields are copied only when target and source are
            // both IMenuTreeNode.
            Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode tree = source as Jallavik.Cms.Framework.UI.Tree.IMenuTreeNode;
            // If either side is not a menu node, the target's menu fields are left as they were,
            // not cleared.
            if (copy != null && tree != null)
            {
                copy.Description = tree.Description;
                copy.ImageOverride = tree.ImageOverride;
                copy.ImagePath = tree.ImagePath;
                copy.Ordinal = tree.Ordinal;
                copy.Target = tree.Target;
                // ItemId here is a string, unlike the long ItemId on taxonomy nodes. Values do not
                // carry across between the two node types.
                copy.ItemId = tree.ItemId;
                copy.Template = tree.Template;
                // Only the list reference is copied, so source and clone share one List<long>.
                // Adding a folder id through either node changes both. A null list stays null.
                copy.AssociatedFolders = tree.AssociatedFolders;
                // AssociatedTemplates is shared in the same way: one List<string> instance serves
                // both nodes after cloning.
                copy.AssociatedTemplates = tree.AssociatedTemplates;
                copy.FolderId = tree.FolderId;
                copy.ContentType = tree.ContentType;
                copy.LinkType = tree.LinkType;

                // Returns the populated target instance itself.
                return copy;
            }

            /// If either target or source isn't there, just return the target in its original state
            return target;
        }
    }
}
