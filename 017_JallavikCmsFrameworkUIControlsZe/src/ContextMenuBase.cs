/*
 * Builds a nested menu from the tree of nodes in Items, rendering each level through a list
 * template and an item template loaded from .ascx paths. OnInit supplies default templates that
 * load those files, and OnLoad binds the menu when it has nodes and no children yet. Binding sorts
 * nodes by Rank and raises NodeCreated, which can skip a node. It then instantiates the item
 * template for each node, and for nodes with children it adds a nested ContextMenuBase that shares
 * the templates, paths and handlers. NodeBound fires before each item is bound, and the control
 * renders no wrapper tag of its own.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Web.Compilation;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Utilities;
using Items = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A context menu on steroids
    /// </summary>
    [ToolboxItem(false)]
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [ParseChildren(ChildrenAsProperties = true)]
    public class ContextMenuBase : CompositeDataBoundControl
    {
        #region Events

        /// <summary>
        /// Key for the NodeCreated handlers in the control's Events list; it is static, so every
        /// instance looks up the same key.
        /// </summary>
        private static readonly object NodeCreatedEvent = new object();

        /// <summary>
        /// Handlers live in Events rather than in a field, which lets nested menus built during
        /// binding copy them from the root.
        /// </summary>
        [Category("Behavior"), Description("DataControls_OnNodeCreated")]
        public event ContextMenuBaseEventHandler NodeCreated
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
        /// Returns the combined NodeCreated delegate, or null when none is attached; OnNodeCreated
        /// and the nested-menu wiring both read it.
        /// </summary>
        internal ContextMenuBaseEventHandler NodeCreatedEventHandler
        {
            get
            {
                return (ContextMenuBaseEventHandler)Events[NodeCreatedEvent];
            }
        }
     
        /// <summary>
        /// Raised for each node before its item template is instantiated; if a handler clears
        /// ProcessNode on the args, binding skips the node entirely.
        /// </summary>
        protected virtual void OnNodeCreated(ContextMenuBaseEventArgs e)
        {
            var handler = NodeCreatedEventHandler;

            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Key for the NodeBound handlers, kept in Events in the same way as NodeCreated.
        /// </summary>
        private static readonly object NodeDataBoundEvent = new object();

        [Category("Behavior"), Description("DataControls_OnNodeDataBound")]
        public event ContextMenuBaseEventHandler NodeBound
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

        internal ContextMenuBaseEventHandler NodeDataBoundEventHandler
        {
            get
            {
                return (ContextMenuBaseEventHandler)Events[NodeDataBoundEvent];
            }
        }

        /// <summary>
        /// Raised after the node becomes the placeholder's DataItem and before that placeholder is
        /// bound, with the same args object that NodeCreated received.
        /// </summary>
        protected virtual void OnNodeDataBound(ContextMenuBaseEventArgs e)
        {
            var handler = NodeDataBoundEventHandler;

            if (handler != null)
                handler(this, e);
        }

        #endregion

        public ContextMenuBase()
        {
            
        }

        /// <summary>
        /// Maps DataSource onto Items; a value that is not a NodeCollection fails the cast and
        /// throws, while null is accepted and Items is recreated empty on the next read.
        /// </summary>
        public override object DataSource 
        {
            get { return Items; }
            set { Items = (Items.NodeCollection) value; }
        }

        private Items.NodeCollection _items;
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public virtual Items.NodeCollection Items
        {
            get 
            {
                // Created lazily, so Items never returns null, even after being set to null.
                return _items ?? (_items = new Items.NodeCollection());
            }
            set { _items = value; }
        }

        /// <summary>
        /// When markup leaves this unset, OnInit replaces it with a builder that loads
        /// ItemTemplatePath.
        /// </summary>
        [Browsable(false),
        DefaultValue(null),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
        PersistenceMode(PersistenceMode.InnerProperty)]
        public ITemplate ItemTemplate { get; set; }

        private ITemplate _internalItemTemplate;
        private string _itemTemplatePath;
        public string ItemTemplatePath
        {
            // With no explicit path, the default is rebuilt from the CMS context's
            // ServerControlTemplatePath on each read.
            get { return _itemTemplatePath ?? string.Format("{0}/ZenteTo/ContextMenuBase/ItemTemplate.ascx", ServiceFactory.CreateCmsContextService().ServerControlTemplatePath); }
            set { _itemTemplatePath = value; }
        }

        [Browsable(false),
        DefaultValue(null),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
        TemplateInstance(TemplateInstance.Multiple),
        PersistenceMode(PersistenceMode.InnerProperty)]
        public ITemplate ListTemplate { get; set; }

        private ITemplate _internalListTemplate;
        private string _listTemplatePath;
        public string ListTemplatePath
        {
            get { return _listTemplatePath ?? string.Format("{0}/ZenteTo/ContextMenuBase/ListTemplate.ascx", ServiceFactory.CreateCmsContextService().ServerControlTemplatePath); }
            set { _listTemplatePath = value; }
        }

        /// <summary>
        /// Binding happens only when there are nodes, no child controls exist yet and the control
        /// is visible, so a menu that already built its children is not bound again here.
        /// </summary>
        private void LateDataBound()
        {
            if (this.Items.Count > 0 && Controls.Count == 0 && this.Visible)
            {
                DataBind();
            }
        }

        protected override void OnInit(EventArgs e)
        {
            // Templates given in markup take priority. Otherwise each InstantiateIn call runs
            // BuildItemTemplate or BuildListTemplate, which loads the .ascx and records it in the
            // matching internal field.
            ItemTemplate = ItemTemplate ?? new CompiledTemplateBuilder(BuildItemTemplate);
            ListTemplate = ListTemplate ?? new CompiledTemplateBuilder(BuildListTemplate);

            base.OnInit(e);
        }

        protected override void OnLoad(EventArgs e)
        {
            this.LateDataBound();
            base.OnLoad(e);
        }

        /// <summary>
        /// Runs CreateChildControls once; the flag is set in finally, so a build that throws is not
        /// retried on a later call.
        /// </summary>
        protected virtual void EnsureChildControls()
        {
            if (!ChildControlsCreated)
            {
                try
                {
                    CreateChildControls();
                }
                finally
                {
                    ChildControlsCreated = true;
                }
            }
        }

        protected override int CreateChildControls(IEnumerable dataSource, bool dataBinding)
        {
            var count = 0;
            // Builds only during data binding; a call with dataBinding false adds nothing and
            // returns 0.
            if (dataBinding)
            {
                if (Items != null && Items.Any())
                {
                    // Clearing first keeps a repeated DataBind from adding a second copy of the
                    // menu.
                    Controls.Clear();

                    var listTemplate = new PlaceHolder();

                    ListTemplate.InstantiateIn(listTemplate);

                    Controls.Add(listTemplate);

                    // If no list placeholder is found, the list template remains but no items are
                    // added and 0 is returned.
                    var pl = this.FindPlaceHolder(this._internalListTemplate, listTemplate, "listPlaceholder") as PlaceHolder;

                    if (pl == null)
                        return count;

                    // OrderBy is stable, so nodes with equal Rank keep their collection order.
                    var sortedItems = Items.Select(n => n).OrderBy(n => n.Rank).ToList();
					
                    foreach (var item in sortedItems)
                    {
                        var eventArgs = new ContextMenuBaseEventArgs(item);

                        OnNodeCreated(eventArgs);

                        if (!eventArgs.ProcessNode)
                            continue;

                        // count rises only for kept nodes, so IDs have no gaps. With three nodes
                        // and the second skipped, the kept ones get ClientID + "ph0" and ClientID
                        // + "ph1".
                        var placeholderControl = new PlaceHolderControl { ID = ClientID + "ph" + count++ };

						pl.Controls.Add(placeholderControl);
                        
                        ItemTemplate.InstantiateIn(placeholderControl);

                        if (item.Items.Any())
                        {
                            var itemTemplate = FindPlaceHolder(this._internalItemTemplate, placeholderControl, "itemPlaceholder") as PlaceHolderControl;

                            if (itemTemplate != null)
                            {
                                // Walks up from the item placeholder's parent to find this menu.
                                // If the walk stops at a control that is not this menu, mass is
                                // null and no submenu is added.
                                var mass = FindContextMenuBaseRoot(itemTemplate.Parent) as ContextMenuBase;

                                if (mass != null)
                                {
                                    // The nested menu reuses the root's templates and paths, so
                                    // every level renders the same way. Its ID uses count after
                                    // the increment, for example Context_Menu_Base1 for the first
                                    // kept node.
                                    var cxt = new ContextMenuBase
                                    {
                                        ID = "Context_Menu_Base" + count.ToString(),
                                        Items = item.Items,
                                        ItemTemplate = mass.ItemTemplate,
                                        ItemTemplatePath = mass.ItemTemplatePath,
                                        ListTemplate = mass.ListTemplate,
                                        ListTemplatePath = mass.ListTemplatePath
                                    };

                                    // Copying the handlers makes NodeCreated and NodeBound fire
                                    // for nodes at every depth.
                                    if (mass.NodeCreatedEventHandler != null) cxt.NodeCreated += mass.NodeCreatedEventHandler;

                                    if (mass.NodeDataBoundEventHandler != null) cxt.NodeBound += mass.NodeDataBoundEventHandler;

                                    itemTemplate.Controls.Add(cxt);
                                }
                            }
                        }
                        
                        // DataItem is set here so that it is already in place when NodeBound runs
                        // and when the placeholder binds.
                        placeholderControl.DataItem = item;

                        OnNodeDataBound(eventArgs);

                        // Binding the placeholder last also binds the nested menu added beneath
                        // it, because DataBind recurses into child controls.
                        placeholderControl.DataBind();
                    }
                }
            }

			// Returns the number of nodes kept, or 0 when nothing was bound.
			return count;
        }

        /// <summary>
        /// Walks up the parents of a control to find this ContextMenuBase or the topmost control below the form
        /// </summary>
        /// <param name="control"></param>
        /// <returns></returns>
        protected virtual Control FindContextMenuBaseRoot(Control control)
        {
            var cnmu = control as ContextMenuBase;

            // Matches on UniqueID rather than on the object reference.
            if (cnmu != null && cnmu.UniqueID == UniqueID)
                return control;

            // Stops at the top of the tree or just below the form and returns that control, which
            // may not be a menu at all.
            if (control.Parent == null || control.Parent.GetType() == typeof(HtmlForm))
                return control;

            return FindContextMenuBaseRoot(control.Parent);
        }

        private void BuildListTemplate(Control container)
        {
            // The as-cast leaves the internal field null when the loaded control is not an
            // ITemplate; FindPlaceHolder then falls back to searching by ID.
            this._internalListTemplate = LoadTemplate(this.ListTemplatePath, container) as ITemplate;
        }

        private void BuildItemTemplate(Control container)
        {
            this._internalItemTemplate = LoadTemplate(this.ItemTemplatePath, container) as ITemplate;
        }

        /// <summary>
        /// Creates the control at the virtual path through BuildManager. A null or empty path
        /// throws ArgumentNullException, and the control is added to the container only when both
        /// exist.
        /// </summary>
        private Control LoadTemplate(string templatePath, Control container = null)
		{
            if (string.IsNullOrEmpty(templatePath))
                throw new ArgumentNullException("templatePath", "Invalid Template Path");

            var control = BuildManager.CreateInstanceFromVirtualPath(templatePath, typeof(Control)) as Control;

            if (control != null && container != null)
                container.Controls.Add(control);

            return control;
        }

        /// <summary>
        /// Prefers the placeholder exposed by a template that implements IPlaceHolder; otherwise it
        /// calls ControlUtilities.FindControl with the given ID, starting at control.
        /// </summary>
        private Control FindPlaceHolder(ITemplate iTemplate, Control control, string id)
        {
            var ctrlr = iTemplate as IPlaceHolder;

            return ctrlr != null ? ctrlr.PlaceHolder : ControlUtilities.FindControl(control, id);
        }

        /// <summary>
        /// Writing nothing for the begin and end tags means the menu emits only its children, with
        /// no wrapper element.
        /// </summary>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            writer.Write(string.Empty);
        }

        public override void RenderEndTag(HtmlTextWriter writer)
        {
            writer.Write(string.Empty);
        }
    }
}
