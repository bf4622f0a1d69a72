/*
 * Processes trees of folder nodes. Process wraps any inner processor between this layer's pre-step
 * and post-step. The pre-step marks folder nodes from the context's expanded and selected ids, and
 * the post-step returns the data as given.
 */
using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class FolderTreeDataProcessor : TreeBaseDataProcessor<FolderTreeNode>
    {
        public override ITreeDataProcessor InnerProcessor { get; set; }

        public override TreeNodeCollection Process(TreeNodeCollection data, TreeDataContext context, object flatData = null)
        {
            // The cast gives null when flatData holds another node type, which turns marking off
            // for this layer only.
            TreeNodeCollection returnData = PreProcessData(data, context, flatData as IList<FolderTreeNode>);

            if (InnerProcessor != null)
            {
                // The inner processor gets the already pre-processed tree and the raw flatData, so
                // it can cast to its own node type.
                returnData = InnerProcessor.Process(returnData, context, flatData);
            }

            return PostProcessData(returnData, context, flatData as IList<FolderTreeNode>);
        }

        protected override TreeNodeCollection PreProcessData(TreeNodeCollection data, TreeDataContext context, IList<FolderTreeNode> flatList = null)
        {
            return base.PreProcessData(data, context, flatList);
        }

        protected override TreeNodeCollection PostProcessData(TreeNodeCollection data, TreeDataContext context, IList<FolderTreeNode> flatList = null)
        {
            return base.PostProcessData(data, context, flatList);
        }
    }
}
