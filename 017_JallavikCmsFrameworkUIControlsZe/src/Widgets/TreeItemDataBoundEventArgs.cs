/*
 * Event data carrying one tree node, null when constructed without one; the node is typed as
 * ITreeNode whatever T is, so a handler must cast to reach T's members.
 */
using System;
using System.ComponentModel;
using DataContract = System.Runtime.Serialization.DataContractAttribute;
using DataMember = System.Runtime.Serialization.DataMemberAttribute;
using KnownType = System.Runtime.Serialization.KnownTypeAttribute;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    [Serializable]
    [ToolboxItem(false)]
    public class TreeItemDataBoundEventArgs<T> : EventArgs where T : class, UI.Tree.ITreeNode, new()
    {
        public TreeItemDataBoundEventArgs(UI.Tree.ITreeNode treeNode = null)
        {
            TreeNode = treeNode;
        }
        public UI.Tree.ITreeNode TreeNode { get; set; }
    }
}
