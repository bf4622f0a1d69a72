/*
 * Turns a callback argument of the form action:payload into tree criteria and loads that slice of
 * tree data. HandleCallback stores the argument before it reads TreeDataContext. The first read of
 * TreeDataContext runs BuildContext and so this BuildCriteria, which means the parsed argument
 * shapes the criteria. QueryDataSource hands the criteria to the control's GetData, and
 * ProcessData runs the result before it is written back to Items.
 */
using System;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class CallbackTreeManager<T> : TreeManager<T> where T : class, Cms.Framework.UI.Tree.ITreeNode, new()
    {
        /// <summary>
        /// Only HandleCallback sets this, and BuildCriteria reads it; while it is null or empty,
        /// the base criteria come back unchanged.
        /// </summary>
        private string _eventArgument;

        #region INTIALIZE

        public CallbackTreeManager(IGenericTreeControl<T> iGenericTreeControl) : base(iGenericTreeControl) { }

        #endregion

        public override TreeCriteria BuildCriteria()
        {
            TreeCriteria treeCriteria = base.BuildCriteria();

            if (!String.IsNullOrEmpty(_eventArgument))
            {
                // The action is part 0 and the payload is part 1, so any text after a second ':'
                // is dropped.
                string[] eventArgs = _eventArgument.Split(':');
                string action = eventArgs[0];
                string[] treeRenderID = null;
                switch (action)
                {
                    case "getMore":
                        treeRenderID = eventArgs.Length > 1 ? eventArgs[1].Split('_') : null;
                        // Any other part count leaves the base criteria untouched. For example,
                        // p_12_p_3_p_2_p_a^b^c gives Id 12, page 3, level offset 2 and, after two
                        // GetParentPath calls, path a.
                        if (treeRenderID == null || treeRenderID.Length != 8) break;
                        string getMoreRootID = treeRenderID[1];
                        string nextPageNumber = treeRenderID[3];
                        string levelOffSet = treeRenderID[5];
                        string path = this.GetParentPath(this.GetParentPath(treeRenderID[7]));

                        treeCriteria.Id = TreeUtility.GetLong(getMoreRootID, 0);
                        treeCriteria.TreePagingInfo.CurrentPage = TreeUtility.GetInt(nextPageNumber, 1);
                        ITreeControl.LevelOffSet = TreeUtility.GetInt(levelOffSet, 0);
                        ITreeControl.ShowRoot = false;
                        ITreeControl.Path = path;
                        break;
                    case "loadChildren":
                        treeRenderID = eventArgs.Length > 1 ? eventArgs[1].Split('_') : null;
                        // This case needs exactly five parts: 42_p_1_p_a^b gives Id 42, level
                        // offset 1 and path a.
                        if (treeRenderID == null || treeRenderID.Length != 5) break;
                        string targetId = treeRenderID[0];
                        string targetLevelOffSet = treeRenderID[2];
                        string targetPath = this.GetParentPath(treeRenderID[4]);

                        treeCriteria.Id = TreeUtility.GetLong(targetId, 0);
                        ITreeControl.LevelOffSet = TreeUtility.GetInt(targetLevelOffSet, 0);
                        ITreeControl.ShowRoot = false;
                        ITreeControl.Path = targetPath;
                        break;
                    case "selection":
                        // The ids are '^'-separated; with no payload, the selection event gets
                        // null.
                        string[] selectionIds = eventArgs.Length > 1 ? eventArgs[1].Split('^') : null;
                        ITreeControl.OnSelectionEvent(new TreeSelectionEventArgs(selectionIds));
                        break;
                    default:
                        break;
                }
            }

            return treeCriteria;
        }

        /// <summary>
        /// Drops the last '^' segment, so a^b^c becomes a^b; a null, empty or single-segment path
        /// comes back as given.
        /// </summary>
        protected string GetParentPath(string path)
        {
            if (!String.IsNullOrEmpty(path) && path.Contains("^"))
                return path.Substring(0, path.LastIndexOf("^"));

            return path;
        }

        public override TreeNodeCollection QueryDataSource(TreeCriteria criteria)
        {
            return this.ITreeControl.GetData(criteria);
        }

        /// <summary>
        /// Handle callbacks by kicking off
        /// 1. FetchData with TreeCriteria obtained from event argument
        /// 2. Process data by the assigned Data Processors
        /// </summary>
        /// <param name="eventArgument"></param>
        public override void HandleCallback(string eventArgument)
        {
            _eventArgument = eventArgument;

            Items = FetchData(TreeDataContext.Criteria);
            Items = ProcessData(Items);
        }
    }
}
