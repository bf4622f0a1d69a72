using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using System.ComponentModel;
using Jallavik.Cms.Interfaces.Context;
using System.Web.UI.HtmlControls;
using System.Collections;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo Tabs control.
    /// </summary>
    public abstract class TabsBase : InitializingCompositeWidgetBase, ITabableControl
    {
        internal const string TemplateID = "TabsTemplate";
        internal const string PlaceholderID = "TabsPlaceholder";
        internal const string JavaScriptID = "TabsJavaScriptBlock";
        private const string ServerControlTemplatePath_ViewStateId = "ServerControlTemplatePath";
        private const string Template_ViewStateId = "Template";

        private Control template;

        /// <summary>
        /// Constructor for the tabs class.
        /// </summary>
        public TabsBase()
        {
            Tabs = new Control();
            Options = new TabsOptions();
            ClientEvents = new TabsEvents();
        }

        /// <summary>
        /// Enabled property
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override bool Enabled
        {
            get
            {
                return base.Enabled;
            }
            set
            {
                base.Enabled = value;
            }

        }

        /// <summary>
        /// Tool tip property.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Options for the tab control.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal TabsOptions Options
        {
            get;
            set;
        }

        /// <summary>
        /// Client events to hook to the tabs control.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal TabsEvents ClientEvents
        {
            get;
            set;
        }

        /// <summary>
        /// Property to retrieve the container for the tabs list on this control. 
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual Control Tabs
        {
            get;
            set;
        }

        /// <summary>
        /// The CSS selector used to identify the tabs control.
        /// </summary>
        public override string Selector
        {
            get;
            set;
        }

        /// <summary>
        /// List of tab items on this control.
        /// </summary>
        public List<Tab> Items
        {
            get { return TabManager.Items; }
        }

        /// <summary>
        /// The current TabManager for this control.
        /// </summary>
        internal TabManager TabManager
        {
            get { return _tabManager ?? (_tabManager = new TabManager()); }
        }
        private TabManager _tabManager;

        /// <summary>
        /// The currently-selected Tab 
        /// </summary>
        public int ActiveTabIndex
        {
            get
            {
                return GetActiveTabIndex();
            }
            set
            {
                _activeTabIndex = value;
                SetActiveTab(value);
            }
        }
        //store this for when tabs are added
        private int? _activeTabIndex;

        /// <summary>
        /// OnInit - Override for the control's OnInit event. Performs additional wiring.
        /// </summary>
        /// <param name="e">EventArgs</param>
        protected override void OnInit(EventArgs e)
        {
            if (!this.DesignMode)
            {
                // The template and tab placeholder are added before parsed tabs get their content,
                // so they stay first among the child controls.
                AddContainers();

                Packages.jQuery.jQueryUI.Tabs.Register(this);
                Packages.jQuery.jQueryUI.ThemeRoller.Register(this);

                // The hidden field must be added before the posted value is read, because its
                // UniqueID depends on its place in the control tree.
                AddHiddenField();

                //set the active tab if specified
                if (_activeTabIndex != null)
                {
                    SetActiveTab(_activeTabIndex.Value);
                }

                SelectTabFromHiddenField();
                // The select handler uses the hidden field's ClientID, so it must be built after
                // the field is added.
                SetSelectEvent();
            }
            base.OnInit(e);
        }

        private void AddContainers()
        {
            // The template is first looked up in view state and loaded from the template path only
            // when none is found.
            template = template ?? ViewState[Template_ViewStateId] as Control;

            if (template == null)
            {
                /* make sure the presence of the ViewState variable is honored if the ViewState happens to be cleared */
                string serverControlTemplatePath = ViewState[ServerControlTemplatePath_ViewStateId] as string;
                if (String.IsNullOrEmpty(serverControlTemplatePath))
                {
                    serverControlTemplatePath = ServiceFactory.CreateCmsContextService().ServerControlTemplatePath;
                }

                /* load the template */
                template = Page.LoadControl(serverControlTemplatePath + "/ZenteTo/Tabs.ascx");
            }

            // Fixed IDs keep child client IDs stable across requests, which the hidden field and
            // postback values rely on.
            template.ID = TemplateID;
            Tabs.ID = PlaceholderID;
            Controls.Add(template);
            Controls.Add(Tabs);
        }

        /// <summary>
        /// Called by ASP.NET to bind the data.
        /// </summary>
        public override void DataBind()
        {
            // raise the DataBinding event
            base.OnDataBinding(EventArgs.Empty);

            //Make sure the control is empty before calling GetDataSource(). 
            this.Controls.Clear();
            // Child view state is cleared so state from the old tabs is not loaded into the
            // rebuilt controls.
            this.ClearChildViewState();
            this.TrackViewState();
            // Controls.Clear removed the template, placeholder and hidden field, so they are added
            // again before the tabs.
            AddContainers();
            if (_hiddenField != null)
            {
                this.Controls.Add(_hiddenField);
            }

            BuildDataBoundChildControls();
            this.ChildControlsCreated = true;
        }

        /// <summary>
        /// Build the list of tabs based on the data source contents.
        /// </summary>
        protected virtual void BuildDataBoundChildControls()
        {
            //get the datasource
            var dataSource = this.GetDataSource();
            if (dataSource != null)
            {
                foreach (var item in dataSource)
                {
                    // Items that are not TabData are skipped without an error.
                    if (item is TabData)
                    {
                        //the tab data
                        TabData tabData = item as TabData;

                        //bind it to a new tab
                        this.AddTab(new Tab(tabData));
                    }
                }
            }
        }

        /// <summary>
        /// Gets the configured data source as an enumerable.
        /// </summary>
        /// <returns>The data source as an enumerable.</returns>
        protected virtual IEnumerable GetDataSource()
        {
            return this.DataSource as IEnumerable;
        }

        /// <summary>
        /// Gets or sets the object from which the data-bound control retrieves its list of data items.
        /// </summary>
        /// <returns>An <see cref="T:System.Object"/> that represents the data source from which the data-bound control retrieves its data. The default is null.</returns>
        public object DataSource { get; set; }


        /// <summary>
        /// Event method for when the reference to this control on the aspx has been fully loaded, but not yet rendered.
        /// </summary>
        /// <param name="e">Additional event info.</param>
        protected override void OnPreRender(EventArgs e)
        {
            if (this.Visible)
            {
                // The selector depends on ClientID, which is only final once the control is in its
                // naming container, so it is set at PreRender.
                Selector = "#" + this.ClientID;

                if (Options.Cookie != null)
                {
                    // The cookie is named after ClientID, so each tabs instance on a page keeps
                    // its own saved selection.
                    Options.Cookie.Name = this.ClientID;
                    Packages.jQuery.Plugins.Cookie.Register(this);
                }

                // The selected index is copied into the options only now, so changes made in
                // postback events reach the client.
                Options.Selected = TabManager.SelectedTabIndex;

                SetInitializationScript();

                // The hidden field is rewritten with the server's choice, so the next postback
                // starts from what was rendered.
                UpdateHiddenField();
            }
            base.OnPreRender(e);
        }

        /// <summary>
        /// Event method that handles rendering raw HTML to the page.
        /// </summary>
        /// <param name="writer">The HTML stream, must be an HtmlTextWriter.</param>
        protected override void Render(HtmlTextWriter writer)
        {
            this.Page.VerifyRenderingInServerForm(this);

            base.Render(writer);
        }

        private void AddHiddenField()
        {
            _hiddenField = new SelectedTabHiddenField();
            _hiddenField.ID = "TabsSelectedIndex";
            this.Controls.Add(_hiddenField);
        }

        private void UpdateHiddenField()
        {
            _hiddenField.Value = TabManager.SelectedTabIndex.ToString();
        }

        private SelectedTabHiddenField _hiddenField;

        private void SelectTabFromHiddenField()
        {
            // The posted value is read in Init, before LoadPostData, so the selection is known
            // before tab content is bound. Missing or non-numeric values are ignored, and
            // out-of-range ones are dropped by SelectedTabIndex.
            string values = Page.Request.Form[_hiddenField.UniqueID];
            if (!string.IsNullOrEmpty(values))
            {
                int tabIndex = 0;
                if (int.TryParse(values, out tabIndex))
                {
                    TabManager.SelectedTabIndex = tabIndex;
                }
            }
        }

        private void SetSelectEvent()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(" function(event,ui) { " + Environment.NewLine);
            // The handler writes the index of the newly activated tab into this control's hidden
            // field, so it is posted back. Example: activating the third tab stores "2".
            sb.Append("         $jallavik(ui.newTab).closest(\".zenteto-tabs\").find(\"input#" + _hiddenField.ClientID + "\").val(ui.newTab.index() + \"\");" + Environment.NewLine);
            sb.Append("       }");

            // Setting Select after a ToJson call would not take effect, because
            // WidgetPropertiesBase caches its JSON.
            ClientEvents.Select = sb.ToString();
        }

        /// <summary>
        /// Adds a parsed child object to the <see cref="T:System.Web.UI.Control"></see> object.
        /// </summary>
        /// <param name="obj">A <see cref="T:System.Object"></see> generated by the ASP.NET parser that represents a static entry or a child server control in the body of the file within the opening and closing tags of the control.</param>
        protected override void AddParsedSubObject(object obj)
        {
            var tab = obj as Tab;

            //New child control - add it now
            if (tab != null)
            {
                AddTab(tab);
            }
            //anything else... 
            else if (!(obj is LiteralControl))
            {
                //if it's not whitespace (which is OK) - reject it
                throw new ArgumentException(InvalidTypeMessage);
            }
        }

        /// <summary>
        /// An error message that indicates the type of object that this control allows as a child object.
        /// </summary>
        public static string InvalidTypeMessage = "ZenteTo.Tabs may only contain child controls of type Jallavik.Cms.Framework.UI.ZenteTo.Tab";

        /// <summary>
        /// Adds the Tab specified to the Tabs collection of this control.
        /// </summary>
        /// <param name="newTab">A reference to a Jallavik.Cms.Framework.UI.ZenteTo.Tab control.</param>
        public void AddTab(Tab newTab)
        {
            newTab.ParentControl = this;
            Tabs.Controls.Add(newTab);

            //multi-phase compilation - the declared controls can't be loaded manually - 
            //they must be passed back to their composite control. Instantiate them in the given tab.
            newTab.ContentTemplate.InstantiateIn(newTab);

            //keep track of this tab
            TabManager.Add(newTab);
        }

        /// <summary>
        /// Builds and registers the initialization script for this control.
        /// </summary>
        protected override void SetInitializationScript()
        {
            StringBuilder sb = new StringBuilder();
            // The guard skips initialisation if the element already has the ui-tabs class, so
            // registering the script twice does not set up the widget twice.
            sb.Append("if (!($jallavik(\"" + Selector + "\").is(\".ui-tabs \"))) {" + Environment.NewLine);
            sb.Append("$jallavik(\"" + Selector + "\").tabs(");
            // Each ToJsonString removes the outer braces so both objects can be merged into one
            // literal. Example: {"active":1} and {"beforeActivate":f} become { "active":1,
            // "beforeActivate":f }.
            if (Options.HasJson || ClientEvents.HasJson)
            {
                sb.Append("{" + Environment.NewLine);

                if (Options.HasJson)
                {
                    sb.Append(Options.ToJsonString());

                    if (ClientEvents.HasJson)
                    {
                        sb.Append("," + Environment.NewLine);
                    }
                }

                if (ClientEvents.HasJson)
                {
                    sb.Append(ClientEvents.ToJsonString() + Environment.NewLine);
                }

                sb.Append("}");
            }

            sb.Append(");" + Environment.NewLine);
            sb.Append("}" + Environment.NewLine);

            JavaScriptResolver.RegisterJavaScriptBlock(this, sb.ToString(), true);
        }

        /// <summary>
        /// Creates and returns an instance of the <see cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.TabCollection"/> class for holding child controls of Jallavik.Cms.Framework.UI.Controls.ZenteTo.Tab types.
        /// </summary>
        /// <returns>
        /// The <see cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.TabCollection"/> class for the control.
        /// </returns>
        protected override ControlCollection CreateControlCollection()
        {
            return new TabCollection(this);
        }

        /// <summary>
        /// Writes the opening HTML tag of the tabs container.
        /// </summary>
        /// <param name="writer">The HtmlTextWriter object that receives the control content.</param>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            List<string> classes = new List<string>();

            classes.Add("zenteto-control");
            classes.Add("zenteto-tabs");
            if (!String.IsNullOrEmpty(CssClass))
            {
                classes.Add(CssClass.ToString());
            }

            // ClientID and CssClass are written without HTML encoding.
            writer.Write("<div id=\"" + ClientID + "\" class=\"" + String.Join(" ", classes.ToArray()) + "\" >");
        }

        /// <summary>
        /// Writes the closing HTML tag of the tabs container.
        /// </summary>
        /// <param name="writer">The HtmlTextWriter object that receives the control content.</param>
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            writer.Write("</div>");
        }

        /// <summary>
        /// Returns an ZenteTo.Core.TabableParentType enumeration representing the Tabable Widget. Part of the ITabableControl interface.
        /// </summary>
        public TabableParentType Widget { get { return TabableParentType.Tabs; } }

        /// <summary>
        /// Get the <see cref="Tab"/> that is currently active
        /// </summary>
        public Tab GetActiveTab()
        {
            return TabManager.SelectedTab;
        }

        /// <summary>
        /// Get the index of the <see cref="Tab"/> that is currently active.  If there are no tabs, 0 is the default.
        /// </summary>
        public int GetActiveTabIndex()
        {
            return TabManager.SelectedTabIndex;
        }

        /// <summary>
        /// Selects the <see cref="Tab"/> instance.
        /// </summary>
        /// <param name="tab">The <see cref="Tab"/> instance that should be selected.</param>
        public void SetActiveTab(Tab tab)
        {
            TabManager.SelectedTab = tab;
        }

        /// <summary>
        /// Selects the <see cref="Tab"/> instance.
        /// </summary>
        /// <param name="tabIndex">The index of the <see cref="Tab"/> instance that should be selected.</param>
        public void SetActiveTab(int tabIndex)
        {
            TabManager.SelectedTabIndex = tabIndex;
        }

        /// <summary>
        /// Selects the <see cref="Tab"/> instance.
        /// </summary>
        /// <param name="tabId">The ID of the <see cref="Tab"/> instance that should be selected.</param>
        public void SetActiveTab(string tabId)
        {
            TabManager.SelectTab(tabId);
        }

    }
}
