using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// PostbackTreeManager:
    /// 1. Handle raised events
    /// 2. Recover state from posted data
    /// 3. Build context with selected and expanded nodes
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class PostbackTreeManager<T> : TreeManager<T> where T : class, Cms.Framework.UI.Tree.ITreeNode, new()
    {
        private string[] _selectedIds;

        #region INITIALIZE

        public PostbackTreeManager(IGenericTreeControl<T> iGenericTreeControl) : base(iGenericTreeControl) { }

        #endregion

        /// <summary>
        /// This method recovers item states from posted data for the tree
        /// </summary>
        public override void PreProcessData()
        {
            // The lookup tables must be rebuilt before the selection event, so that handlers see
            // the posted tree.
            RecoverStateFromPostedData();

            ITreeControl.OnSelectionEvent(new TreeSelectionEventArgs(ITreeControl.Selections));

            _selectedIds = ITreeControl.Selections;
        }

        /// <summary>
        /// Posted items already hold the declarative nodes. Only when no data was fetched does the
        /// base class combine them.
        /// </summary>
        public override TreeNodeCollection CombineDeclarativeData(TreeNodeCollection data)
        {
            // Don't combine declarative items in postback scenario as items have been combined
            return data ?? base.CombineDeclarativeData(null);
        }

        public override TreeDataContext BuildContext()
        {
            var context = base.BuildContext();

            context.SelectedIds = _selectedIds;
            context.ExpandedIds = GetExpandedNodeIds();
            return context;
        }

        /// <summary>
        /// Recover Control states from posted data including: ItemsFlatList, ItemsLookupTable and ItemsPathLookupTable
        /// </summary>
        protected virtual void RecoverStateFromPostedData()
        {
            // The tables are replaced rather than cleared, so no entries survive from earlier
            // processing.
            IGenericTreeControl.ItemsFlatList = new List<T>();
            IGenericTreeControl.ItemsLookupTable = new Dictionary<string, T>();
            IGenericTreeControl.ItemsPathLookupTable = new Dictionary<string, T>();
            RecoverStateFromPostedDataHelper(ITreeControl.Items);
            ITreeControl.RefreshPostedData();
        }

        /// <summary>
        /// Every T node goes into the flat list. In both lookups the first node wins for a
        /// duplicate id or path, and nodes with an empty id or path are skipped. Children are
        /// walked even under nodes that are not T.
        /// </summary>
        private void RecoverStateFromPostedDataHelper(IEnumerable<ITreeNode> items)
        {
            if (items == null) return;
            foreach (var node in items)
            {
                var tNode = node as T;
                if (tNode != null)
                {
                    IGenericTreeControl.ItemsFlatList.Add(tNode);
                    if (!string.IsNullOrEmpty(tNode.Id) && !IGenericTreeControl.ItemsLookupTable.ContainsKey(tNode.Id))
                    {
                        IGenericTreeControl.ItemsLookupTable.Add(tNode.Id, tNode);
                    }

                    if (!string.IsNullOrEmpty(tNode.Path) && !IGenericTreeControl.ItemsPathLookupTable.ContainsKey(tNode.Path))
                    {
                        IGenericTreeControl.ItemsPathLookupTable.Add(tNode.Path, tNode);
                    }
                }

                if (node.Items != null)
                {
                    RecoverStateFromPostedDataHelper(node.Items);
                }
            }
        }

        /// <summary>
        /// Get expanded node ids
        /// </summary>
        /// <returns></returns>
        protected virtual string[] GetExpandedNodeIds()
        {
            return ITreeControl.ExpandedNodes;
        }

        /// <summary>
        /// Handle postback events by raising events:
        /// <param name="eventArgument">
        /// 1. Selected Event: click
        /// 2. OptionSelect Event: command
        /// </param>
        /// </summary>
        /// <param name="eventArgument"></param>
        public override void RaisePostBackEvent(string eventArgument)
        {
            // Only "click" and "command" raise events; every other argument is ignored.
            switch (eventArgument)
            {
                case "click":
                    ITreeControl.OnClickEvent(null);
                    break;
                case "command":
                    ITreeControl.OnCommandEvent(null);
                    break;
                default:
                    break;
            }
        }
    }
}
