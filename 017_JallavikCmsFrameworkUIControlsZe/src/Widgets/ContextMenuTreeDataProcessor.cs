/*
 * Processes trees of context-menu nodes. Process runs this layer's pre-step, then any inner
 * processor, then the post-step, so processors chained through InnerProcessor nest like layers.
 * Both steps only call the TreeBaseDataProcessor versions: the pre-step marks expanded and
 * selected nodes, and the post-step returns the data unchanged.
 */
using Jallavik.Cms.Framework.UI.Tree;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class ContextMenuTreeDataProcessor : TreeBaseDataProcessor<ContextMenuTreeNode>
    {
        public override ITreeDataProcessor InnerProcessor { get; set; }

        public override TreeNodeCollection Process(TreeNodeCollection data, TreeDataContext context, object flatData = null)
        {
            // A flatData that is not an IList<ContextMenuTreeNode> becomes null here, so this
            // layer marks nothing; the inner processor still receives flatData uncast.
            TreeNodeCollection returnData = PreProcessData(data, context, flatData as IList<ContextMenuTreeNode>);

            if (InnerProcessor != null)
            {
                returnData = InnerProcessor.Process(returnData, context, flatData);
            }

            return PostProcessData(returnData, context, flatData as IList<ContextMenuTreeNode>);
        }

        protected override TreeNodeCollection PreProcessData(TreeNodeCollection data, TreeDataContext context, IList<ContextMenuTreeNode> flatList = null)
        {
            return base.PreProcessData(data, context, flatList);
        }

        protected override TreeNodeCollection PostProcessData(TreeNodeCollection data, TreeDataContext context, IList<ContextMenuTreeNode> flatList = null)
        {
            return base.PostProcessData(data, context, flatList);
        }
    }
}
