namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.Drawing;
    using System.Web;
    using System.Web.Compilation;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using Common;
    using Interfaces.Context;
    using UI.Tree;
    using TreeNodeCollection = Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection;

    public abstract class TreeBase<T> : WebControl, IGenericTreeControl<T>
        where T : class, ITreeNode, new()
    {
        /// <summary>
        /// Occurs after FindTemplate is called and after the data is retrieved from the template.
        /// </summary>
        public event EventHandler<EventArgs> PreSerializeData;

        /// <summary>
        /// Raised when [command]
        /// </summary>
        public event EventHandler<CommandEventArgs> Command;

        /// <summary>
        /// Raised when [click]
        /// </summary>
        public event EventHandler<EventArgs> Click;

        /// <summary>
        /// Raised when [selection event]
        /// </summary>
        public event EventHandler<TreeSelectionEventArgs> SelectionEvent;

        /// <summary>
        /// Gets or sets the data binding event handler.
        /// </summary>
        public event EventHandler DataBinding;

        /// <summary>
        /// Called when the ItemDataBound event has been raised
        /// </summary>
        public event EventHandler<TreeItemDataBoundEventArgs<T>> ItemDataBound;

        /// <summary>
        /// Raised when [callback]
        /// </summary>
        public event EventHandler<TreeAjaxCallbackEventArgs> Callback;

        /// <summary>
        /// Data should be stored internally. That is why this field is private, but the abstract Items property is protected
        /// </summary>
        private TreeNodeCollection _items;
        private TreeManager<T> _treeManager;
        private ITreeTemplate _template;
        private ICmsContextService _iCmsContextService;
        private int _pageNumber = 1;
        private int _pageSize;
        private bool _hasRun = false;
        private bool _hasDataBound = false;
        private bool _externalDataBindPending = false;
        private TreeDefaultTemplate _defaultTemplateMode;
        private IList<T> _itemsFlatList;

        public TreeBase()
        {
            ShowRoot = true;
            RegisterCss = true;
        }

        #region public

        #region Public - Public Virtual Properties

        /// <summary>
        /// Validations are enabled when set to true.
        /// </summary>
        public virtual bool CausesValidation
        {
            get;
            set;
        }

        /// <summary>
        /// The validation group to enable when the CausesValidation is set to true.
        /// </summary>
        public virtual string ValidationGroup
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the selection mode.
        /// </summary>
        /// <value>
        /// The selection mode.
        /// </value>
        public virtual TreeSelectionMode SelectionMode
        {
            get;
            set;
        }

        /// <summary>
        /// Renders content
        /// </summary>
        public virtual bool UseInternalAdmin
        {
            set;
            get;
        }

        /// <summary>
        /// A boolean value that indicates whether the root item is included in result.
        /// </summary>
        public virtual bool ShowRoot
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the default paging text.
        /// </summary>
        /// <value>
        /// The default paging text.
        /// </value>
        public virtual string PagingText
        {
            get;
            set;
        }

        /// <summary>
        /// Indicates if the tree should register its own style sheet.
        /// </summary>
        public virtual bool RegisterCss
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether postback behavior is initiated...
        /// </summary>
        /// <value>
        /// <c>true</c> if [automatic post back on selection changed]; otherwise, <c>false</c>.
        /// </value>
        public virtual bool AutoPostBackOnSelectionChanged
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the before ajax.
        /// </summary>
        /// <value>
        /// The before ajax.
        /// </value>
        public string BeforeAjax { get; set; }

        /// <summary>
        /// The path to the Web User Control template (.ascx) being used
        /// </summary>
        public virtual string TemplatePath
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the default template mode.
        /// </summary>
        /// <value>
        /// The default template mode.
        /// </value>
        public virtual TreeDefaultTemplate DefaultTemplate
        {
            get { return _defaultTemplateMode; }
            set { _defaultTemplateMode = value; }
        }

        /// <summary>
        /// Gets the id of the current node.
        /// </summary>
        /// <value>
        /// The id of the current node.
        /// </value>
        [Browsable(false)]
        public virtual string CurrentNodeId
        {
            get { return (Template == null) ? null : Template.CurrentNodeId; }
        }

        /// <summary>
        /// Gets the path of the current node.
        /// </summary>
        /// <value>
        /// The path of the current node.
        /// </value>
        [Browsable(false)]
        public virtual string CurrentNodePath
        {
            get { return (Template == null) ? null : Template.CurrentNodePath; }
        }

        /// <summary>
        /// Gets the current node.
        /// </summary>
        /// <value>
        /// The current node.
        /// </value>
        [Browsable(false)]
        public virtual ITreeNode CurrentNode
        {
            // Returns null when no current id is known or the tree is empty, which avoids a lookup
            // on an unloaded tree.
            get { return ((!string.IsNullOrEmpty(CurrentNodeId) && Items != null && Items.Count > 0)) ? GetNode(CurrentNodeId) : null; }
        }

        /// <summary>
        /// Gets the node with the specified id.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <returns></returns>
        [Browsable(false)]
        public virtual ITreeNode GetNode(string id)
        {
            // Uses the lookup table when one is set, returning null for unknown ids; otherwise
            // falls back to walking the Items tree.
            return (ItemsLookupTable != null) ? (ItemsLookupTable.ContainsKey(id)) ? ItemsLookupTable[id] : null : TreeUtility.GetNode(id, Items);
        }

        /// <summary>
        /// Gets the node with the specified path.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <returns></returns>
        [Browsable(false)]
        public virtual ITreeNode GetNodeFromPath(string path)
        {
            return (ItemsPathLookupTable != null && ItemsPathLookupTable.ContainsKey(path)) ? ItemsPathLookupTable[path] : null;
        }

        /// <summary>
        /// Gets the parent node.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <returns></returns>
        [Browsable(false)]
        public virtual ITreeNode GetParentNode(string id)
        {
            if (ItemsLookupTable != null && ItemsLookupTable.ContainsKey(id))
            {
                T node = ItemsLookupTable[id];
                // Returns null for root nodes and for parents that are not in the loaded data,
                // such as those outside the current page.
                return (!string.IsNullOrEmpty(node.ParentId) && ItemsLookupTable.ContainsKey(node.ParentId)) ? ItemsLookupTable[node.ParentId] : null;
            }

            return null;
        }

        /// <summary>
        /// Gets the parent node.
        /// </summary>
        /// <param name="node">The node.</param>
        /// <returns></returns>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual ITreeNode GetParentNode(ITreeNode node)
        {
            // Returns null when the node is null or has no parent; otherwise the lookup uses the
            // node's id, so the node itself must be in the lookup table.
            return (node != null && !string.IsNullOrEmpty(node.ParentId)) ? GetParentNode(node.Id) : null;
        }

        /// <summary>
        /// Gets or sets the items.
        /// </summary>
        [Browsable(false)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public virtual TreeNodeCollection Items
        {
            get { return _items ?? (_items = new TreeNodeCollection()); }
            set { _items = value; }
        }

        /// <summary>
        /// Gets or sets a flat list of items for easy search
        /// </summary>
        [Browsable(false)]
        public virtual IList<T> ItemsFlatList
        {
            // Built from Items on first use and cached; the cache is not cleared when Items
            // changes.
            get { return _itemsFlatList ?? (_itemsFlatList = GetFlatList(Items)); }
            set { _itemsFlatList = value; }
        }

        /// <summary>
        /// Gets or sets the items lookup table. O(1) retrieval of tree item by id.
        /// </summary>
        /// <value>
        /// The items lookup table.
        /// </value>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public Dictionary<string, T> ItemsLookupTable { get; set; }

        /// <summary>
        /// Gets or sets the items path lookup table.  O(1) retrieval of tree item by path.
        /// </summary>
        /// <value>
        /// The items path lookup table.
        /// </value>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public Dictionary<string, T> ItemsPathLookupTable { get; set; }

        /// <summary>
        /// Gets or sets the root id.  The id of the starting (parent) node of the tree(representing a content folder id.)
        /// </summary>
        /// <value>
        /// The root id.
        /// </value>
        public virtual string RootId { get; set; }

        /// <summary>
        /// Indicates what page number to return, a value of 0 indicates use default
        /// </summary>
        public int PageNumber
        {
            // Values of zero or less are normalized to 1 on read as well as on write.
            get { return (_pageNumber <= 0) ? (_pageNumber = 1) : _pageNumber; }
            set { _pageNumber = (value >= 1) ? value : 1; }
        }

        /// <summary>
        /// The maximum depth returned, 0 indicates use default.
        /// </summary>
        public virtual int PageDepth
        {
            get;
            set;
        }

        /// <summary>
        /// The maximum number of resources to return, 0 indicates use default.
        /// </summary>
        public virtual int PageSize
        {
            get
            {
                return _pageSize;
            }
            set
            {
                // Negative sizes become 0, which means no paging limit.
                _pageSize = (value < 0) ? 0 : value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [refresh posted data enabled].
        /// Enables data changes during postback such as update (changes on server process agnostic)
        /// </summary>
        /// <value>
        ///   <c>true</c> if [refresh posted data enabled]; otherwise, <c>false</c>.
        /// </value>
        public virtual bool RefreshPostedDataEnabled { get; set; }

        /// <summary>
        /// The object data source used to bind this tree
        /// </summary>
        [Browsable(false)]
        public virtual object DataSource
        {
            get;
            set;
        }

        /// <summary>
        /// delcarative data entry support.  Items of type T will be added to the collection.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual object DataItem
        {
            get
            {
                return DataSource;
            }
            set
            {
                DataSource = value;
            }
        }


        /// <summary>
        /// Used to bind a content data element or a TreeNodeCollection to the BaseTree. 
        /// If a TreeNodeCollection is used, the children of the TreeNodeCollection and not the collection itself get bound to the BaseTree.
        /// </summary>
        [Browsable(false)]
        public virtual void DataBind()
        {
            // Binding is deferred: the flag is honored the next time GetData runs, which happens
            // while the tree renders.
            _externalDataBindPending = true;
        }

        /// <summary>
        /// The ITreeTemplate (web user control) to use when rendering this tree
        /// </summary>
        [Browsable(false)]
        public virtual ITreeTemplate Template
        {
            // Loads lazily on first access; a control that does not implement ITreeTemplate yields
            // null, so the load is retried on each later access.
            get { return _template ?? (_template = LoadTemplate(TemplatePath ?? DefaultTemplatePath) as ITreeTemplate); }
            set
            {
                // Setting a template adds it as a child and pushes settings to it; a null value
                // throws in InitializeTemplate after the field has already been assigned.
                _template = value;
                InitializeTemplate(_template);
            }
        }

        /// <summary>
        /// Adds the processor.
        /// </summary>
        /// <param name="processor">The processor.</param>
        [Browsable(false)]
        public virtual void AddProcessor(ITreeDataProcessor processor)
        {
            TreeManager.AddProcessor(processor);
        }

        /// <summary>
        /// Gets or sets the default processor.
        /// </summary>
        /// <value>
        /// The default processor.
        /// </value>
        [Browsable(false)]
        public ITreeDataProcessor DefaultProcessor { get; set; }

        /// <summary>
        /// Gets the selections.
        /// </summary>
        /// <value>
        /// The selections.
        /// </value>
        [Browsable(false)]
        public virtual string[] Selections
        {
            get
            {
                // Returns null rather than an empty array when there are no items; an empty array
                // means items exist but none are selected.
                return (ItemsFlatList == null || ItemsFlatList.Count == 0) ? null : ItemsFlatList.Where(x => x.Selected).Select(y => y.Id).ToArray();
            }
        }

        /// <summary>
        /// Gets the expanded nodes.
        /// </summary>
        /// <value>
        /// The expanded nodes.
        /// </value>
        [Browsable(false)]
        public virtual string[] ExpandedNodes
        {
            get
            {
                return (ItemsFlatList == null || ItemsFlatList.Count == 0) ? null : ItemsFlatList.Where(x => x.Expanded).Select(y => y.Id).ToArray();
            }
        }

        #endregion

        #region Public - mostly event handling or virtual methods for wrapping events

        /// <summary>
        /// Raises the <see cref="E:ItemDataBinding"/> event.
        /// </summary>
        /// <param name="data">The data.</param>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual void OnItemDataBindingEvent(TreeNodeCollection data)
        {
            if (ItemDataBound != null)
            {
                // Raises ItemDataBound once for each node the iterator visits.
                var iterator = new TreeItemIterator<T>(x => ItemDataBound(this, new TreeItemDataBoundEventArgs<T>(x)));
                iterator.Iterate(data);
            }
        }

        /// <summary>
        /// Raises the <see cref="E:PreSerializeData"/> event.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual void OnPreSerializeDataEvent(TreeNodeCollection data)
        {
            if (PreSerializeData != null)
            { 
                PreSerializeData(this, new EventArgs());
            }
        }

        /// <summary>
        /// Called when [command event].
        /// </summary>
        /// <param name="e">The <see cref="System.Web.UI.WebControls.CommandEventArgs"/> instance containing the event data.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public virtual void OnCommandEvent(CommandEventArgs e = null)
        {
            if (e == null)
            {
                // When no args are given, the command name and argument come from the template, or
                // are null if there is no template.
                e = new CommandEventArgs((Template != null) ? Template.CommandName : null, (Template != null) ? Template.CommandArgument : null);
            }

            if (Command != null)
            {
                Command(this, e);
            }

            // Bubbles the command to parent controls even when there are no local subscribers.
            RaiseBubbleEvent(this, e);
        }

        /// <summary>
        /// Technically raises the command event
        /// </summary>
        /// <param name="e"></param>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual void OnClickEvent(EventArgs e = null)
        {
            if (e == null)
            {
                e = new EventArgs();
            }

            if (Click != null)
            {
                Click(this, e);
            }

            RaiseBubbleEvent(this, e);
        }

        /// <summary>
        /// Raises the <see cref="E:SelectionEvent"/> event.
        /// </summary>
        /// <param name="e">The <see cref="SelectionEventArgs"/> instance containing the event data.</param>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual void OnSelectionEvent(TreeSelectionEventArgs e )
        {
            if (SelectionEvent != null)
            {
                SelectionEvent(this, e);
            }
        }

        /// <summary>
        /// Called when [callback].
        /// </summary>
        /// <param name="e">The <see cref="TreeAjaxCallbackEventArgs"/> instance containing the event data.</param>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual void OnCallback(TreeAjaxCallbackEventArgs e)
        {
            if (Callback != null)
            {
                Callback(this, e);
            }
        }

        #endregion

        #region Public - Public Virtual Properties used for state tracking

        /// <summary>
        /// Indicates if this is a post-back.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual bool IsPostBack
        {
            get { return Page.IsPostBack; }
        }

        /// <summary>
        /// indicates if this is a call back.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual bool IsCallback
        {
            get { return Page.IsCallback; }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is data binding.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is data binding; otherwise, <c>false</c>.
        /// </value>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual bool IsDataBinding { get; set; }

        /// <summary>
        /// Gets or sets the level off set.
        /// Allows offsetting of the root to another depth.
        /// </summary>
        /// <value>
        /// The level off set.
        /// </value>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public int LevelOffSet { get; set; }

        /// <summary>
        /// Gets or sets the path to use as root
        /// </summary>
        /// <value>
        /// The path to use as root.
        /// </value>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string Path { get; set; }

        #endregion

        #endregion

        #region protected

        #region protected - Protected Virtual Methods
        /// <summary>
        /// Loads the template.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <returns></returns>
        protected virtual ITemplate LoadTemplate(string path)
        {
            if (string.IsNullOrEmpty(path))
                throw new ArgumentNullException("Template path cannot be null!");

            // Paths that are already app-relative or already start with the site path are used
            // unchanged; anything else is prefixed with the site path.
            if (!path.StartsWith("~/") && !path.StartsWith(ICmsContextService.SitePath))
            {
                // Example: with SitePath "/site", "tpl/x.ascx" and "/tpl/x.ascx" both become
                // "/site/tpl/x.ascx".
                path = ICmsContextService.SitePath + (path.StartsWith("/") ? "" : "/") + path;     // Add site path to virtual path, if it is not already there.
            }      
            // Throws InvalidCastException if the compiled control does not implement ITemplate.
            var retVal = (ITemplate)BuildManager.CreateInstanceFromVirtualPath(path, typeof(Control));
            if (retVal != null)
            {
                InitializeTemplate(retVal);
            }
            return retVal;
        }

        /// <summary>
        /// Initializes the template.
        /// </summary>
        /// <param name="template">The template.</param>
        protected virtual void InitializeTemplate(ITemplate template)
        {
            if (template == null)
                throw new ArgumentNullException("Template cannot be null!");

            // Templates are added to this control's child collection so they take part in the page
            // lifecycle, under a predictable id derived from ClientID.
            if (template is Control)
            {
                (((object)template) as Control).ID = TemplateId;
                Controls.Add((Control)template);
            }

            ITreeTemplate treeTemplate = ((object)template) as ITreeTemplate;
            if (treeTemplate != null)
            {
                // CssClass, RegisterCss and the postback references are copied when the template
                // is initialized, so changes made afterwards do not reach the template.
                treeTemplate.CssClass = CssClass;
                treeTemplate.RegisterCss = RegisterCss;
                treeTemplate.ClickPostBackEventReference = GetClickPostBackEventReference();
                treeTemplate.CommandPostBackEventReference = GetCommandPostBackEventReference();
                SetTemplateTreeOptions(treeTemplate);
            }
        }

        /// <summary>
        /// Sets the template tree options.
        /// </summary>
        /// <param name="treeTemplate">The tree template.</param>
        protected virtual void SetTemplateTreeOptions(ITreeTemplate treeTemplate)
        {
            TreeOptions myTreeOptions = new TreeOptions();
            myTreeOptions.AutoPostBackOnSelectionChanged = AutoPostBackOnSelectionChanged;
            // The UniqueID is passed so client script can target this control for postbacks and
            // callbacks.
            myTreeOptions.ControlUniqueId = UniqueID;
            myTreeOptions.BeforeAjax = BeforeAjax;
            treeTemplate.TreeOptions = myTreeOptions;
        }

        /// <summary>
        /// The virtual path reference to the default template of the tree (honors DefaultTemplate and TemplatePath)
        /// </summary>
        protected virtual string DefaultTemplatePath
        {
            get
            {
                return ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/Common/ServerRender/DataDumpTemplate.ascx";
            }
        }

        /// <summary>
        /// Gets the flat list.
        /// </summary>
        /// <param name="items">The items.</param>
        /// <param name="flatList">The list.</param>
        /// <returns></returns>
        protected IList<T> GetFlatList(TreeNodeCollection items, IList<T> flatList = null)
        {
            flatList = flatList ?? new List<T>();

            // Depth-first pre-order; nodes that are not of type T are skipped, but their children
            // are still walked.
            foreach (ITreeNode item in items)
            {
                T newNode = item as T;
                if (newNode != null)
                {
                    flatList.Add(newNode);
                }
                if (item.Items != null && item.Items.Count > 0)
                {
                    GetFlatList(item.Items, flatList);
                }
            }
            return flatList;
        }

        #endregion

        #region protected - Protected Methods

        /// <summary>
        /// Abstracts the control's DataBind to allow the widget to behave like post-2008 Asp.Net tree
        /// </summary>
        protected virtual void InternalDataBind()
        {
            // Guards against reentry while base.DataBind raises OnDataBinding, and against binding
            // more than once per request.
            if (IsDataBinding || _hasDataBound)
                return;

            IsDataBinding = true;
            // Resets the render flag so the freshly bound data is rendered again.
            _hasRun = false;
            _hasDataBound = true;
            // Clears previously loaded nodes so the new bind does not append to them.
            Items.Clear();
            base.DataBind();
            IsDataBinding = false;
        }

        /// <summary>
        /// Raises the <see cref="E:DataBinding"/> event.
        /// </summary>
        /// <param name="e">An <see cref="T:System.EventArgs"/> object that contains the event data.</param>
        protected override void OnDataBinding(EventArgs e)
        {
            // Skips the DataBinding event during InternalDataBind, so it is raised only for binds
            // started directly on the control.
            if (IsDataBinding ) 
                return;

            base.OnDataBinding(e);
            if (DataBinding != null)
            {
                DataBinding(this, new EventArgs());
            }
        }
        #endregion

        #region protected - Protected - mostly managers/processors/private variable wrappers
        /// <summary>
        /// Gets the service.
        /// </summary>
        protected virtual ICmsContextService ICmsContextService
        {
            get
            {
                return _iCmsContextService ?? (_iCmsContextService = ServiceFactory.CreateCmsContextService());
            }
        }

        /// <summary>
        /// Gets the template manager.
        /// </summary>
        protected virtual TreeManager<T> TreeManager
        {
            get { return _treeManager ?? (_treeManager = TreeManagerFactory<T>.GetManager(this)); }
        }

        /// <summary>
        /// Gets the template id.
        /// </summary>
        protected virtual string TemplateId
        {
            get
            {
                return ClientID + "_template";
            }
        }

        /// <summary>
        /// Renders the list of tree-hierarchical items (as passed in to the DataSource)
        /// </summary>
        /// <param name="obj">The obj.</param>
        /// <exception cref="System.InvalidOperationException">AddParsedSubObject must be overridden in TreeBase-subclass (to map the declarative data to the proper tree data type)</exception>
        protected override void AddParsedSubObject(object obj)
        {
            // Declarative child content must be mapped to type T by the derived class; the base
            // type rejects it.
            throw new InvalidOperationException("AddParsedSubObject must be overridden in TreeBase-subclass (to map the declarative data to the proper tree data type)");
        }
        #endregion

        #region protected - Protected - actual rendering of derived control/implementations
        /// <summary>
        /// Overrides Control.OnPreRender and ensures the tree is rendered.
        /// </summary>
        /// <param name="e">An <see cref="EventArgs"/> object that contains the event data.</param>
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            RenderTree();
        }

        /// <summary>
        /// Tries to make use of automatic data bind (handles cases where DataSource is not set but data source items were added declaratively to this tree object)
        /// </summary>
        protected virtual void TryToDataBind()
        {
            // Binds when DataBind was called, or when child controls exist and no bind has run
            // yet; the template added by InitializeTemplate also counts as a child control.
            if (_externalDataBindPending || (!_hasDataBound && Controls.Count > 0))
            {
                InternalDataBind();
            }
        }

        /// <summary>
        /// Renders the tree's server-rendered portion of content (the contentn to be rendered on the server-side)
        /// </summary>
        /// <param name="serializeTree">Should the tree be serialized?  Skip this top save as step.</param>
        protected virtual void RenderTree(bool serializeTree = true)
        {
            // Runs at most once per data bind; _hasRun is reset only by InternalDataBind, so a
            // later PreRender after a postback event does not render again.
            if (Visible && !_hasRun && Template != null)
            {
                // The manager obtains its data through GetData, so data binding and source
                // discovery happen inside this call.
                TreeManager.RenderTree();
                SetItemsProperties(Items);
                OnItemDataBindingEvent(Items);
                _hasRun = true;

                // RaisePostBackEvent passes false here and serializes only after the event has
                // been handled.
                if (serializeTree)
                {
                    SerializeTree();
                }
            }
        }

        /// <summary>
        /// Override to modify settings after Data Bind is called and everything has run
        /// </summary>
        protected virtual void SetItemsProperties(TreeNodeCollection items)
        {
        }

        /// <summary>
        /// Saves ui state (all parts required to restore the tree to its current state) - UI state could be in a hidden field, session, or serialized on the page.
        /// </summary>
        protected virtual void SerializeTree()
        {
            if (Visible && Template != null)
            {
                OnPreSerializeDataEvent(Items);
                Template.SerializeData(Items, false);
            }
        }
        #endregion

        #region Protected - Protected Virtual Methods, mostly to allow control of post-postback modification of data

        /// <summary>
        /// This derived classes that do not support modifying the collection after round trip will throw a NOT SUPPORTED exception
        /// </summary>
        protected virtual bool RefreshPostedDataSupported
        {
            get { return false; }
        }

        /// <summary>
        /// WebTreeControl, winOpener and some other derived classes that do not support modifying the collection after round trip will throw a NOT SUPPORTED exception
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public virtual void RefreshPostedData()
        {
            // Does nothing unless the derived class reports support, the page enabled the feature
            // and there is data to refresh; an empty tree is left as is.
            if (RefreshPostedDataSupported && RefreshPostedDataEnabled && Items != null && Items.Count > 0)
            {
                var countTable = GetCountPerContainer(Items);
                countTable = ConvertCountTableToPageTable(countTable);
                // Captures each node's posted Action, Selected and Expanded state by id before the
                // collection is replaced; the first occurrence wins if an id repeats.
                var posted = new Dictionary<string, PostedTreeNode>();

                foreach (var newItem in ItemsFlatList)
                {
                    if (!posted.ContainsKey(newItem.Id))
                    {
                        posted.Add(newItem.Id, new PostedTreeNode(newItem));
                    }
                }

                // Paging is cleared so the reload is driven only by the per-container page table
                // built above, not by the current page size or depth.
                PageSize = 0;
                PageDepth = 0;

                // Assigning Items does not reset ItemsFlatList; the flat list read in the next
                // loop is the one set by the visitor during reload, or the earlier cached list if
                // none was set.
                Items = GetData(RootId, countTable);

                // Nodes that are new since the postback have no posted entry and keep whatever
                // state the reload gave them.
                foreach (var newItem in ItemsFlatList)
                {
                    if (posted.ContainsKey(newItem.Id))
                    {
                        newItem.Action = posted[newItem.Id].Action;
                        newItem.Selected = posted[newItem.Id].Selected;
                        newItem.Expanded = posted[newItem.Id].Expanded;
                    }
                }
            }
        }

        /// <summary>
        /// Gets the count per container used for update (used for article list update, but gives you new _items inserted since last request)
        /// </summary>
        /// <param name="items">The items.</param>
        /// <param name="countTable">The count table.</param>
        /// <returns></returns>
        protected Dictionary<string, int> GetCountPerContainer(TreeNodeCollection items, Dictionary<string, int> countTable = null)
        {
            countTable = countTable ?? new Dictionary<string, int>();

            foreach (ITreeNode node in items)
            {
                // Nodes flagged More are paging placeholders, so they and anything under them are
                // not counted as real children of their parent.
                if (!node.More)
                {

                    // Counts are keyed by parent id, so root-level nodes with no ParentId add
                    // nothing; duplicates of the same node under one parent are counted twice.
                    if (!String.IsNullOrEmpty(node.ParentId))
                    {
                        if (!countTable.ContainsKey(node.ParentId))
                        {
                            countTable.Add(node.ParentId, 0);
                        }
                        countTable[node.ParentId] = countTable[node.ParentId] + 1;
                    }
                    if (node.Items != null && node.Items.Count > 0)
                    {
                        GetCountPerContainer(node.Items, countTable);
                    }
                }
            }

            return countTable;
        }

        /// <summary>
        /// Newly created type method to deal with templates that report 'counts' per node (processor/manager gives counts back)
        /// </summary>
        /// <param name="countTable">The count table.</param>
        /// <returns></returns>
        protected Dictionary<string, int> ConvertCountTableToPageTable(Dictionary<string, int> countTable)
        {
            // Iterates over a copy because the loop writes back into the same dictionary, which
            // would otherwise invalidate the enumerator.
            foreach (var pair in countTable.ToList())
            {
                var currentPageSize = pair.Value;
                // Containers with a zero count keep zero; only containers that actually had
                // children are converted.
                if (currentPageSize > 0)
                {
                    if (PageSize > 0)
                    {
                        // Rounds each container's count up to a whole number of pages so the
                        // reload returns at least as many children as were shown. Example: 7
                        // children with PageSize 5 gives 5 * ceil(7 / 5.0) = 10.
                        currentPageSize = PageSize * (int)Math.Ceiling((double)currentPageSize / (double)PageSize);
                    }
                    else
                    {
                        // With no paging every container that had children gets int.MaxValue, so
                        // the reload is not limited for that container.
                        currentPageSize = int.MaxValue;
                    }
                    countTable[pair.Key] = currentPageSize;
                }
            }
            return countTable;
        }
        #endregion

        #region protected - Protected - Data Retrieval Methods

        /// <summary>
        /// The manager calls this method to get the data
        /// </summary>
        /// <returns></returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public TreeNodeCollection GetData()
        {
            TryToDataBind();

            // Data Source Determination Needed if DataBind was not called externally - Declarative - Automatic
            if (DataSource == null)
            {
                // Data Source #1 - Postbacks (serialized)
                if (IsPostBack && Template != null)
                {
                    // On postback the template's serialized state is the first choice, so the tree
                    // is restored without fetching it again.
                    DataSource = Template.GetDeSerializedData();
                }

                // Data Source #2 - GetData Derived Classes

                if (!(DataSource is TreeNodeCollection) || (DataSource as TreeNodeCollection).Count == 0)
                {
                    long id;
                    // A RootId that is missing, not numeric or negative skips the fetch and leaves
                    // DataSource as it was.
                    if (!string.IsNullOrEmpty(RootId) && long.TryParse(RootId, out id) && id >= 0)
                    {
                        var criteria = new TreeCriteria(id);
                        criteria.TreePagingInfo.Depth = PageDepth;
                        criteria.TreePagingInfo.CurrentPage= PageNumber;
                        criteria.TreePagingInfo.RecordsPerPage = PageSize;
                        DataSource = GetData(criteria);
                    }
                }
            }

            // Data Source Discovery Complete

            if (DataSource is TreeNodeCollection) return DataSource as TreeNodeCollection;
            // A single node is wrapped in a one-item collection so callers always receive a
            // collection.
            if (DataSource is ITreeNode)
            {
                TreeNodeCollection retVal = new TreeNodeCollection();
                retVal.Add(DataSource as ITreeNode);
                return retVal;
            }

            // Only sequences of reference types match IEnumerable<object> through covariance;
            // elements that are not ITreeNode are skipped, and an empty or all-foreign sequence
            // yields an empty collection rather than null.
            if (DataSource is IEnumerable<object>)
            {
                TreeNodeCollection retVal = new TreeNodeCollection();
                var enumerator = (DataSource as IEnumerable<object>).GetEnumerator();
                // Reset is called directly on the enumerator; iterator-generated enumerators throw
                // NotSupportedException from Reset.
                enumerator.Reset();
                while (enumerator.MoveNext())
                {
                    if (enumerator.Current is ITreeNode)
                    {
                        retVal.Add(enumerator.Current as ITreeNode);
                    }
                }

                return retVal;
            }

            // Reached only when the source is of an unsupported type or null, so this always
            // returns null.
            return (DataSource is TreeNodeCollection) ? DataSource as TreeNodeCollection : null;
        }

        /// <summary>
        /// Gets the data.
        /// </summary>
        /// <param name="treeCriteria">The tree criteria.</param>
        /// <returns></returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public virtual TreeNodeCollection GetData(TreeCriteria treeCriteria)
        {
            return null;
        }

        /// <summary>
        /// Gets the data.
        /// </summary>
        /// <param name="rootId">The root id.</param>
        /// <param name="countTable">The count table.</param>
        /// <returns></returns>
        protected virtual TreeNodeCollection GetData(string rootId, Dictionary<string, int> countTable)
        {
            return null;
        }
        #endregion

        #region protected - Protected - Data Transposition Methods

        /// <summary>
        /// Initializes the data visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        /// <param name="treeCriteria">The tree criteria.</param>
        protected void InitializeDataVisitor(CmsDataVisitorBase<T> visitor, TreeCriteria treeCriteria = null)
        {
            if (visitor != null)
            {
                visitor.RootId = RootId;
                if (treeCriteria != null)
                {
                    // StartId and PageNumber are set only when criteria are supplied; otherwise
                    // the visitor keeps its own defaults for them.
                    visitor.StartId = treeCriteria.Id.ToString();
                    visitor.PageNumber = treeCriteria.TreePagingInfo.CurrentPage;
                }
                visitor.LevelOffSet = LevelOffSet;
                visitor.PageDepth = PageDepth;
                visitor.PageSize = PageSize;
                visitor.IncludeRoot = ShowRoot;
                visitor.SelectionMode = SelectionMode;
                // Uses "more..." as the paging link text when none is set.
                visitor.PagingText = (PagingText ?? "more...");
                visitor.Path = Path;

                // The tree's flat list and lookup tables are replaced with the visitor's
                // collections, so GetNode and the other lookups reflect the data the visitor
                // builds.
                ItemsFlatList = visitor.FlatList;
                ItemsLookupTable = visitor.LookupTable;
                ItemsPathLookupTable = visitor.PathLookupTable;
            }
        }
        #endregion

        #region protected - Protected - used internally for implementation
        /// <summary>
        /// Gets the click library event reference.
        /// </summary>
        protected virtual string GetClickPostBackEventReference()
        {
            // The "click" argument tells the postback handler which kind of event was triggered;
            // validation settings follow CausesValidation and ValidationGroup.
            var postbackOptions = new PostBackOptions(this)
            {
                Argument = "click",
                ClientSubmit = true,
                PerformValidation = CausesValidation,
                ValidationGroup = ValidationGroup
            };

            return Page.ClientScript.GetPostBackEventReference(postbackOptions);
        }

        /// <summary>
        /// Gets the command library event reference.
        /// </summary>
        protected virtual string GetCommandPostBackEventReference()
        {
            var postbackOptions = new PostBackOptions(this)
            {
                Argument = "command",
                ClientSubmit = true,
                PerformValidation = CausesValidation,
                ValidationGroup = ValidationGroup
            };

            return Page.ClientScript.GetPostBackEventReference(postbackOptions);
        }

        /// <summary>
        /// Gets the html text writer tag.
        /// </summary>
        protected override HtmlTextWriterTag TagKey
        {
            get { return HtmlTextWriterTag.Div; }
        }
        #endregion
        #endregion

        #region implementations
        #region IGenericDataTreeControl

        /// <summary>
        /// Raises the AJAX callback event
        /// </summary>
        /// <param name="eventArgument">The event argument.</param>
        public virtual void RaiseCallbackEvent(string eventArgument)
        {
            var myCallbackEventArgs = new TreeAjaxCallbackEventArgs(eventArgument);
            OnCallback(myCallbackEventArgs);

            // A Callback subscriber can set AbortDefaultProcessing to handle the request itself
            // and keep the manager from acting on it.
            if (!myCallbackEventArgs.AbortDefaultProcessing)
            {
                TreeManager.HandleCallback(eventArgument);
            }
            // The item and pre-serialize events are raised even when a handler aborted default
            // processing, so subscribers always see the callback's items.
            OnItemDataBindingEvent(Items);
            OnPreSerializeDataEvent(Items);
        }

        /// <summary>
        /// Gets the callback result.
        /// </summary>
        public virtual string GetCallbackResult()
        {
            // The fixed prefix lets the client recognize the start of the serialized packet; with
            // no template only the prefix is returned.
            return "JALLAVIK_PACKET_START|" + ((Template != null) ? Template.SerializeData(Items, true) : null);
        }

        /// <summary>
        /// Raises the post back event.
        /// </summary>
        /// <param name="eventArgument">The event argument.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public virtual void RaisePostBackEvent(string eventArgument)
        {
            // Builds the tree without serializing it, so the manager sees loaded data when it
            // handles the event; serialization happens once afterwards, so the saved state
            // includes changes the event made.
            RenderTree(false);

            // Validation runs before the manager acts on the event, so handlers can check page
            // validity.
            if (CausesValidation)
            {
                Page.Validate(ValidationGroup);
            }

            TreeManager.RaisePostBackEvent(eventArgument);
            SerializeTree();
        }

        /// <summary>
        /// Gets or sets the access key.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string AccessKey
        {
            get
            {
                return base.AccessKey;
            }
            set
            {
                base.AccessKey = value;
            }
        }

        /// <summary>
        /// hides / changes return type
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [DefaultValue(ClientIDMode.Predictable)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override ClientIDMode ClientIDMode
        {
            // Always reports Predictable whatever was set, which keeps TemplateId and client ids
            // stable.
            get { return ClientIDMode.Predictable;}
            set { base.ClientIDMode = value; }
        }

        /// <summary>
        /// Gets or sets the tab index.
        /// </summary>
        [Browsable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override short TabIndex
        {
            get { return base.TabIndex; }
            set { base.TabIndex = value; }
        }

        /// <summary>
        /// Gets or sets the color of the back.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Color BackColor
        {
            get
            {
                return base.BackColor;
            }
            set
            {
                base.BackColor = value;
            }
        }

        /// <summary>
        /// Gets or sets the color of the border.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Color BorderColor
        {
            get
            {
                return base.BorderColor;
            }
            set
            {
                base.BorderColor = value;
            }
        }

        /// <summary>
        /// Gets or sets the border style.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override BorderStyle BorderStyle
        {
            get
            {
                return base.BorderStyle;
            }
            set
            {
                base.BorderStyle = value;
            }
        }

        /// <summary>
        /// Gets or sets the width of the border.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Unit BorderWidth
        {
            get
            {
                return base.BorderWidth;
            }
            set
            {
                base.BorderWidth = value;
            }
        }

        /// <summary>
        /// Gets the font.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override FontInfo Font
        {
            get
            {
                return base.Font;
            }
        }

        /// <summary>
        /// Gets or sets the color of the fore.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Color ForeColor
        {
            get
            {
                return base.ForeColor;
            }
            set
            {
                base.ForeColor = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [enable theming].
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override bool EnableTheming
        {
            get
            {
                return base.EnableTheming;
            }
            set
            {
                base.EnableTheming = value;
            }
        }

        /// <summary>
        /// Gets or sets the skin ID.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string SkinID
        {
            get
            {
                return base.SkinID;
            }
            set
            {
                base.SkinID = value;
            }
        }

        /// <summary>
        /// Gets or sets the tool tip.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string ToolTip
        {
            get
            {
                return base.ToolTip;
            }
            set
            {
                base.ToolTip = value;
            }
        }

        /// <summary>
        /// Gets or sets the height.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)] 
        public override Unit Height
        {
            get
            {
                return base.Height;
            }
            set
            {
                base.Height = value;
            }
        }

        /// <summary>
        /// Gets or sets the width.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [ObsoleteAttribute("Not supported!", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Unit Width
        {
            get
            {
                return base.Width;
            }
            set
            {
                base.Width = value;
            }
        }
    }
    #endregion

    #endregion
}
