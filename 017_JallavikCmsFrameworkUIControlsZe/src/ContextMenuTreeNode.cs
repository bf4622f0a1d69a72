namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using System.ComponentModel;
    using System.Runtime.Serialization;
    using System.Web.UI;

    /// <summary>Context menu tree node object.</summary>
    [ToolboxItem(false)]
    [ParseChildren(ChildrenAsProperties = true)]
    [DataContract]
    [Serializable]
    public class ContextMenuTreeNode : TreeNode,
                                       Jallavik.Cms.Framework.UI.Tree.IContextMenuTreeNode
    {
        /// <summary>
        /// Initializes a new instance of the ContextMenuTreeNode class.
        /// </summary>
        public ContextMenuTreeNode()
            : base()
        { }

        /// <summary>
        /// Initializes a new instance of the ContextMenuTreeNode class.
        /// </summary>
        /// <param name="source">The <see cref="Jallavik.Cms.Framework.UI.Tree.ITreeNode"/> which is used to populate the object.</param>
        public ContextMenuTreeNode(Jallavik.Cms.Framework.UI.Tree.ITreeNode source)
            : base(source)
        { }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IContextMenuTreeNode"/>.SomeContextMenuValue</summary>
        [DataMember]
        public string SomeContextMenuValue { get; set; }

        /// <summary>Creates a deep copy of this object.</summary>
        /// <param name="target">If provided, the target will be the subject for population (using <paramref name="source"/> or <see langword="this"/> as the template).</param>
        /// <param name="source">If provided, source will be used as the template for population.</param>
        /// <returns>A deep copy of the object.</returns>
        public override Jallavik.Cms.Framework.UI.Tree.ITreeNode Clone(Jallavik.Cms.Framework.UI.Tree.ITreeNode target = null,
                                                                      Jallavik.Cms.Framework.UI.Tree.ITreeNode source = null)
        {
            // A fresh ContextMenuTreeNode is created only when no target is passed. A
            // caller-supplied target keeps its own runtime type, so cloning into a plain node
            // leaves out SomeContextMenuValue.
            target = target ?? new ContextMenuTreeNode();
            // When only a target is given, this node is the template. When only a source is given,
            // that source is copied into a new ContextMenuTreeNode, whatever the source's own type
            // is.
            source = source ?? this;
            // The population itself happens in base.Clone. Both arguments are already non-null
            // here.
            return base.Clone(target: target, source: source);
        }

        /// <summary>Context menu tree node object</summary>
        /// <param name="target">If provided, the target will be the subject for population (using <paramref name="source"/> as the template).</param>
        /// <param name="source">If provided, source will be used as the template for population.</param>
        /// <returns>A deep copy of the object.</returns>
        protected override Jallavik.Cms.Framework.UI.Tree.ITreeNode CloneTypeSpecificValues(Jallavik.Cms.Framework.UI.Tree.ITreeNode target,
                                                                                           Jallavik.Cms.Framework.UI.Tree.ITreeNode source)
        {
            /// Use the cast even though this target isn't a IContextMenuTreeNode as it is optional
            Jallavik.Cms.Framework.UI.Tree.IContextMenuTreeNode copy = target as Jallavik.Cms.Framework.UI.Tree.IContextMenuTreeNode;
            // Both casts may yield null. A source that is not an IContextMenuTreeNode copies
            // nothing type-specific, and the call still succeeds.
            Jallavik.Cms.Framework.UI.Tree.IContextMenuTreeNode tree = source as Jallavik.Cms.Framework.UI.Tree.IContextMenuTreeNode;
            if (copy != null && tree != null)
            {
                // Strings are immutable, so sharing the reference here cannot leak later edits
                // between the two nodes.
                copy.SomeContextMenuValue = tree.SomeContextMenuValue;

                // Returns the same object as target, typed as the interface. Callers get no new
                // instance from this step.
                return copy;
            }

            /// If either target or source isn't there, just return the target in its original state
            return target;
        }
    }
}
