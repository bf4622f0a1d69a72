using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Generic TreeManager responsible for managing initial rendering of tree data. This includes:
    /// 1. Processing incoming data (fetch, combine, process, serialize)
    /// 2. Managing DataContext
    /// 3. Fetching data
    /// 4. Combining incoming data with declarative data
    /// 5. Formatting declarative data
    /// 6. Distributing data among data processors
    /// 7. Serialize final processed data
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class TreeManager<T> where T : class, Cms.Framework.UI.Tree.ITreeNode, new()
    {
        #region PRIVATE FIELDS
        
        private Widgets.IProcManager<T> _procManager;
        private TreeDataContext _treeDataContext;
        /// <summary>
        /// The private constructor keeps callers from building a manager without a control.
        /// </summary>
        private TreeManager()
        {
        }
        #endregion
        #region PROPERTIES

        protected ITreeControl ITreeControl
        {
            get
            {
                return IGenericTreeControl;
            }
        }

        protected IGenericTreeControl<T> IGenericTreeControl { get; set; }
        protected virtual TreeDataContext TreeDataContext
        {
            get
            {
                //If null, build a context and return it
                return _treeDataContext ?? (_treeDataContext = BuildContext());
            }
            set
            {
                _treeDataContext = value;
            }
        }

        public virtual TreeNodeCollection Items
        {
            get
            {
                return ITreeControl.Items;
            }
            set
            {
                ITreeControl.Items = value;
            }
        }

        public ITreeDataProcessor DefaultProcessor
        {
            get { return ITreeControl.DefaultProcessor; }
            set { ITreeControl.DefaultProcessor = value; }
        }

        public virtual IProcManager<T> ProcManager
        {
            get
            {
                return _procManager ?? (_procManager = new ProcManager<T>(DefaultProcessor));
            }
            set
            {
                _procManager = value;
            }
        }

        #endregion
        #region INITIALIZE

        /// <summary>
        /// This constructor is for Unit Testability. Use the Factory to instantiate manager and IGenericTreeControl together.
        /// </summary>
        /// <param name="iGenericTreeControl"></param>
        public TreeManager(IGenericTreeControl<T> iGenericTreeControl)
        {
            if (iGenericTreeControl == null)
            {
                throw new ArgumentNullException("IGenericTreeControl is required by TreeManager!");
            }
            IGenericTreeControl = iGenericTreeControl;
        }

        #endregion

        public virtual void AddProcessor(ITreeDataProcessor processor)
        {
            ProcManager.AddProcessor(processor);
        }

        #region ORCHESTRATION

        /// <summary>
        /// Build context for TreeManager, including TreeCriteria and SelectionMode.
        /// </summary>
        /// <returns></returns>
        public virtual TreeDataContext BuildContext()
        {
            var context = new TreeDataContext()
            {
                Criteria = BuildCriteria(),
                SelectionMode = ITreeControl.SelectionMode
            };

            return context;
        }

        /// <summary>
        /// Pre-process data from underlying data source before processing the data. Such as state recovery.
        /// </summary>
        public virtual void PreProcessData()
        {
            //Override this method to manipulate data with control states BEFORE processing it. For example,
            //you can recover control states from either ViewState or posted data in this method.

            //This method is NOT unit test friendly since you need access to Page and ViewStateManager to 
            //recover item states
        }

        /// <summary>
        /// Entry point for rendering tree data. This methods calls into several orchestration methods in order to process data.
        /// </summary>
        public virtual void RenderTree()
        {
            // Build criteria
            TreeCriteria criteria = BuildCriteria();

            // When FetchData returns null, CombineDeclarativeData creates the collection.
            TreeNodeCollection fetchedData = FetchData(criteria);

            // Combine incoming data and declarative data. this step is SKIPPED in CallbackTreeManager
            Items = CombineDeclarativeData(fetchedData);

            // This runs after the combine step and before processing, so overrides can rebuild the
            // lookup tables that ProcessData and RemoveNode read.
            PreProcessData();

            // Process data
            Items = ProcessData(Items);

            Items = FilterPreSerializedData(Items);
        }

        /// <summary>
        /// FetchData
        /// 1. Tries to get data from cache first.
        /// 2. If cache is unavailable, it will trigger QueryDataSource and 
        /// 3. Save TreeData to cache if available
        /// </summary>
        /// <returns></returns>
        public virtual TreeNodeCollection FetchData(TreeCriteria criteria)
        {
            TreeNodeCollection data = GetDataFromCache(criteria);

            // Only non-null query results go into the cache.
            if (data == null)
            {
                data = QueryDataSource(criteria);
                if (data != null)
                {
                    SaveDataToCache(data);
                }
            }
            return data;
        }

        public virtual TreeNodeCollection QueryDataSource(TreeCriteria criteria)
        {
            return ITreeControl.GetData();
        }

        /// <summary>
        /// To combine incoming data with declarative data. We limit one level of sub nodes, 
        /// it is recommended that user load data in code behind (ex. VS Designer) level by using portal if large amount of data is required to render initially
        /// 
        /// Inward data may be
        /// 1. null
        /// 2. list of TreeObjects
        /// 3. Declarative items that were combined at first round of combination in the case of callback combination    
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public virtual TreeNodeCollection CombineDeclarativeData(TreeNodeCollection data)
        {
            // The declarative nodes are appended after the fetched ones.
            if (Items != null)
            {
                data = data ?? new TreeNodeCollection();
                foreach (var node in Items)
                {
                    InitializeDeclarativeNode(node);
                    data.Add(node);
                }
            }
            return data;
        }

        protected virtual void InitializeDeclarativeNode(ITreeNode node, string path = "", string rootId = "", string parentId = "", int level = 0)
        {
            // Path ids are joined with '|', for example path "1|5" and id 9 give "1|5|9". The
            // callback parser splits on '^' instead.
            node.Path = (string.IsNullOrEmpty(path) ? "" : path + "|") + node.Id;
            node.RootId = rootId;
            node.ParentId = parentId;
            node.Level = level;
            TreeUtility.SetNodeAction(node, ITreeControl.SelectionMode);

            // A node flagged ChildrenNotLoaded may have a null Items collection, which the
            // foreach below treats as empty.
            if ((node.Items != null && node.Items.Count > 0) || node.ChildrenNotLoaded)
            {
                node.Type = node.Type ?? "declarativeDataBranch";
                node.CanHaveChildren = true;
                node.HasChildren = true;
                // SetNodeAction ran before the type and flags were set here, so the Action string
                // reflects HasChildren as it was declared.
                foreach (var childNode in node.Items ?? new TreeNodeCollection())
                {
                    InitializeDeclarativeNode(childNode, node.Path, rootId, node.Id, level + 1);
                }
            }
            else
            {
                node.Type = node.Type ?? "declarativeDataLeaf";
                node.CanHaveChildren = false;
                node.HasChildren = false;
            }
        }

        /// <summary>
        /// This method will pass data through each processor sequentially and return processed data
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public virtual TreeNodeCollection ProcessData(TreeNodeCollection data)
        {
            return ProcManager.Process(data, TreeDataContext, IGenericTreeControl.ItemsFlatList);
        }

        public TreeNodeCollection FilterPreSerializedData(TreeNodeCollection data)
        {
            return data;
        }

        public TreeNodeCollection RemoveNode(TreeNodeCollection data, string nodeId, bool keepChildren = true)
        {
            if (data != null && !string.IsNullOrEmpty(nodeId))
            {
                ITreeNode node = null;
                // The lookup table can be missing or stale, so the tree is searched directly when
                // it has no entry.
                if (IGenericTreeControl.ItemsLookupTable == null || !IGenericTreeControl.ItemsLookupTable.ContainsKey(nodeId))
                {
                    node = TreeUtility.GetNode(nodeId, data);
                }
                else
                {
                    node = IGenericTreeControl.ItemsLookupTable[nodeId];
                }
                if (node != null)
                {
                    // Only the top-level collection is changed. A nested node is not removed from
                    // its own parent.
                    data.Remove(node);
                    if (keepChildren)
                    {
                        // The children go to the front of the collection, not to the removed
                        // node's position.
                        data.InsertRange(0, node.Items);
                    }
                }
            }
            return data;
        }
        #endregion
        #region INITIAL RENDER AND CRITERIA

        /// <summary>
        /// Build Criteria
        /// </summary>
        /// <returns></returns>
        public virtual TreeCriteria BuildCriteria()
        {
            //setup criteria
            TreeCriteria criteria = new TreeCriteria(TreeUtility.GetLong(ITreeControl.RootId, 0), null);
            criteria.TreePagingInfo.CurrentPage = ITreeControl.PageNumber;
            criteria.TreePagingInfo.RecordsPerPage = ITreeControl.PageSize;
            criteria.TreePagingInfo.Depth = ITreeControl.PageDepth;

            return criteria;
        }

        #endregion

        #region HANDLE CALLBACK

        public virtual void HandleCallback(string eventArgument)
        {

        }

        #endregion

        #region POSTBACK OPERATIONS

        public virtual void RaisePostBackEvent(string eventArgument)
        {

        }

        #endregion

        #region CACHE

        /// <summary>
        /// Get TreneData from cache. 
        /// Need concrete implementation, including how to avoid unnecessary data manipulation as context switch.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public virtual TreeNodeCollection GetDataFromCache(TreeCriteria criteria)
        {
            return null;
        }
        /// <summary>
        /// Save TreeData to cache.
        /// </summary>
        /// <param name="data"></param>
        public virtual void SaveDataToCache(TreeNodeCollection data)
        {

        }
        #endregion
    }
}
