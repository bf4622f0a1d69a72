/*
 * Processes trees of menu nodes with the same layering as the base processor. The pre-step runs
 * first, then any inner processor, then the post-step. Both steps only call the base versions,
 * which flag menu nodes from the context's ids and leave the collection itself unchanged.
 */
using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class MenuTreeDataProcessor : TreeBaseDataProcessor<MenuTreeNode>
    {
        public override ITreeDataProcessor InnerProcessor { get; set; }

        public override TreeNodeCollection Process(TreeNodeCollection data, TreeDataContext context, object flatData = null)
        {
            // With flatData of any type other than IList<MenuTreeNode> the cast is null and no
            // node gets flagged at this layer.
            TreeNodeCollection returnData = PreProcessData(data, context, flatData as IList<MenuTreeNode>);

            if (InnerProcessor != null)
            {
                returnData = InnerProcessor.Process(returnData, context, flatData);
            }

            return PostProcessData(returnData, context, flatData as IList<MenuTreeNode>);
        }

        protected override TreeNodeCollection PreProcessData(TreeNodeCollection data, TreeDataContext context, IList<MenuTreeNode> flatList = null)
        {
            return base.PreProcessData(data, context, flatList);
        }

        protected override TreeNodeCollection PostProcessData(TreeNodeCollection data, TreeDataContext context, IList<MenuTreeNode> flatList = null)
        {
            return base.PostProcessData(data, context, flatList);
        }
    }
}
