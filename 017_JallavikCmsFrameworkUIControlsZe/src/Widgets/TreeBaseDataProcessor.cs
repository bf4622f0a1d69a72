/*
 * Base layer of the tree processing chain. Process runs PreProcessData, then the inner processor
 * if there is one, then PostProcessData. Only the pre-step does work: it flags nodes in the flat
 * list as expanded or selected from the context's id arrays, while the post-step returns its
 * input.
 */
using System.Collections;
using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System.Linq;

    public class TreeBaseDataProcessor<T> : ITreeDataProcessor where T : class, ITreeNode, new()
    {
        private Hashtable _selectedIdTable;
        private Hashtable _expandedIdTable;

        public virtual ITreeDataProcessor InnerProcessor { get; set; }

        public virtual TreeNodeCollection Process(TreeNodeCollection data, TreeDataContext context, object flatData = null)
        {
            TreeNodeCollection returnData = PreProcessData(data, context, flatData as IList<T>);

            if (InnerProcessor != null) {
                returnData = InnerProcessor.Process(returnData, context, flatData);
            }

            return PostProcessData(returnData, context, flatData as IList<T>);
        }

        protected virtual TreeNodeCollection PreProcessData(TreeNodeCollection data, TreeDataContext context, IList<T> flatList = null)
        {
            // Nothing is done unless flatList and the id array are both non-empty; context is read
            // only after the flatList checks pass. Example: ExpandedIds {"5","9"} with nodes 5 and
            // 7 sets Expanded on node 5 only.
            if (flatList != null && flatList.Count > 0 && context.ExpandedIds != null && context.ExpandedIds.Length > 0)
            {
                var expandedIds = new List<string>(context.ExpandedIds);
                foreach (T selectedNode in flatList.Where(selectedNode => expandedIds.Contains(selectedNode.Id)))
                {
                    selectedNode.Expanded = true;
                }
            }

            if (flatList != null && flatList.Count > 0 && context.SelectedIds != null && context.SelectedIds.Length > 0)
            {
                var selectedIds = new List<string>(context.SelectedIds);
                foreach (T selectedNode in flatList.Where(selectedNode => selectedIds.Contains(selectedNode.Id)))
                {
                    selectedNode.Selected = true;
                }
            }

            // Flags are only set to true, never cleared, and nodes are changed in place. data is
            // returned as given, so it carries the flags only where it holds the same objects as
            // the flat list.
            return data;
        }

        protected virtual TreeNodeCollection PostProcessData(TreeNodeCollection data, TreeDataContext context, IList<T> flatList = null)
        {
            return data;
        }
    }
}
