#pragma warning disable 1591
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Globalization;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	#region Accordion

	/// <summary>
	/// <para>An Accordion is well-suited when your site or app has a lot of 
	/// infomation to present and users should be able to browse the content 
	/// by examining one section at a time.</para>
	/// <para>ZenteTo.Accordion contains one or more child ZenteTo.Tab 
	/// controls. Tabs can be added programatically via dataBind or declaritively 
	/// by adding them to the Accordion's data-bound content markup or by 
	/// adding them (inline) between the Accordion element's opening and closing tags.</para>
	/// </summary>
    public abstract class AccordionBase : Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.InitializingCompositeWidgetBase, Core.ITabableControl
	{
		/// <summary>
		/// These identifiers name the template and placeholder that hold data-bound Accordion
		/// content.
		/// </summary>
		internal const string TemplateID = "AccordionTemplate";
		internal const string PlaceholderID = "AccordionPlaceholder";

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the Accordion class.
		/// </summary>
		public AccordionBase()
		{
			// Options and ClientEvents are serialized separately and joined into one object
			// literal in SetInitializationScript. Both must be non-null before OnInit runs.
			Options = new AccordionOptions();
			ClientEvents = new AccordionEvents();
            WrapperControl = new AccordionWrapper();
		}

		#endregion

		#region Hiding properties not appropriate for this control
        /// <summary>
        /// This property is not supported by ZenteTo.Accordion
        /// </summary>
        [Browsable(false), Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override bool Enabled
        {
            get { return base.Enabled; }
            set { base.Enabled = value; }
        }
        /// <summary>
        /// This property is not supported by ZenteTo.Accordion
        /// </summary>
        [Browsable(false), Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
		[Obsolete("These are not supported in this class.", true)]
		public override string ToolTip
		{
			get { return base.ToolTip; }
			set { base.ToolTip = value; }
		}
		#endregion

		#region Private members

		[Browsable(false), Bindable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		internal AccordionOptions Options { get; set; }

		[Browsable(false), Bindable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		internal AccordionEvents ClientEvents { get; set; }

        /// <summary>
        /// Selector is used when this Widget is being initialized via 
        /// jQuery.  The Selector property takes precedence over the 
        /// ClientID when determining target markup for a Widget widget. 
        /// </summary>
        /// <remarks>If Selector is not provided, the Accordion will set up 
        /// the css class that jQuery uses to set up the Accordion</remarks>
        public override String Selector
        {
            get
            {
                // An explicitly assigned selector is returned unchanged. An empty string counts as
                // unset.
                String defaultSelector = this.selector;
                if (String.IsNullOrEmpty(defaultSelector))
                {
                    // The default targets the wrapper inside this control's own div. For example,
                    // a ClientID of "main_Acc" gives "#main_Acc .zenteto-accordion-selector".
                    defaultSelector = "#" + this.ClientID + " .zenteto-accordion-selector";
                }
                return defaultSelector;
            }
            set
            {
                this.selector = value;
            }
        }
		#endregion

		#region Public Properties
        /// <summary>
        /// <para>allows the Accordion to fill the area provided by its container.</para>
        /// <para><b>Documentation:</b>  This property is associated with 
        /// the ZenteTo.Accordion HeightStyle property.  Setting this 
        /// property to true translates into setting the Widget's HeightStyle 
        /// property to "auto".  Setting this property to false translates into 
        /// setting the Widget's HeightStyle property to "content".</para>
        /// </summary>
        [DefaultValue(true)]
        [Obsolete("AutoHeight is deprecated.  Please use a HeightStyle of auto")]
        public bool AutoHeight
        {
                get
                {
                    // This is true only when HeightStyle is exactly "auto". The match is
                    // case-sensitive and ordinal, and any other value reads as false.
                    return (HeightStyle.CompareTo("auto") == 0);
                }
                set
                {
                    // false maps to "content", not back to the default.
                    HeightStyle = (value == true ? "auto" : "content");
                }
        }

		/// <summary>
		/// Getter/Setter for property Collapsible.
		/// </summary>
		/// <remarks>
		/// <para>Whether all the sections can be closed at once. Allows 
		/// collapsing the active section by the triggering event 
		/// (click is the default).</para>
		/// </remarks>

		public Boolean Collapsible
		{
			get { return Options.Collapsible; }
			set { Options.Collapsible = value; }
		}
		/// <summary>This property is used to control the height of Accordion elements</summary>
		/// <remarks>
		/// <para>Controls the height of the accordion and each panel. Panels' heights are based 
		/// on the heading content regardless of the active panel's content.</para>
		/// </remarks>
        [DefaultValue("auto")]
		public String HeightStyle
        {
            get { return Options.HeightStyle; }
            set { Options.HeightStyle = value; }

        }

        /// <summary>
        /// Control Templates for ItemTemplate and SingleItemTemplate can be set directly in the .aspx page.
        /// Templates are children of the Accordion, for example,  &lt;Jallavik:Accordion&gt; &lt;Jallavik:Tab&gt; &lt;SelectorTemplate&gt; &lt;Jallavik:Button runat='server' Text='Template Test' /&gt; &lt;/SelectorTemplate&gt; &lt;ContentTemplate&gt; &lt;Jallavik:Calendar runat='server' /&gt; &lt;/ContentTemplate&gt; &lt;/Jallavik:Tab&gt; &lt;/Jallavik:Accordion&gt;
        /// </summary>
        
        public List<Tab> Items
        {
            get { return TabManager.Items; }
        }

		#region Internals
        internal TabManager TabManager
        {
            get
            {
                // TabManager is created lazily, so Items can be used before OnInit, for example
                // while the parser adds declared tabs.
                return (this.tabManager == null) ? (this.tabManager = new TabManager()) : this.tabManager;
            }
        }

        #endregion

        #endregion

        #region Private Members
        
        private string selector;
        private TabManager tabManager;
        internal AccordionWrapper WrapperControl
        {
            get;
            set;
        }
		#endregion

        #region Overrides

        #region OnInit
        /// <summary>
        /// This override adds the necessary hidden fields to account
        /// for initializing the selected tab.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            // The order matters. The wrapper is added before the hidden field, so the hidden field
            // follows the wrapper in the markup; the ChangeStart script finds the field with
            // .next() from the wrapper. The declared ActiveTabIndex is applied before the posted
            // index, so the user's choice wins on a postback.
            if (!this.DesignMode)
            {
                AddContainers();
                // The hidden field must be in the control tree before SelectTabFromHiddenField
                // reads its UniqueID.
                AddHiddenField();
				if(this.activeTabIndex.HasValue)
				{
					// ActiveTabIndex stores its value here, and OnInit passes it on to TabManager.
					this.SetActiveTab(this.activeTabIndex.Value);
				}
                SelectTabFromHiddenField();
                SetChangeStartEvent();
                SetCreateEvent();
			}
            base.OnInit(e);
        }
        #endregion

        #region CreateChildControls

        private void AddContainers()
        {
            this.Controls.Add(WrapperControl);
        }
        #endregion

        #region DataBind

        /// <summary>
        /// DataBind will bind the Accordion control to a collection of 
        /// TabData, creating a Tab for each TabData item.
        /// </summary>
        public override void DataBind()
        {
			// Raise the DataBinding event
			base.OnDataBinding(EventArgs.Empty);

			// Reset the control 
			this.Controls.Clear();
			// Clearing the children also discards their view state. TrackViewState then restarts
			// tracking for the rebuilt tree.
			this.ClearChildViewState();

			// Re-Initialize the Control
			this.TrackViewState();
			this.AddContainers();
			if (this._hiddenField != null)
			{
				this.Controls.Add(this._hiddenField);
			}
			// Items that are not TabData are skipped without an error. A null or non-enumerable
			// DataSource produces no tabs.
			this.BuildDataBoundChildControls();

			// Mark the control as not needing any initialization. 
			this.ChildControlsCreated = true;
		}

        /// <summary>
        /// Retrieves the data and creates the child controls that represent 
        /// that data.
        /// </summary>
        protected virtual void BuildDataBoundChildControls()
        {
			var datasource = this.GetDataSource();
            // Build the Accordions - we have data
			if (datasource != null)
			{
				foreach (var tabData in datasource)
				{
					if (tabData is TabData)
					{
						this.AddTab(new Tab(tabData as TabData));
					}
				}
			}
        }

		/// <summary>
		/// Casts DataSource as an enumerable collection.
		/// </summary>
		/// <returns></returns>
		protected virtual System.Collections.IEnumerable GetDataSource()
		{
			// A DataSource that does not implement IEnumerable yields null here.
			return this.DataSource as System.Collections.IEnumerable;
		}

		/// <summary>
		/// Gets or sets the data the Accordion is bound to.
		/// </summary>
		public object DataSource
		{
			get; set;
		}
		#endregion
		#region OnPreRender

		/// <summary>
		/// OnPreRender overrides the base class OnPreRender so that we can ensure
		/// this is not invisible, and so that we can finalize all objects in the 
		/// control tree before subsequent .Render calls
		/// </summary>
		/// <param name="e">
		/// A <see cref="System.EventArgs"/> that contains the event data.
		/// </param>
		protected override void OnPreRender(EventArgs e)
		{
			// Invisible accordions register no scripts and keep their hidden field unchanged.
			if (this.Visible)
			{
				Packages.jQuery.jQueryUI.Accordion.Register(this);
				Packages.jQuery.jQueryUI.ThemeRoller.Register(this);

				// Get the final value of Active from the tab itself.
				this.Options.Active = this.TabManager.SelectedTabIndex;

				this.SetInitializationScript();
				// The hidden field is written after the script is built, so the field and the
				// "active" option carry the same index.
				this.UpdateHiddenField();
			}

			base.OnPreRender(e);
		}
		#endregion
		#region Render

		protected override void Render(HtmlTextWriter writer)
		{
			// This throws unless the control sits inside a server form. The hidden field has to
			// post back.
			this.Page.VerifyRenderingInServerForm(this);
			base.Render(writer);
		}
		#endregion
		#endregion

		#region Methods

		/// <summary>
		/// Used to add a hidden field to keep track of which tab is active.
		/// </summary>
		private void AddHiddenField()
		{
			this._hiddenField = new SelectedTabHiddenField();
            // This ID is fixed within the naming container, so each container can hold only one
            // Accordion.
            this._hiddenField.ID = "AccordionSelectedIndex";
			this.Controls.Add(this._hiddenField);
		}

		/// <summary>
		/// Used to update the hidden field and reflect the active tab.
		/// </summary>
		private void UpdateHiddenField()
		{
			this._hiddenField.Value = this.TabManager.SelectedTabIndex.ToString();
		}

		/// <summary>
		/// Used to initialize the active tab from the value provided by the 
		/// hidden field.
		/// </summary>
		private void SelectTabFromHiddenField()
		{
			// The posted value is read straight from Request.Form during OnInit, before view state
			// is loaded. Its key is the field's UniqueID.
			var tab = this.Page.Request.Form[this._hiddenField.UniqueID];
			if (!String.IsNullOrEmpty(tab))
			{
				int tabIndex = 0;
				// Empty or non-numeric posted values are ignored, and the current selection stays
				// as it is.
				if (Int32.TryParse(tab, out tabIndex))
				{
					this.TabManager.SelectedTabIndex = tabIndex;
				}
			}
		}

        /// <summary>
        /// Set an event that reports the change start index
        /// </summary>
        private void SetChangeStartEvent()
        {
            StringBuilder selectedTabIndexScript = new StringBuilder();
            selectedTabIndexScript.Append(" function(event,ui) {" + Environment.NewLine);
            selectedTabIndexScript.Append("                 var headerClicked = ui.newHeader;" + Environment.NewLine);
            // The index is the number of h3 siblings before the clicked header. For example, a
            // click on the third header gives 2. This relies on each tab rendering one h3 header
            // at sibling level.
            selectedTabIndexScript.Append("                 var index = headerClicked.prevAll(\"h3\").length;" + Environment.NewLine);
            // The index is stored as a string in the hidden field that directly follows the
            // wrapper, so it posts back with the next submit.
            selectedTabIndexScript.Append("                 headerClicked.closest(\".zenteto-accordion-selector\").next(\"input#" + _hiddenField.ClientID + "\").val(index + \"\");" + Environment.NewLine);    //set the value
            selectedTabIndexScript.Append("               }");

            ClientEvents.ChangeStart = selectedTabIndexScript.ToString();
        }

        /// <summary>
        /// Required hook so that chevron works with sorted active collections
        /// </summary>
        private void SetCreateEvent()
        {
            StringBuilder selectedTabIndexScript = new StringBuilder();
            selectedTabIndexScript.Append(" function(event, ui) {" + Environment.NewLine);
            // A click on the header icon is forwarded to the sibling link, but only in headers
            // whose link has an onclick handler.
            selectedTabIndexScript.Append("     $jallavik(event.target).find(\"h3:has(a[onclick])\").children(\"span.ui-icon\").click(function(){ $jallavik(this).next(\"a\").click(); })" + Environment.NewLine);    //apply the chevron click as a link click
            selectedTabIndexScript.Append(" }" + Environment.NewLine);

            ClientEvents.Create = selectedTabIndexScript.ToString();
        }


        #region AddParsedSubObject

        /// <summary>
		/// AddParsedSubObject is required by the ControlBuilderAttribute for this
		/// control.  Normally, a control builder encapsulates the logic for processing 
		/// the content of an ASP.NET server control declaratively, and then generates 
		/// code to reconstruct those nested elements in the control object at run time. 
		/// We do it this way so we can provide a better design experience at design time.
		/// </summary>
		/// <param name="obj">
		/// an <see cref="Object"/> on which to work
		/// </param>
		protected override void AddParsedSubObject(Object obj)
		{
			// Tabs are routed through AddTab so that the TabManager and the wrapper both receive
			// them.
			Tab childTab = obj as Tab;
			if (childTab != null)
			{
				this.AddTab(childTab);
				return;
			}

			// Literal text, such as whitespace between tags, is ignored. Any other child type
			// throws.
			if (!(obj is LiteralControl))
			{
				throw new ArgumentException(InvalidTypeMessage);
			}
		}

        /// <summary>
        /// Adds a Tab to the Accordion.
        /// </summary>
        /// <param name="newTab"></param>
        public void AddTab(Tab newTab)
		{
			// ParentControl is set before the tab is registered or added to the tree.
			newTab.ParentControl = this;
			this.TabManager.Add(newTab);
            this.WrapperControl.Controls.Add(newTab);
		}
		#endregion

		#region SetInitializationScript
		/// <summary>
		/// Overrides base implementation to set the Document Ready script that attaches
		/// this Widget to the appropriate target DOM objects.
		/// </summary>
		protected override void SetInitializationScript()
		{
			var scriptBuilder = new StringBuilder();
			// The selector is written inside double quotes in the script.
			scriptBuilder.Append("$jallavik(\"" + Selector + "\").accordion(");
			// With neither options nor events set, the output is "$jallavik(sel).accordion();".
			// Otherwise a single object literal is emitted, with a comma only when both parts are
			// present.
			if (this.Options.HasJson || this.ClientEvents.HasJson)
			{
				scriptBuilder.Append("{" + System.Environment.NewLine);
				
				if (this.Options.HasJson == true)
				{
					scriptBuilder.Append(this.Options.ToJsonString());
					if (this.ClientEvents.HasJson == true)
					{
						scriptBuilder.Append(",");
						scriptBuilder.Append(Environment.NewLine);
					}
				}

				if (this.ClientEvents.HasJson == true)
				{
					scriptBuilder.Append(this.ClientEvents.ToJsonString());
					scriptBuilder.Append(Environment.NewLine);
				}

				scriptBuilder.Append("}");
			}
			scriptBuilder.Append(");");
			scriptBuilder.Append(Environment.NewLine);
			// The final argument of true is passed unchanged to RegisterJavaScriptBlock.
			JavaScriptResolver.RegisterJavaScriptBlock(this, scriptBuilder.ToString(), true);
		}
		#endregion

		#region CreateControlCollection

		protected override ControlCollection CreateControlCollection()
		{
			// Controls are created through TabCollection, so every child added goes through its
			// rules.
			return new TabCollection(this);
		}
		#endregion

		#region RenderBeginTag, RenderEndTag
		/// <summary>
		/// Renders the Begin tag for the Accordion that requires 
		/// the Accordion to utilize jQuery UI to add additional functionality.
		/// </summary>
		/// <param name="writer">HtmlTextWriter to which to write the Begin Tag</param>
		public override void RenderBeginTag(HtmlTextWriter writer)
		{
			var cssClasses = new List<String>();
			cssClasses.Add("zenteto-control");
			cssClasses.Add("zenteto-accordion");
			if (!String.IsNullOrEmpty(this.CssClass))
			{
				cssClasses.Add(this.CssClass.ToString());
			}

			// The base classes are always emitted, and any user CssClass is appended after them.
			writer.Write("<div id=\"" + this.ClientID + "\" class=\"" + String.Join(" ", cssClasses.ToArray()) + "\" >");
		}

		/// <summary>
		/// Renders the closing tag
		/// </summary>
		/// <param name="writer">The </param>
		public override void RenderEndTag(HtmlTextWriter writer)
		{
			writer.Write("</div>");
		}
		#endregion

		#endregion

		#region ITabableControl implementation

		/// <summary>
		/// Provides a mechanism for querying the type of ZenteTo ComplexWidget
		/// is implementing a Tabbable interface.
		/// </summary>
        public Core.TabableParentType Widget { get { return Core.TabableParentType.Accordion; } }

        /// <summary>
        /// Gets the currently selected tab.
        /// </summary>
        /// <returns></returns>
		public Tab GetActiveTab()
        {
            return this.TabManager.SelectedTab;
        }

        /// <summary>
        /// Gets the index of the actively selected tab.
        /// </summary>
        /// <returns></returns>
        public int GetActiveTabIndex()
        {
            return this.TabManager.SelectedTabIndex;
        }

        /// <summary>
        /// Activates the Tab provided as a parameter.
        /// </summary>
        /// <param name="tab"></param>
        public void SetActiveTab(Tab tab)
        {
            this.TabManager.SelectedTab = tab;
        }

        /// <summary>
        /// Determines and displays the tab identified by the 
        /// 0-base tabIndex provided as a parameter.
        /// </summary>
        /// <param name="tabIndex"></param>
        public void SetActiveTab(int tabIndex)
        {
            this.TabManager.SelectedTabIndex = tabIndex;
        }

        /// <summary>
        /// Determines and displays the tab identified by the 
        /// tabs ID set by the ID= attribute.
        /// </summary>
        /// <param name="tabId"></param>
        public void SetActiveTab(string tabId)
        {
            this.TabManager.SelectTab(tabId);
        }
		#endregion

		#region Invalid Tyep Message
		/// <summary>
		/// Message used in exception thrown when the Accordion tag contains
		/// a child tag that is not an ZenteTo.Tab
		/// </summary>
		public static String InvalidTypeMessage = "ZenteTo.Accordion may only contain child controls of type Jallavik.Cms.Framework.UI.ZenteTo.Tab";

        private SelectedTabHiddenField _hiddenField;
		#endregion

		#region ActiveTabIndex
		/// <summary>
		/// <para>Gets or sets the currently active tab.</para>
		/// </summary>
		/// <remarks>
		/// <para> Valid values are 0-based. </para>
		/// </remarks>
		public int ActiveTabIndex
		{
			get
			{
				// The getter reports TabManager's current index, not the pending value from the
				// setter.
				return this.GetActiveTabIndex();
			}
			set
			{
				this.activeTabIndex = value;
				if (this._hiddenField != null)
				{
					this.SetActiveTab(value);
				}
			}
		}

		private int? activeTabIndex = null;
		#endregion
	}
	#endregion

	#region AccordionEvents

	/// <summary>
	/// Holds events for the Accordion object.
	/// </summary>
	public class AccordionEvents : WidgetPropertiesBase
	{
		/// <summary>
		/// Getter/Setter for property Create.
		/// </summary>
		/// <remarks>
		/// <para>The Create event is triggered when the accordion is initialized.
		/// If the content panels are loaded via Ajax, the Create event is not 
		/// triggered until the first section is opened and its content loaded.
		/// </para>
		/// </remarks>
		[DefaultValue(null), JsonProperty(PropertyName = "create"), JsonConverter(typeof(RawStringJsonConverter))]
		public String Create { get; set; }

        /// <summary>
        /// Getter/Setter for property Change.
        /// </summary>
        /// <remarks>
        /// <para>The Change event is triggered at the end of an accordion 
        /// animation.
        /// </para>
        /// </remarks>
        [DefaultValue(null), JsonProperty(PropertyName = "change"), JsonConverter(typeof(RawStringJsonConverter))]
        public String Change { get; set; }

        /// <summary>
        /// Getter/Setter for property ChangeStart.
        /// </summary>
        /// <remarks>
        /// <para>The ChangeStart event is triggered at the start of an accordion 
        /// animation.
        /// </para>
        /// </remarks>
        [DefaultValue(null), JsonProperty(PropertyName = "changestart"), JsonConverter(typeof(RawStringJsonConverter))]
        public String ChangeStart { get; set; }
        
    }
    #endregion
    #region AccordionOptions

    /// <summary>
	/// Holds options for the Accordion object.
	/// </summary>
	public class AccordionOptions : WidgetPropertiesBase
	{
		#region Constructors

		/// <summary>
		/// Initializes a new instance of the AccordionOptions class.
		/// </summary>
		public AccordionOptions()
			: base()
		{ }

		#endregion

		#region Public Properties

		/// <summary>
		/// Getter/Setter for property Disabled.
		/// </summary>
		/// <remarks>
		/// <para>Available settings are false or true. If true, clicking a header 
		/// or focusing it and hitting ENTER/SPACEBAR will not toggle the associated panel. 
		/// The accordion will keep its current state and not respond to user interaction.</para>
		/// </remarks>
		[DefaultValue(false), JsonProperty(PropertyName = "disabled")]
		public Boolean Disabled { get; set; }

		/// <summary>
		/// Getter/Setter for property Active.
		/// </summary>
		/// <remarks>
		/// <para>Which panel is currently open, a zero-based index (e.g., 0 refers to 
		/// the first panel, 2 to the third). You can set it to false to not have an 
		/// active panel.</para>
		/// </remarks>
		[DefaultValue(0), JsonProperty(PropertyName = "active")]
		public Int32 Active { get; set; }

		/// <summary>
		/// Getter/Setter for property Animated.
		/// </summary>
		/// <remarks>
		/// <para>Type: string Default: 
		/// 'slide'
		/// (since jQuery UI 1.11: 
		/// 'toggle')
		/// </para>
		/// <para>
		/// If any other settings are provided, they will be applied.
		/// Use the jQuery easing plugin to use easings such as 'bounceout'. .accordion( {animated: 'bounceslide'} If 
		/// you pass false (Boolean), the animations are disabled. New in 1.8.46<p>Since jQuery UI 1.11, the option 
		/// defaults to 'toggle' rather than 'slide'. Therefore a built-in animation is no longer applied by 
		/// default. This better reflects expectations as the accordion is accessible by default.</p></para>
		/// </remarks>
		[DefaultValue(null), JsonProperty(PropertyName = "animated")]
		public String Animated { get; set; }

		/// <summary>
		/// Getter/Setter for property Collapsible.
		/// </summary>
		/// <remarks>
		/// <para>Whether all the sections can be closed at once. Allows 
		/// collapsing the active section by the triggering event 
		/// (click is the default).</para>
		/// </remarks>
		[DefaultValue(false), JsonProperty(PropertyName = "collapsible")]
		public Boolean Collapsible { get; set; }

		/// <summary>
		/// Getter/Setter for property Event.
		/// </summary>
		/// <remarks>
		/// <para>The event on which to trigger the accordion.</para>
		/// </remarks>
		[DefaultValue(null), JsonProperty(PropertyName = "event")]
		public String Event { get; set; }

        /// <summary>
        /// Getter/Setter for property Header.
        /// </summary>
        /// <remarks>
        /// <para>Selector for the header element.</para>
        /// </remarks>
        [DefaultValue(null), JsonProperty(PropertyName = "header")]
		public String Header { get; set; }

        /// <summary>
        /// Getter/Setter for property HeightStyle.
        /// </summary>
        /// <remarks>
        /// <para>Controls the height of the accordion and each panel. 
        /// Panels' heights are based on the heading content regardless 
        /// of the activepanel's content.</para>
        /// </remarks>
        [DefaultValue(null), JsonProperty(PropertyName = "heightStyle")]
		public String HeightStyle { get; set; }

		/// <summary>
		/// Getter/Setter for property Icons.
		/// </summary>
		/// <remarks>
		/// <para>null for no icon or an object with two properties that define two 
		/// icons. Each property can contain either the full icon name (like ui-icon-triangle-1-s) 
		/// or a the part after ui-icon-, for example triangle-1-s. The first icon defines 
		/// the current state, the second icon the state after the change. So if header 
		/// is closed, the icon defined as header is displayed, else the other.</para>
		/// </remarks>
		[DefaultValue(null), JsonProperty(PropertyName = "icons"), JsonConverter(typeof(RawStringJsonConverter))]
		public String Icons { get; set; }

		/// <summary>
		/// Getter/Setter for property Navigation.
		/// </summary>
		/// <remarks>
		/// <para>Type: Boolean Default: false</para>
		/// <para>If set, looks for links inside the content panels and determines the active panel 
		/// based on the links URL. The links href is compared against the window.location.href, 
		/// if it matches, the corresponding panel opens on load. For example if you have a link 
		/// with href="#panel2", then it will activate a panel with id or anchor name "panel2" on 
		/// being loaded or when its location hash value changes.</para>
		/// <para>Due to HTML restrictions, you can't use the same ID for both header and panel. 
		/// However you can use the same string for a header and an anchor name in the panel, so 
		/// that the URL takes you directly to one of the panel's elements. For example, 
		/// <ul><li>&lt;h3&gt;&lt;a id="header3"&gt;Header 3&lt;/a&gt;&lt;/h3&gt;</li>
		/// <li>&lt;div&gt;&lt;a name="header3"&gt;&lt;/a&gt; ... &lt;/div&gt;</li></ul></para>
		/// </remarks>
		[DefaultValue(false), JsonProperty(PropertyName = "navigation")]
		public Boolean Navigation { get; set; }

		/// <summary>
		/// Getter/Setter for property NavigationFilter.
		/// </summary>
		/// <remarks>
		/// <para>Allows implementing a custom filter for location matching when 
		/// navigation: true. This makes easier customizing the accordion 
		/// functionality to match the server URL structure.</para>
		/// </remarks>
		[DefaultValue(null), JsonProperty(PropertyName = "navigationFilter"), JsonConverter(typeof(RawStringJsonConverter))]
		public String NavigationFilter { get; set; }

		#endregion

	}
	#endregion
}
#pragma warning restore 1591
