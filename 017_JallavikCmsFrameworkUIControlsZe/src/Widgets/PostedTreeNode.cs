/*
 * Snapshot of a node's Id, Action, Selected and Expanded values, copied once in the constructor;
 * later changes to the node do not show here.
 */
using System;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    internal class PostedTreeNode
    {
        internal PostedTreeNode(ITreeNode node)
        {
            Id = node.Id;
            Action = node.Action;
            Selected = node.Selected;
            Expanded = node.Expanded;
        }

        public string Id { get; set; }
        public string Action { get; set; }
        public bool Selected { get; set; }
        public bool Expanded { get; set; }
    }
}
