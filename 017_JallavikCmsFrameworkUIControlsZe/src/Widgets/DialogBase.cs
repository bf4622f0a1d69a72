/*
 * Renders a jQuery UI dialog. OnInit loads the Dialog.ascx template from the CMS template path.
 * OnPreRender copies the public properties into a DialogOptions instance, builds the button object
 * and the create handler as JavaScript text, registers the client packages and builds the init
 * script. RenderControl then emits that script as a script block. Declared DialogButton entries
 * become child controls so they can post back. Controls given to AddControl are placed inside the
 * content template during PreRender. SetInitializationScript must run only after Options and
 * ClientEvents are final, because it serializes them.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
    using Jallavik.Cms.Interfaces.Context;

    /// <summary>
    /// Inner markup elements are parsed as properties, such as Buttons and ContentTemplate, rather
    /// than as child controls.
    /// </summary>
    [ParseChildren(true)]
    [PersistChildren(false)]
    public abstract class DialogBase : InitializingCompositeWidgetBase
    {
        internal const string InvalidTypeMessage = "ZenteTo.Dialog may only contain child controls of type Jallavik.Cms.Framework.UI.ZenteTo.DialogButton";

        /// <summary>
        /// Backing list for Buttons; the page parser fills it from the inner markup.
        /// </summary>
        private List<DialogButton> dialogButtons;
        /// <summary>
        /// Cache for InUpdatePanel; it stays null until the first read.
        /// </summary>
        private bool? _inUpdatePanel;
        /// <summary>
        /// Client init script. SetInitializationScript appends to it and RenderControl emits its
        /// current text.
        /// </summary>
        private System.Text.StringBuilder initScript;
        private ITemplate _contentTemplate;
        /// <summary>
        /// Holds the controls passed to AddControl until OnPreRender moves this container into the
        /// content template.
        /// </summary>
        private Control _controlContainer;
        /// <summary>
        /// Empty means OnPreRender sends no position option.
        /// </summary>
        private string _position = string.Empty;

        /// <summary>
        /// AutoOpen and Modal start false here. OnPreRender copies them over the DialogOptions
        /// defaults, so a dialog does not auto-open unless AutoOpen is set, even though
        /// DialogOptions defaults AutoOpen to true.
        /// </summary>
        public DialogBase()
        {
            this.Options = new DialogOptions();
            this.ClientEvents = new DialogEvents();
            this.dialogButtons = new List<DialogButton>();
            this.Draggable = true;
            this.Resizable = true;
            this.initScript = new System.Text.StringBuilder();
            this._controlContainer = new Control();
        }

        [Browsable(true)]
        public string Title { get; set; }

        [Browsable(true)]
        public string HelpLink { get; set; }

        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override bool Enabled { get; set; }

        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal DialogOptions Options { get; set; }

        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal DialogEvents ClientEvents { get; set; }

        /// <summary>
        /// Inserted as text into every generated jQuery call, inside single or double quotes.
        /// </summary>
        public override string Selector { get; set; }

        public bool AutoOpen { get; set; }

        public bool Draggable { get; set; }

        public bool Resizable { get; set; }

        public bool Modal { get; set; }

        /// <summary>
        /// Stored directly in Options. A Height of 0 together with Resizable false makes
        /// RenderControl add a script that sets the height to auto.
        /// </summary>
        [Browsable(true)]
        public int Height { get => this.Options.Height; set => this.Options.Height = value; }

        [Browsable(true)]
        public int Width { get => this.Options.Width; set => this.Options.Width = value; }

        [Browsable(true)]
        public string Position { get => this._position; set => this._position = value; }

        [Browsable(true)]
        public bool Stack { get => this.Options.Stack; set => this.Options.Stack = value; }

        /// <summary>
        /// When the dialog is visible, OnPreRender overwrites any value set here with 999999.
        /// </summary>
        [Browsable(true)]
        public int Zindex { get => this.Options.Zindex; set => this.Options.Zindex = value; }

        [Browsable(false)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public virtual List<DialogButton> Buttons => this.dialogButtons;

        /// <summary>
        /// The getter creates a DefaultContentTemplate when none is set, so it never returns null.
        /// </summary>
        [Browsable(false)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [DefaultValue(typeof(ITemplate), "")]
        [Description("Dialog content template")]
        [TemplateContainer(typeof(Dialog))]
        [TemplateInstance(TemplateInstance.Single)]
        public virtual ITemplate ContentTemplate { get => this._contentTemplate ?? (this._contentTemplate = new DefaultContentTemplate()); set => this._contentTemplate = value; }

        /// <summary>
        /// Walks the parent chain once through CheckIfInUpdatePanel and then reuses the cached
        /// answer.
        /// </summary>
        private bool InUpdatePanel => this._inUpdatePanel ?? (this._inUpdatePanel = this.CheckIfInUpdatePanel()).Value;

        /// <summary>
        /// The template control is added before base.OnInit runs, so it becomes the first child. In
        /// design mode nothing is loaded.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            if (!this.DesignMode)
            {
                var cmsContext = ServiceFactory.CreateCmsContextService();
                var control = this.Page.LoadControl(cmsContext.ServerControlTemplatePath + "/ZenteTo/Dialog.ascx") as Control;
                this.Controls.Add(control);
                base.OnInit(e);
            }
        }

        protected override void OnPreRender(EventArgs e)
        {
            // An invisible dialog registers no packages and builds no script, but base.OnPreRender
            // still runs.
            if (this.Visible)
            {
                Packages.jQuery.jQueryUI.Dialog.Register(this);
                Packages.jQuery.jQueryUI.ThemeRoller.Register(this);
                Packages.Jallavik.CssFrameworkBase.Register(this);

                if (this.Buttons.Count > 0)
                {
                    Packages.jQuery.jQueryUI.Button.Register(this);
                }

                // Properties are copied at this stage, so values set by page code up to PreRender
                // take effect.
                this.Options.AutoOpen = this.AutoOpen;
                this.Options.Draggable = this.Draggable;
                this.Options.Resizable = this.Resizable;
                this.Options.Modal = this.Modal;
                this.Options.Zindex = 999999;

                if (this.Options.Resizable)
                {
                    Packages.jQuery.jQueryUI.Resizable.Register(this);
                }

                if (this.Options.Draggable)
                {
                    Packages.jQuery.jQueryUI.Draggable.Register(this);
                }

                if (!string.IsNullOrEmpty(this.Title))
                {
                    this.Options.Title = this.Title;
                }

                // Builds a JavaScript object literal that maps each button's text to a click
                // function. Example: Text "OK", OnClientClick "function(){a();}" and CloseDialog
                // true give {"OK":function(){if (guard) {a();} then the guarded close call}.
                if (this.Buttons.Count > 0)
                {
                    var js = new System.Text.StringBuilder();
                    js.Append("{");
                    for (var i = 0; i < this.Buttons.Count; i++)
                    {
                        var button = this.Buttons[i];
                        // Invisible buttons produce no entry.
                        if (button.Visible)
                        {
                            if (string.IsNullOrEmpty(button.Text))
                            {
                                // A visible button must have text, because the text becomes the
                                // property name of the object literal.
                                throw new ArgumentNullException("DialogButton \"" + button.ID + "\" must have a Text value.");
                            }
                            else
                            {
                                // Line breaks are removed and the text is placed between double
                                // quotes.
                                js.Append("\"" + button.Text.Replace(System.Environment.NewLine, string.Empty) + "\":");
                                // The guard checks that the handler's this is the dialog element
                                // before any button code runs.
                                js.Append("function(){if ($jallavik(this).is('ui-dialog') || $jallavik(this).hasClass('ui-dialog-content')) {");

                                if (!string.IsNullOrEmpty(button.OnClientClick))
                                {
                                    // If OnClientClick is a whole function such as
                                    // "function(){a();}", only the body "a();" is inlined, nested
                                    // braces included; other text is inlined as is.
                                    var clientClickRegex = new System.Text.RegularExpressions.Regex("^\\s*(?:function\\b[^{]*|\\([^)]*\\)\\s*=>\\s*)\\{([\\s\\S]*)\\}\\s*$");
                                    var match = clientClickRegex.Match(button.OnClientClick);
                                    // When the regex does not match, group 1 is empty and the
                                    // whole OnClientClick text is inlined.
                                    if (!string.IsNullOrEmpty(match.Groups[1].Value))
                                    {
                                        js.Append(match.Groups[1].Value);
                                    }
                                    else
                                    {
                                        js.Append(button.OnClientClick);
                                    }
                                }

                                // Trailing semicolons are trimmed from the postback reference and
                                // then exactly one is added, so the next appended code stays
                                // valid.
                                if (button.HasServerEvent)
                                {
                                    var clientScript = this.Page.ClientScript;
                                    var options = new PostBackOptions(button);
                                    if (button.CausesValidation)
                                    {
                                        options.PerformValidation = true;
                                        options.ValidationGroup = button.ValidationGroup;
                                    }

                                    js.Append(clientScript.GetPostBackEventReference(options).TrimEnd(new char[] { ';' }) + ";");
                                    // Registering the button as an async postback control makes
                                    // its click a partial postback of the enclosing UpdatePanel.
                                    if (this.InUpdatePanel)
                                    {
                                        ScriptManager.GetCurrent(this.Page).RegisterAsyncPostBackControl(button);
                                    }
                                }

                                // Closes the guard block. The close call that follows has its own
                                // guard.
                                js.Append("}");
                                if (button.CloseDialog)
                                {
                                    js.Append(System.Environment.NewLine + "if ($jallavik(this).is('ui-dialog') || $jallavik(this).hasClass('ui-dialog-content')) { $jallavik(this).dialog(\"close\"); }" + System.Environment.NewLine);
                                }

                                js.Append("}");
                                if (i < this.Buttons.Count - 1)
                                {
                                    js.Append(",");
                                }
                            }
                        }
                    }

                    js.Append("}");
                    // The literal is stored as text, and Options serializes it with
                    // RawStringJsonConverter.
                    this.Options.Buttons = js.ToString();
                }

                if (this.Position.Length > 0)
                {
                    var newPosition = new System.Text.StringBuilder();
                    // A single word such as "center" becomes ['center','center']. Text that
                    // contains '[' is passed on unchanged.
                    if (this.Position.IndexOf('[') == -1)
                    {
                        newPosition.Append("['" + this.Position + "','" + this.Position + "']");
                    }
                    else
                    {
                        newPosition.Append(this.Position);
                    }

                    this.Options.Position = newPosition.ToString();
                }

                // Applies the forced z-index to the dialog's wrapper, which is the parent of the
                // selected element, once the dialog is created.
                var onCreate = "$jallavik('" + this.Selector + "').parent().css('zIndex', '" + this.Options.Zindex + "');";

                // Registers the dialog CSS and adds a help link before the titlebar's existing
                // link. The link opens HelpLink in a new window and toggles ui-state-hover on
                // hover.
                if (!string.IsNullOrEmpty(this.HelpLink))
                {
                    UI.Css.Register(this, CssResolver.UIPath + "/css/Jallavik/Controls/zenteto-dialog.css");
                    var helpString = "<a href=\"" + this.HelpLink + "\" class=\"ui-dialog-titlebar-help ui-corner-all\" onclick=\"window.open(this.href);return false;\"><span>help</span></a>";
                    var cssHelper = "function(){$jallavik(this).addClass('ui-state-hover');},function(){$jallavik(this).removeClass('ui-state-hover')}";
                    onCreate += System.Environment.NewLine + "$jallavik('" + this.Selector + "').parent().find('.ui-dialog-titlebar a').before('" + helpString + "');" + System.Environment.NewLine;
                    onCreate += System.Environment.NewLine + "$jallavik('" + this.Selector + "').parent().find('.ui-dialog-titlebar-help').hover(" + cssHelper + ");" + System.Environment.NewLine;
                }

                // With no user handler, the create event runs only the generated code.
                if (string.IsNullOrEmpty(this.ClientEvents.Create))
                {
                    this.ClientEvents.Create = @"
                    function(event, ui){
                        " + onCreate + @"
                    }
                ";
                }
                else
                {
                    // User declared a custom onCreate function. Append it.
                    var onCreateRegex = new System.Text.RegularExpressions.Regex("^[^{]*{([\\s\\S]*)\\}\\s*$");
                    // Only the body of the user function, nested braces included, is kept and
                    // placed after the generated code; its parameters are dropped.
                    var onCreateMatch = onCreateRegex.Match(this.ClientEvents.Create);

                    // If the user text has no opening brace the regex cannot match, group 1 is
                    // empty, and only the generated code remains.
                    var newOnCreate = new System.Text.StringBuilder();

                    newOnCreate.Append("function(event, ui){");
                    newOnCreate.Append(onCreate + System.Environment.NewLine);
                    newOnCreate.Append(onCreateMatch.Groups[1].Value);
                    newOnCreate.Append("}");

                    this.ClientEvents.Create = newOnCreate.ToString();
                }

                // Runs after every Options and ClientEvents assignment above, because it
                // serializes both.
                this.SetInitializationScript();

                // This bit of inception-like awesomeness allows us to wrap the dialog control's
                // children with the template's controls if defined.
                if (this.ContentTemplate is Control templateAsControl)
                {
                    // DefaultContentTemplate is a Control whose Controls point to its inner
                    // container, so the dialog's container ends up inside it. A custom template
                    // that is not a Control skips this step.
                    templateAsControl.Controls.Add(this._controlContainer);
                }
            }

            base.OnPreRender(e);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            // Throws unless the dialog sits inside a server-side form.
            this.Page.VerifyRenderingInServerForm(this);
            base.Render(writer);
        }

        /// <summary>
        /// Added controls reach the page only through the template step in OnPreRender.
        /// </summary>
        public void AddControl(Control control) => this._controlContainer.Controls.Add(control);

        /// <summary>
        /// Adding the buttons as children gives them places in the control tree, which their
        /// postback references need. The type check also skips null entries.
        /// </summary>
        protected override void CreateChildControls()
        {
            for (var i = 0; i < this.Buttons.Count; i++)
            {
                if (this.Buttons[i] is DialogButton button)
                {
                    this.Controls.Add(button);
                }
            }
        }

        /// <summary>
        /// Checks if our control is in an UpdatePanel.
        /// </summary>
        /// <returns>true if in an UpdatePanel, false otherwise.</returns>
        protected bool CheckIfInUpdatePanel()
        {
            // The search stops at the page form, so an UpdatePanel outside the form is not
            // counted.
            Control parent = this;
            while (parent.Parent != null)
            {
                // Get the parent control and check if it's an UpdatePanel.
                parent = parent.Parent;
                if (parent is UpdatePanel)
                {
                    return true;
                }

                // End search early if we hit the page form.
                if (parent is HtmlForm)
                {
                    return false;
                }
            }

            // We did not find an UpdatePanel, return false.
            return false;
        }

        /// <summary>
        /// First destroys and removes any dialog already built on the selector, for example after a
        /// partial postback, and then calls dialog(). With no option or event JSON the call is
        /// dialog(). Otherwise the argument starts with appendTo form, so the dialog's markup stays
        /// inside the form.
        /// </summary>
        protected override void SetInitializationScript()
        {
            this.initScript.Append("if($jallavik(\"" + this.Selector + "\").parent().is(\".ui-dialog\")){ " + System.Environment.NewLine + "$jallavik(\"" + this.Selector + "\").dialog(\"destroy\").remove(); " + System.Environment.NewLine + "}");
            this.initScript.Append(System.Environment.NewLine + "$jallavik(\"" + this.Selector + "\").dialog(");

            if (this.Options.HasJson || this.ClientEvents.HasJson)
            {
                this.initScript.Append("{\"appendTo\":\"form\", " + System.Environment.NewLine);
                if (this.Options.HasJson)
                {
                    this.initScript.Append(this.Options.ToJsonString());

                    if (this.ClientEvents.HasJson)
                    {
                        // A comma separates the two JSON parts only when both are present.
                        this.initScript.Append("," + System.Environment.NewLine);
                    }
                }

                if (this.ClientEvents.HasJson)
                {
                    this.initScript.Append(this.ClientEvents.ToJsonString() + System.Environment.NewLine);
                }

                this.initScript.Append("}");
            }

            this.initScript.Append(");");
        }

        public override void RenderControl(HtmlTextWriter writer)
        {
            if (this.DesignMode == false && this.Visible)
            {
                // During an async postback the script is registered only when IsAjaxSafe returns
                // true. IsAjaxSafe returns true there only when an enclosing UpdatePanel is
                // partially rendering.
                if (!this.IsAjax || (this.IsAjax && this.IsAjaxSafe()))
                {
                    JavaScriptResolver.RegisterJavaScriptBlock(this, this.initScript.ToString(), true);
                }
            }

            // This auto-height script is registered whatever the values of DesignMode and Visible.
            if (this.Height == 0 && this.Resizable == false)
            {
                string script = "if($jallavik(\"" + this.Selector + "\").parent().is(\".ui-dialog\")){ " + System.Environment.NewLine + "$jallavik(\"" + this.Selector + "\").css(\"height\", \"auto\"); " + System.Environment.NewLine + "}";
                JavaScriptResolver.RegisterJavaScriptBlock(this, script, true);
            }

            base.RenderControl(writer);
        }

        /// <summary>
        /// True only when the page has a ScriptManager that is in an async postback.
        /// </summary>
        private bool IsAjax
        {
            get
            {
                bool isAjax = false;
                ScriptManager scriptMgr = ScriptManager.GetCurrent(Page);

                if (scriptMgr != null && scriptMgr.IsInAsyncPostBack)
                {
                    isAjax = true;
                }

                return isAjax;
            }
        }

        /// <summary>
        /// Verifies that the dialog will be outside an updating update panel.
        /// </summary>
        /// <returns>True if safe or not in an update panel at all. false otherwise.</returns>
        private bool IsAjaxSafe()
        {
            // With no ScriptManager or on a full postback the result stays true.
            var safe = true;
            var scriptMgr = ScriptManager.GetCurrent(this.Page);

            if (scriptMgr != null && scriptMgr.IsInAsyncPostBack)
            {
                safe = this.IsInUpdatingUpdatePanel();
            }

            return safe;
        }

        /// <summary>
        /// Checks to see if there are any updating parents in the control hierarchy.
        /// </summary>
        /// <returns>True if inside an update panel rendering, false otherwise.</returns>
        private bool IsInUpdatingUpdatePanel()
        {
            // Walks up from Parent until it reaches the form or a null parent. It stops at the
            // first UpdatePanel that is partially rendering, and a panel that is not rendering
            // lets the walk go on to outer ones.
            var isWithinUpdatePanelPartialRendering = false;
            var parent = this.Parent;

            if (!(parent is HtmlForm))
            {
                while (!(parent is HtmlForm))
                {
                    if (parent is UpdatePanel)
                    {
                        isWithinUpdatePanelPartialRendering = ((UpdatePanel)parent).IsInPartialRendering;
                    }

                    if (isWithinUpdatePanelPartialRendering || parent == null)
                    {
                        break;
                    }

                    parent = parent.Parent;
                }
            }

            return isWithinUpdatePanelPartialRendering;
        }

        /// <summary>
        /// The obsolete attribute has error set to true, so any code that uses ToolTip fails to
        /// compile.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string ToolTip { get => base.ToolTip; set => base.ToolTip = value; }

        /// <summary>
        /// Default template whose Controls collection is its inner container. Anything added to it
        /// therefore lands in that container, and InstantiateIn places the same container in the
        /// target.
        /// </summary>
        internal class DefaultContentTemplate : Control, ITemplate
        {
            private Control _controlContainer = new Control();

            public void InstantiateIn(Control container) => container.Controls.Add(this._controlContainer);

            public override ControlCollection Controls => this._controlContainer.Controls;
        }
    }
}
