/*
 * Walks a node collection depth first, calling the callback on each node before its children; with
 * no callback it still walks. Example: A with children B and C, and B with child D, is visited A,
 * B, D, C.
 */
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class TreeItemIterator<T> where T : class, ITreeNode, new()
    {
        public TreeItemIterator(TreeItemCallback callbackHandler = null)
        {
            TreeItemCallbackHandler = callbackHandler;
        }

        public TreeItemCallback TreeItemCallbackHandler { get; set; }

        public delegate void TreeItemCallback(ITreeNode treeNode);

        public void Iterate(TreeNodeCollection data)
        {
            foreach (ITreeNode node in data)
            {
                if (TreeItemCallbackHandler != null)
                {
                    TreeItemCallbackHandler(node);
                }

                if (node.Items != null && node.Items.Count > 0)
                {
                    Iterate(node.Items);
                }
            }
        }
    }
}
