namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    #region Namespaces

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
    using Jallavik.Cms.Interfaces.Context;

    #endregion

    /// <summary>
    /// This class represents a Tab.
    /// </summary>
    [ToolboxItem(false)]
    [DesignerAttribute(typeof(ZenteToControlDesigner))]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public class Tab : CompositeControl, INamingContainer, IPostBackEventHandler, IButtonControl
    {
        #region Members

        /// <summary>
        /// Created lazily on first use outside design mode, and stays null in the designer.
        /// </summary>
        private ICmsContextService _cmsContextService;

        private Control tabs;

        private ITemplate contentTemplate;

        // The container inside the template.
        private PlaceHolder placeHolder;

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="Tab"/> class.
        /// </summary>
        public Tab()
        {
            // A bare container kept only so the Tabs property never returns null.
            this.tabs = new Control();
            // Tabs validate on postback by default, matching the usual IButtonControl default.
            this.CausesValidation = true;
        }

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="Tab" /> class.
        /// </summary>
        /// <param name="tabData">The tab data.</param>
        public Tab(TabData tabData)
            : this()
        {
            // Only the data's child placeholder is attached, and only when it already holds
            // controls, so an empty TabData leaves no stray placeholder in the tab.
            this.Text = tabData.Text;
            this.Content = tabData.ContentText;

            if (tabData.Controls != null && tabData.Controls.Count > 0)
            {
                // The whole PlaceHolder of the data is added as one child, so its controls move
                // under this tab's placeholder together.
                AddControl(tabData.PlaceHolder);
            }

            this.IsSelected = tabData.Selected;
        }

        #endregion

        #region Overridden Methods

        /// <summary>
        /// The event handler when Init is raised.
        /// </summary>
        /// <param name="e">The event args.</param>
        protected override void OnInit(EventArgs e)
        {
            // ParentControl must be set before Init, because every lifecycle and render step reads
            // its Widget without a null check.
            switch (ParentControl.Widget)
            {
                case TabableParentType.Accordion:
                    // Only accordion panels load the user-control template; tab strip panels
                    // render through the default content template and the div written in
                    // RenderBeginTag.
                    LoadTemplate(@"/ZenteTo/Tab.ascx");
                    break;
                case TabableParentType.Tabs:
                default:
                    break;
            }

            base.OnInit(e);
        }

        /// <summary>
        /// The event handler when the pre-render is raised.
        /// </summary>
        /// <param name="e">The event args.</param>
        protected override void OnPreRender(EventArgs e)
        {
            // For a tab strip whose tab raises events, an unselected tab drops its content at
            // pre-render and renders only an empty Literal.
            switch (ParentControl.Widget)
            {
                case TabableParentType.Accordion:
                    break;
                case TabableParentType.Tabs:
                    if (Command != null || Click != null)
                    {
                        if (this.IsSelected == false)
                        {
                            // To avoid "CommandName cannot be null or empty" exception.
                            Controls.Clear();
                            Controls.Add(new Literal());
                        }
                    }

                    break;
            }

            // Runs after the clearing above, so a tab's placeholder controls are re-added even
            // when its template content was cleared.
            AddPlaceholderToTemplate();

            base.OnPreRender(e);
        }

        /// <summary>
        /// This is the overridden method to render the tabs.
        /// </summary>
        /// <param name="writer">A HtmlTextWriter instance.</param>
        protected override void Render(HtmlTextWriter writer)
        {
            // Throws unless the tab is inside a server form, because its postback script needs
            // that form.
            this.Page.VerifyRenderingInServerForm(this);

            base.Render(writer);
        }

        /// <summary>
        /// Gets the CSS class names.
        /// </summary>
        /// <param name="controlClass">The specific control CSS class name.</param>
        /// <returns>The list of CSS class names.</returns>
        private string GetCssClass(string controlClass)
        {
            // Example: controlClass "zenteto-tab" with CssClass "wide" yields `
            // class="zenteto-control zenteto-tab wide" `, with a space on each side so it can be
            // spliced between other attributes.
            List<string> cssClasses = new List<string>();

            cssClasses.Add("zenteto-control");
            cssClasses.Add(controlClass);

            if (!string.IsNullOrEmpty(this.CssClass))
            {
                cssClasses.Add(this.CssClass.ToString());
            }

            return @" class=""" + string.Join(" ", cssClasses.ToArray()) + @""" ";
        }

        #endregion

        #region ControlBase

        private ICmsContextService CmsContextService
        {
            get
            {
                if (!this.DesignMode)
                {
                    // The service is created once and cached, so later reads return the same
                    // instance.
                    return this._cmsContextService ?? (this._cmsContextService = ServiceFactory.CreateCmsContextService());
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// False in design mode or when no service exists; PostBackTrigger then returns an empty
        /// string.
        /// </summary>
        private bool IsContextValid
        {
            get
            {
                if (this.CmsContextService == null)
                {
                    return false;
                }

                return this.CmsContextService.IsContextValid;
            }
        }

        /// <summary>
        /// Empty in design mode, so the template path would fall back to the bare file name.
        /// </summary>
        private string ServerControlTemplatePath
        {
            get
            {
                if (this.CmsContextService == null)
                {
                    return string.Empty;
                }

                return this.CmsContextService.ServerControlTemplatePath;
            }
        }

        /// <summary>
        /// Loads the current template for the control.
        /// </summary>
        /// <param name="templateFileName">The name of the template file.</param>
        private void LoadTemplate(string templateFileName)
        {
            if (this.DesignMode)
            {
                return;
            }

            // The path is the context's template folder followed by the file name, e.g. folder +
            // "/ZenteTo/Tab.ascx".
            Control template = Page.LoadControl(ServerControlTemplatePath + templateFileName);
            // A fixed ID, so the template's child IDs are stable across postbacks within this
            // naming container.
            template.ID = "AccordionTemplate";
            Controls.Add(template);

            // Becomes null if the loaded control does not implement ITemplate; the ContentTemplate
            // getter then builds the default literal template instead.
            this.ContentTemplate = template as ITemplate;
        }

        #endregion

        #region IRenderable

        private void AddPlaceholderToTemplate()
        {
            // Does nothing when AddControl was never called or added nothing.
            if (this.placeHolder != null && this.placeHolder.Controls.Count > 0)
            {
                Control templateControl = this.ContentTemplate as Control;

                if (templateControl != null)
                {
                    // The template may offer a control with the ID "aspContents" as the slot for
                    // added controls; without it the placeholder goes after the tab's own
                    // children.
                    Control outerControl = templateControl.FindControl(@"aspContents");

                    if (outerControl != null)
                    {
                        outerControl.Controls.Add(this.placeHolder);
                    }
                    else
                    {
                        this.Controls.Add(this.placeHolder);
                    }
                }
                else
                {
                    this.Controls.Add(this.placeHolder);
                }
            }
        }

        /// <summary>
        /// Renders the beginning tag of the control.
        /// </summary>
        /// <param name="writer">The html text writer.</param>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            if (this.DesignMode)
            {
                return;
            }

            // Accordion panels write no wrapper, because the loaded template provides their
            // markup; a Widget outside both cases writes nothing either.
            switch (this.ParentControl.Widget)
            {
                case TabableParentType.Accordion:
                    writer.Write(string.Empty);
                    break;
                case TabableParentType.Tabs:
                    // The ClientID is written as the div id so client script can find the panel;
                    // the class list comes from GetCssClass.
                    writer.Write(@"<div id=""" + this.ClientID + @""" " + this.GetCssClass("zenteto-tab") + @" >");
                    break;
            }
        }

        /// <summary>
        /// Renders the ending tag of the control.
        /// </summary>
        /// <param name="writer">The html text writer.</param>
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            if (this.DesignMode)
            {
                return;
            }

            // Must mirror RenderBeginTag case for case, or the div is left unbalanced.
            switch (this.ParentControl.Widget)
            {
                case TabableParentType.Accordion:
                    writer.Write(string.Empty);
                    break;
                case TabableParentType.Tabs:
                    writer.Write("</div>");
                    break;
            }
        }

        #endregion

        #region IPostBackEventHandler

        /// <summary>
        /// Handles the postback event for the tab.
        /// </summary>
        /// <param name="eventArgument">The event argument.</param>
        public void RaisePostBackEvent(string eventArgument)
        {
            if (this.CausesValidation)
            {
                this.Page.Validate(this.ValidationGroup);
            }

            // The tab is made active before any handler runs, so handlers already see the new
            // selection.
            if (this.ParentControl != null)
            {
                this.ParentControl.SetActiveTab(this);
            }

            if (this.Click != null)
            {
                // Click is raised before Command when both are wired.
                this.Click(this, new EventArgs());
            }

            if (this.Command != null)
            {
                // CommandName and CommandArgument may be null here; they are passed on as they
                // are.
                CommandEventArgs commandEventArgs = new CommandEventArgs(this.CommandName, this.CommandArgument);

                this.Command(this, commandEventArgs);
            }
        }

        #endregion IPostBackEventHandler

        #region IButtonControl

        /// <summary>
        /// Gets or sets a value indicating whether the button causes validation occur after a post.
        /// </summary>
        /// <value>One of the <see cref="T:System.Boolean"/> values.</value>
        public bool CausesValidation { get; set; }

        /// <summary>
        /// Occurs when the control is clicked.
        /// </summary>
        public event EventHandler Click;

        /// <summary>
        /// Occurs when the control is clicked.
        /// </summary>
        public event CommandEventHandler Command;

        /// <summary>
        /// Gets or sets the additional argument passed to the event handlers specified in the <see cref="E:System.Web.UI.WebControls.IButtonControl.Command"/> event.
        /// </summary>
        public string CommandArgument { get; set; }

        /// <summary>
        /// Gets or sets the command to perform when the button is clicked.
        /// </summary>
        public string CommandName { get; set; }

        /// <summary>
        /// Gets a string representing the a client-side script that links to the tab.
        /// </summary>
        public string PostBackTrigger
        {
            get
            {
                // Empty when the context is invalid, or when there is no PostBackUrl and no Click
                // or Command handler, so a tab with no handlers gets no postback script.
                string script = string.Empty;

                if (this.IsContextValid)
                {
                    // The page is taken from the current HTTP handler, not from this.Page, so the
                    // handler must be a Page.
                    ClientScriptManager csManager = (HttpContext.Current.Handler as Page).ClientScript;
                    PostBackOptions postBackOptions = new PostBackOptions(this);

                    if (this.CausesValidation)
                    {
                        postBackOptions.PerformValidation = true;
                        postBackOptions.ValidationGroup = this.ValidationGroup;
                    }

                    // A cross-page post always gets a script, even when no handlers are attached.
                    if (!string.IsNullOrEmpty(this.PostBackUrl))
                    {
                        postBackOptions.ClientSubmit = true;
                        postBackOptions.ActionUrl = this.PostBackUrl;
                        script = csManager.GetPostBackEventReference(postBackOptions);
                    }
                    else if (this.Click != null || this.Command != null)
                    {
                        script = csManager.GetPostBackEventReference(postBackOptions);
                    }
                }

                // Ensures exactly one trailing semicolon, e.g. "__doPostBack('x','');;" becomes
                // "__doPostBack('x','');".
                return string.IsNullOrEmpty(script) ? script : script.TrimEnd(';') + @";";
            }
        }

        /// <summary>
        /// Gets or sets the Url location of the page to post to from the current page when a button control is clicked.
        /// </summary>
        public string PostBackUrl
        {
            get
            {
                // Kept in view state so it survives postbacks; unset reads as empty, never null.
                return (string)this.ViewState["PostBackUrl"] ?? string.Empty;
            }

            set
            {
                this.ViewState["PostBackUrl"] = value;
            }
        }

        /// <summary>
        /// Gets or sets the text shown in the button.
        /// </summary>
        /// <value>The text shown in the button.</value>
        public string Text { get; set; }

        /// <summary>
        /// Gets or sets the button that causes validation when it is clicked.
        /// </summary>
        public string ValidationGroup
        {
            get
            {
                // Unset reads as empty, the default validation group.
                string s = (string)this.ViewState["ValidationGroup"];

                return s ?? string.Empty;
            }

            set
            {
                this.ViewState["ValidationGroup"] = value;
            }
        }

        #endregion IButtonControl

        #region Field tags

        /// <summary>
        /// Gets the index.
        /// </summary>
        /// <value>
        /// The index.
        /// </value>
        public int Index { get; set; }

        /// <summary>
        /// Gets a value indicating whether this instance is selected.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is selected; otherwise, <c>false</c>.
        /// </value>
        public bool IsSelected { get; set; }

        #endregion Field tags

        #region Properties

        /// <summary>
        /// Gets the Tabs.
        /// </summary>
        /// <value>The Tabs.</value>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Control Tabs
        {
            get { return this.tabs; }
        }

        /// <summary>
        /// Gets or sets the content of this component.
        /// </summary>
        /// <value>
        /// The content of this instance.
        /// </value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string Content { get; set; }

        /// <summary>
        /// Gets or sets the tabs content template.
        /// </summary>
        /// <value>
        /// The tabs content template.
        /// </value>
        [Browsable(false)]
        [DefaultValue(typeof(ITemplate), "")]
        [Description("Tab control template")]
        [TemplateContainer(typeof(Tab))]
        [TemplateInstance(TemplateInstance.Single)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public virtual ITemplate ContentTemplate
        {
            // When no template was set, a literal template is built from Content as it stands at
            // first read; later changes to Content are not picked up.
            get
            {
                if (this.contentTemplate == null)
                {
                    this.contentTemplate = new DefaultContentTemplate
                    {
                        Content = this.Content
                    };
                }

                return this.contentTemplate;
            }

            set
            {
                this.contentTemplate = value;
            }
        }

        /// <summary>
        /// Set by the owning tab strip or accordion; OnInit, OnPreRender and the render methods
        /// need it to be non-null.
        /// </summary>
        internal ITabableControl ParentControl { get; set; }

        #region Element properties

        #region NOT SUPPORTED

        /// <summary>
        /// Gets or sets the access key that allows you to quickly navigate to the button.
        /// </summary>
        /// <value>The access key that allows you to quickly navigate to the button.</value>
        /// <returns>The access key for the Web server control. The default is <see cref="F:System.String.Empty"/>.</returns>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Gets or sets the tab order of the Web server control.
        /// </summary>
        /// <value>The tab order of the Web server control.</value>
        /// <returns>The index value that determines the order in which controls receive focus when the user presses the Tab key. The default is zero.</returns>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override short TabIndex
        {
            get
            {
                return base.TabIndex;
            }

            set
            {
                base.TabIndex = value;
            }
        }

        /// <summary>
        /// Gets or sets the background color of the Web server control.
        /// </summary>
        /// <value>The background color of the Web server control.</value>
        /// <returns>A <see cref="T:System.Drawing.Color"/> that represents the background color of the control. The default is <see cref="F:System.Drawing.Color.Empty"/>, which indicates that this property is not set.</returns>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Gets or sets the border color of the control.
        /// </summary>
        /// <value>The border color of the Web server control.</value>
        /// <returns>A <see cref="T:System.Drawing.Color"/> that represents the border color of the control. The default is <see cref="F:System.Drawing.Color.Empty"/>, which indicates that this property is not set.</returns>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Gets or sets the border style of the Web server control.
        /// </summary>
        /// <value>The border style of the Web server control.</value>
        /// <returns>One of the <see cref="T:System.Web.UI.WebControls.BorderStyle"/> values. The default is <see cref="F:System.Web.UI.WebControls.BorderStyle.NotSet"/>.</returns>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Gets or sets the border width of the Web server control.
        /// </summary>
        /// <value>The border width of the Web server control.</value>
        /// <returns>The width of the border, measured in pixels. The default is <see cref="F:System.Web.UI.WebControls.Unit.Empty"/>.</returns>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Gets the font properties associated with the Web server control.
        /// </summary>
        /// <value>The font properties associated with the Web server control.</value>
        /// <returns>A <see cref="T:System.Web.UI.WebControls.FontInfo"/> that represents the font properties of the Web server control.</returns>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override FontInfo Font
        {
            get
            {
                return base.Font;
            }
        }

        /// <summary>
        /// Gets or sets the foreground color (typically the color of the text) of the Web server control.
        /// </summary>
        /// <value>The foreground color of the Web server control.</value>
        /// <returns>A <see cref="T:System.Drawing.Color"/> that represents the foreground color of the control. The default is <see cref="F:System.Drawing.Color.Empty"/>, which indicates that this property is not set.</returns>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Gets or sets a value indicating whether the Web server control accepts styles from the <see cref="T:System.Web.UI.ThemeableAttribute"/>.
        /// </summary>
        /// <value>
        /// True if the control can be styled by the global theme; otherwise, false. The default is true.
        /// </value>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Gets or sets the skin to apply to the Web server control.
        /// </summary>
        /// <value>The skin to apply.</value>
        /// <returns>The name of the skin to apply to the control. The default is <see cref="F:System.String.Empty"/>.</returns>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Gets or sets the tooltip for the Web server control.
        /// </summary>
        /// <value>The tooltip text.</value>
        /// <returns>The text displayed whenever the mouse hovers over the Web server control. The default is <see cref="F:System.String.Empty"/>.</returns>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Gets or sets the height of the Web server control.
        /// </summary>
        /// <value>The height of the Web server control.</value>
        /// <returns>The height of the Web server control. The default is <see cref="F:System.Web.UI.WebControls.Unit.Empty"/>.</returns>
        /// <exception cref="T:System.ArgumentException">The value is not set to a negative value. </exception>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Gets or sets the width of the Web server control.
        /// </summary>
        /// <value>The width of the Web server control.</value>
        /// <returns>The width of the Web server control. The default is <see cref="F:System.Web.UI.WebControls.Unit.Empty"/>.</returns>
        /// <exception cref="T:System.ArgumentException">The value is not set to a negative value. </exception>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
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

        #endregion NOT SUPPORTED

        #endregion Element properties

        #endregion

        #region Methods

        /// <summary>
        /// Adds a control to the tabs.
        /// </summary>
        /// <param name="control">The control to add.</param>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public void AddControl(Control control)
        {
            // The placeholder is created on the first add, and AddPlaceholderToTemplate attaches
            // it at pre-render.
            if (this.placeHolder == null)
            {
                this.placeHolder = new PlaceHolder();
            }

            this.placeHolder.Controls.Add(control);
        }

        #endregion

        /// <summary>
        /// Implements the Default content template.
        /// </summary>
        internal class DefaultContentTemplate : ITemplate
        {
            #region Constructors

            /// <summary>
            /// Gets or sets the content.
            /// </summary>
            /// <value>The content.</value>
            public string Content { get; set; }

            #endregion

            #region ITemplate Members

            /// <summary>
            /// Instantiates the in.
            /// </summary>
            /// <param name="container">The container.</param>
            public void InstantiateIn(Control container)
            {
                // Create controls for the tab container.
                Literal literal = new Literal();

                // Content is written as raw markup with no encoding.
                literal.Text = this.Content;

                // Inserted at index 0, so the text comes before any controls already in the
                // container.
                container.Controls.AddAt(0, literal);
            }

            #endregion
        }
    }
}
