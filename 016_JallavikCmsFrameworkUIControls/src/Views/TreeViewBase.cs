using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Web.Compilation;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Utilities;
using Jallavik.Cms.Framework.UI.Tree;
using Control = System.Web.UI.Control;
using WebControls = System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.Views
{
    /// <summary>
    /// Category: Server Control
    /// Control Type: TreeView
    /// </summary>
    [System.Web.UI.ParseChildren(ChildrenAsProperties = true)]
    public abstract class TreeViewBase<TC, TM> : MVC.BaseView<TC, TM> where TC : class, Jallavik.Cms.Framework.UI.MVC.IController<TM> where TM : class
    {
        /// <summary>
        /// Keys for the control's Events handler list; one static object per event, so lookups
        /// compare by reference and every instance shares the same keys.
        /// </summary>
        private static readonly object NodeCreatedEvent = new object();
        private static readonly object NodeDataBoundEvent = new object();
        private static readonly object ListCreatedEvent = new object();
        private static readonly object ListDataBoundEvent = new object();

        /// <summary>
        /// Both template paths default to the shared TreeView templates under the CMS server
        /// control template root; subclasses may overwrite them in their own constructors, which
        /// run after this one.
        /// </summary>
        public TreeViewBase()
        {
            String serverControlPath = ServiceFactory.CreateCmsContextService().ServerControlTemplatePath;

            this.ItemTemplatePath = String.Format("{0}/ZenteTo/TreeView/ItemTemplate.ascx", serverControlPath);
            this.ListTemplatePath = String.Format("{0}/ZenteTo/TreeView/ListTemplate.ascx", serverControlPath);
        }

        /// <summary>
        /// Creates the view used to render a nested level of the tree
        /// </summary>
        protected abstract TreeViewBase<TC, TM> CreateTreeView();

        #region Declarations
        // Constants
        private const String subMenuType = "submenu";

        private TreeNodeCollection _items;

        private ITreeNode _parentNode;

        private List<Jallavik.Cms.Organization.MenuBaseData> _menuList;
        #endregion

        #region ZenteTo methods

        /// <summary>
        /// Data source for the view.
        /// </summary>
        public override object DataSource
        {
            get { return this.Items; }
            set { this.Items = (TreeNodeCollection)value; }
        }
        #endregion

        /// <summary>
        /// Determines if the view is being nested within itself
        /// </summary>
        public bool NestedView { get; set; }

        /// <summary>
        /// Gets or sets the Nodes that comprise the TreeView
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public virtual TreeNodeCollection Items
        {
            get
            {
                return this._items ?? (this._items = new TreeNodeCollection());
            }
            set
            {
                this._items = value;
            }
        }


        /// <summary>
        /// Gets or sets the Nodes that comprise the TreeView
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public virtual List<Jallavik.Cms.Organization.MenuBaseData> MenuList
        {
            get
            {
                return this._menuList ?? (this._menuList = new List<Jallavik.Cms.Organization.MenuBaseData>());
            }
            set
            {
                this._menuList = value;
            }
        }


        /// <summary>
        /// Gets or sets a Parent Node that has a collection of children Nodes that comprise the TreeView
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public virtual ITreeNode ParentNode
        {
            get
            {
                return this._parentNode ?? (this._parentNode = new ZenteTo.TreeNode());
            }
            set
            {
                this._parentNode = value;
            }
        }


        /// <summary>
        /// Used to define how an item of data is displayed in the view
        /// </summary>
        [DefaultValue(null)
        , PersistenceMode(PersistenceMode.InnerProperty)
        , DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)
        , Browsable(false)]
        public ITemplate ItemTemplate
        {
            get;
            set;
        }

        /// <summary>
        /// Path to the template used to render item content
        /// </summary>
        public String ItemTemplatePath
        {
            get;
            set;
        }


        /// <summary>
        /// Used to define how the list of items is displayed in the view
        /// </summary>
        [DefaultValue(null)
        , PersistenceMode(PersistenceMode.InnerProperty)
        , DesignerSerializationVisibility(DesignerSerializationVisibility.Content)
        , TemplateInstance(TemplateInstance.Multiple)
        , Browsable(false)]
        public ITemplate ListTemplate
        {
            get;
            set;
        }

        /// <summary>
        /// Path to the template used to render the list display
        /// </summary>
        public String ListTemplatePath
        {
            get;
            set;
        }

        /// <summary>
        /// Used to define how the view is displayed in the designer.
        /// </summary>
        [Browsable(false)
        , EditorBrowsable(EditorBrowsableState.Never)]
        internal ITemplate ModelTemplate
        {
            get;
            set;
        }


        #region EVENTS


        /// <summary>
        /// An event that is raised when a node item is initialized
        /// </summary>
        [Category("Behavior")
        , Description("DataControls_OnNodeCreated")]
        public event TreeViewEventHandler NodeCreated
        {
            add
            {
                Events.AddHandler(NodeCreatedEvent, value);
            }
            remove
            {
                Events.RemoveHandler(NodeCreatedEvent, value);
            }
        }

        /// <summary>
        /// An event that is raised the first time the list is initialized
        /// </summary>
        [Category("Behavior")
        , Description("DataControls_OnListCreated")]
        public event TreeViewEventHandler ListCreated
        {
            add
            {
                Events.AddHandler(ListCreatedEvent, value);
            }
            remove
            {
                Events.RemoveHandler(ListCreatedEvent, value);
            }
        }


        /// <summary>
        /// An event that is raised when a node item has been data bound
        /// </summary>
        [Category("Behavior")
        , Description("DataControls_OnNodeDataBound")]
        public event TreeViewEventHandler NodeBound
        {
            add
            {
                 Events.AddHandler(NodeDataBoundEvent, value);
            }
            remove
            {
                 Events.RemoveHandler(NodeDataBoundEvent, value);
            }
        }

        /// <summary>
        /// An event that is raised when the first list has been data bound
        /// </summary>
        [Category("Behavior")
        , Description("DataControls_OnListBound")]
        public event TreeViewEventHandler ListBound
        {
            add
            {
                Events.AddHandler(ListDataBoundEvent, value);
            }
            remove
            {
                 Events.RemoveHandler(ListDataBoundEvent, value);
            }
        }
        
        /// <summary>
        /// Raises the <see cref="E:NodeCreated"/>  event.
        /// </summary>
        /// <param name="e">The <see cref="TreeViewEventArgs"/> instance containing the event data.</param>
        protected virtual void OnNodeCreated(TreeViewEventArgs e)
        {
            var handler = this.NodeCreatedEventHandler;
            if (handler == null)
            {
                return;
            }
            handler(this, e);
        }

        /// <summary>
        /// Raises the <see cref="ListCreated"/> event.
        /// </summary>
        /// <param name="e">The <see cref="TreeViewEventArgs"/> instance containing the event data.</param>
        protected virtual void OnListTemplateCreated(TreeViewEventArgs e)
        {
            var handler = this.ListCreatedEventHandler;
            if (handler == null)
            {
                return;
            }
            handler(this, e);
        }
     

        /// <summary>
        /// Provides a reference to <see cref="ListCreated"/> event's <see cref="TreeViewEventHandler"/> delegate
        /// </summary>
        internal TreeViewEventHandler ListCreatedEventHandler
        {
            get
            {
                return (TreeViewEventHandler)this.Events[ListCreatedEvent];
            }
        }
        
        /// <summary>
        /// Provides a reference to <see cref="NodeCreated"/> event's <see cref="TreeViewEventHandler"/> delegate
        /// </summary>
        internal TreeViewEventHandler NodeCreatedEventHandler
        {
            get
            {
                return (TreeViewEventHandler)this.Events[NodeCreatedEvent];
            }
        }

        /// <summary>
        /// Raises the <see cref="NodeBound" /> event.
        /// </summary>
        /// <param name="e">The <see cref="TreeViewEventArgs"/> instance containing the event data.</param>
        protected virtual void OnNodeDataBound(TreeViewEventArgs e)
        {
            var handler = this.NodeDataBoundEventHandler;
            if (handler == null)
            {
                return;
            }
            handler(this, e);
        }


        /// <summary>
        ///  Provides a reference to the <see cref="NodeBound"/> event's <see cref="TreeViewEventHandler"/> delegate
        /// </summary>
        internal TreeViewEventHandler NodeDataBoundEventHandler
        {
            get
            {
                return (TreeViewEventHandler)this.Events[NodeDataBoundEvent];
            }
        }

        /// <summary>
        /// Raises the <see cref="ListBound"/> event.
        /// </summary>
        /// <param name="e">The <see cref="TreeViewEventArgs"/> instance containing the event data.</param>
        protected virtual void OnListDataBound(TreeViewEventArgs e)
        {
            TreeViewEventHandler handler = this.ListDataBoundEventHandler;
            if (handler == null)
            {
                return;
            }
            handler(this, e);
        }

        /// <summary>
        ///  Provides a reference to the <see cref="ListBound"/> event's <see cref="TreeViewEventHandler"/> delegate
        /// </summary>
        internal TreeViewEventHandler ListDataBoundEventHandler
        {
            get
            {
                return (TreeViewEventHandler)this.Events[ListDataBoundEvent];
            }
        }
        #endregion

        /// <summary>
        /// This method will ensure that data-binding occurs even if the rendering methods are overridden.
        /// </summary>
        /// <remarks>
        /// This is here as a work-around to a limitation in UserControls.
        /// Since our page internals rely upon calls to the .DataBind methods, at times we pass Item instances 
        /// around, even if those instance are not themselves part of the .Controls collection.
        /// </remarks>
        private void LateDataBound()
        {
            // Binds only when there are nodes, nothing has been built yet and the control is
            // visible, so an earlier explicit DataBind is not repeated and an empty tree stays
            // empty.
            if (this.Items.Count > 0 && this.Controls.Count == 0 && this.Visible)
            {
                this.DataBind();
            }
        }

        /// <summary>
        /// When the page framework Initializes this control gave it some templates
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            // Fallback templates load the user control at ItemTemplatePath or ListTemplatePath
            // when the page supplies no inline template; the loaded control is kept so its
            // placeholder can be found later.
            this.ItemTemplate = this.ItemTemplate ?? new System.Web.UI.CompiledTemplateBuilder(BuildItemTemplate);
            this.ListTemplate = this.ListTemplate ?? new System.Web.UI.CompiledTemplateBuilder(BuildListTemplate);
         
            // A nested view skips the base initialisation; it receives its nodes, templates and
            // handlers from the enclosing view instead.
            if (!this.NestedView)
            {
                base.OnInit(e);
            }
        }


        /// <summary>
        /// Binding late in OnLoad covers Items set after Init, for example through MenuView.Model.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            this.LateDataBound();

            base.OnLoad(e);
        }

        /// <summary>
        /// Creates the child controls if they have not been created yet
        /// </summary>
        protected virtual void EnsureChildControls()
        {
            if (!this.ChildControlsCreated)
            {
                // ChildControlsCreated is set in finally, so a failing build is not retried on the
                // next call.
                try
                {
                    this.CreateChildControls();
                }
                finally
                {
                    this.ChildControlsCreated = true;
                }
            }
        }

        protected override int CreateChildControls(IEnumerable dataSource, bool dataBinding)
        {
            int count = 0;

            // Nothing is built unless binding with at least one node; an empty Items leaves
            // existing controls in place and returns zero.
            if (dataBinding && this.Items != null && this.Items.Any())
            {
                this.Controls.Clear();
                var container = new WebControls.PlaceHolder();
                
                // create list 
                    // get title and href controls from the list template
                this.ListTemplate.InstantiateIn(container);
                this.Controls.Add(container);

                // Without a listPlaceholder in the list template no items are drawn and zero is
                // returned, though the list template itself stays added.
                var listPlaceholder = this.FindPlaceHolder(this._internalListTemplate, container, "listPlaceholder") as WebControls.PlaceHolder;
                
                if (listPlaceholder == null)
                {
                    return count;
                }

                // Nodes are drawn in ascending Rank; OrderBy is stable, so equal ranks keep their
                // collection order.
                var items = this.Items.Select(n => n).OrderBy(n => n.Rank).ToList();

                // List events go to the first MenuList entry when one exists; otherwise to
                // ParentNode, but only for a nested level (Level above zero with an Id), so the
                // root list raises no list events.
                if (this.MenuList != null && this.MenuList.Any())
                {
                    var menuTreeNode = this.ConvertMenuDataToTreeNode(this.MenuList.FirstOrDefault());
                    var args = new TreeViewEventArgs(menuTreeNode);
                    this.OnListTemplateCreated(args);
                    this.OnListDataBound(args);
                }
                else 
                {
                     
                    if (this.ParentNode != null && !string.IsNullOrEmpty(this.ParentNode.Id) && this.ParentNode.Level>0)
                    {
                        var args = new TreeViewEventArgs(this.ParentNode);
                        this.OnListTemplateCreated(args);
                        this.OnListDataBound(args);
                    }
                }

                foreach (var item in items)
                {
                    // fire Item Template Created Event raised only for the inner empty Item Templates, not for this list menu's lists. 
                    // intent is allowing user to set each item's href tag
					var args = new TreeViewEventArgs(item);
                     // Handlers may clear ProcessNode to skip this node; a skipped node gets no
                     // placeholder, no sub-menu and no NodeBound event, and does not advance
                     // count.
                     this.OnNodeCreated(args);


                    // placeholders hold onto ItemTemplates.
                     if (args.ProcessNode)
                     {
                         var placeholder = new PlaceHolderControl()
                         {
                             ID = this.ClientID + "ph" + count++
                         };
                         listPlaceholder.Controls.Add(placeholder);

                         // Nesting Menu
                         // nested menus are created and placed at each one
                         this.ItemTemplate.InstantiateIn(placeholder);
                         // A sub-menu is built only when the node has children and the item
                         // template exposes an itemPlaceholder.
                         if (item.Items.Any())
                         {
                             var itemPlaceHolder = this.FindPlaceHolder(this._internalItemTemplate, placeholder, "itemPlaceholder") as WebControls.PlaceHolder;
                             if (itemPlaceHolder != null)
                             {
                                 // Walks up to this view, or to the form or the top of the tree,
                                 // so the nested view copies templates and handlers from the view
                                 // that owns the item template.
                                 var parent = this.FindTreeViewRoot(itemPlaceHolder.Parent) as TreeViewBase<TC, TM>;
                                 if (parent != null)
                                 {
                                     // The nested view is a fresh instance of the concrete type
                                     // with this item as ParentNode, so its list events fire for
                                     // this item's children.
                                     var currentView = this.CreateTreeView();
                                     currentView.ID = "Tree_View_Base" + count;
                                     currentView.NestedView = true;
                                     currentView.ParentNode = item;
                                     currentView.Items = item.Items;
                                     currentView.ItemTemplate = parent.ItemTemplate;
                                     currentView.ItemTemplatePath = parent.ItemTemplatePath;
                                     currentView.ListTemplate = parent.ListTemplate;
                                     currentView.ListTemplatePath = parent.ListTemplatePath;
                                     
                                     // Copying the current delegates means handlers attached after
                                     // this point are not seen by nested levels.
                                     if (parent.NodeCreatedEventHandler != null)
                                     {
                                         currentView.NodeCreated += parent.NodeCreatedEventHandler;
                                     }
                                     if (parent.NodeDataBoundEventHandler != null)
                                     {
                                         currentView.NodeBound += parent.NodeDataBoundEventHandler;
                                     }
                                     if (parent.ListCreatedEventHandler != null)
                                     {
                                         currentView.ListCreated += parent.ListCreatedEventHandler;
                                     }
                                     if (parent.ListDataBoundEventHandler != null)
                                     {
                                         currentView.ListBound += parent.ListDataBoundEventHandler;
                                     }
                                     // Look for the id of the  placeholder in the ItemTemplate (ItemTemplatePath)
                                     itemPlaceHolder.Controls.Add(currentView);
                                 }
                             }
                         }

                         // DataItem is set before NodeBound so handlers and template bindings can
                         // read the node; DataBind runs last so the nested view binds after the
                         // handlers ran.
                         placeholder.DataItem = item;
                         // give each list template's controls their corresponding item for data binding
                         // fire Item Template Bound event, only for the inner empty Item Templates, not for this list menu's lists
                         this.OnNodeDataBound(args);

                         // start all the childrens' binds at the end of the event
                         placeholder.DataBind();
                     }
                }
            }
			return count;
        }

        protected virtual Control FindTreeViewRoot(Control control)
        {
            var treeView = control as TreeViewBase<TC, TM>;
            if (treeView != null && treeView.UniqueID == this.UniqueID)
            {
                return control;
            }

            // Stops at the page form or at a control with no parent; the caller then gets a
            // control that may not be a tree view and treats it as absent.
            if (control.Parent == null || control.Parent.GetType() == typeof(System.Web.UI.HtmlControls.HtmlForm))
            {
                return control;
            }
            return this.FindTreeViewRoot(control.Parent);
        }

        private ITemplate _internalItemTemplate;
         private ITemplate _internalListTemplate;

        /// <summary>
        /// Template builders record the loaded control; FindPlaceHolder uses it only if it
        /// implements ITreeViewPlaceHolder, otherwise it searches the container by id.
        /// </summary>
        private void BuildListTemplate(System.Web.UI.Control container)
        {
            this._internalListTemplate = this.LoadTemplate(this.ListTemplatePath, container) as ITemplate;
        }

        private void BuildItemTemplate(System.Web.UI.Control container)
        {
            this._internalItemTemplate = this.LoadTemplate(this.ItemTemplatePath, container) as ITemplate;
        }

        /// <summary>
        /// Loads a user defined tempalte from a user control path
        /// </summary>
        /// <param name="templatePath"></param>
        /// <returns></returns>
        private System.Web.UI.Control LoadTemplate(String templatePath, Control container = null)
        {
            // An empty path throws instead of being ignored, so a template path must always be
            // set.
            if (string.IsNullOrEmpty(templatePath))
            {
                throw new ArgumentNullException("templatePath", "Invalid Template Path");
            }
            var control = BuildManager.CreateInstanceFromVirtualPath(templatePath, typeof(System.Web.UI.Control)) as System.Web.UI.Control;

            if (control != null && container != null)
            {
                container.Controls.Add(control);
            }
            return control;
        }

        private Control FindPlaceHolder(ITemplate iTemplate, Control control, string id)
        {
            var placeholder = iTemplate as ITreeViewPlaceHolder;
            if (placeholder != null)
            { 
                return placeholder.PlaceHolder;
            }
            return ControlUtilities.FindControl(control, id);
        }

        private IMenuTreeNode ConvertMenuDataToTreeNode(Jallavik.Cms.Organization.MenuBaseData menuData)
        {
            var visitor = new MenuBaseDataVisitor();
            var menuTreeNode = visitor.MakeNode(menuData);
            // Menu data nodes are always marked as able to hold children; image and target
            // settings are copied from the menu data.
            menuTreeNode.CanHaveChildren = true;
            menuTreeNode.ImagePath = menuData.ImagePath;
            menuTreeNode.ImageOverride = menuData.ImageOverride;
            menuTreeNode.Target = menuData.Target;
            return menuTreeNode;
        }

        #region Override Define methods

        /// <summary>
        /// No wrapping tag is written; only the templates produce markup.
        /// </summary>
        public override void RenderBeginTag(System.Web.UI.HtmlTextWriter writer)
        {
            writer.Write(string.Empty);
        }

        public override void RenderEndTag(System.Web.UI.HtmlTextWriter writer)
        {
            writer.Write(string.Empty);
        }
        #endregion
    }
}
