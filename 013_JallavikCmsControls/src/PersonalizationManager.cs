/*
 * Builds a web-part personalization toolbar: a panel with a header, an optional user/shared scope
 * selector, one link button per enabled display mode the user's CMS roles allow, a reset link, a
 * hidden exit (browse) button and a hidden field carrying UrlCompareMode. GetPermissions turns
 * role membership into the move, edit and add flags. CreateChildControls reads those flags and
 * hides the whole control when none is set. The page's web part manager is kept late-bound in
 * m_manager and shared by every handler. A mode button click sets the manager's display mode, and
 * RefreshButton then finds sibling buttons and their spacer literals by ID to switch their
 * visibility and labels.
 */
namespace Jallavik.Cms.Controls
{
    #region Using directives

    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;

    using Jallavik.Cms.Common;

    #endregion

    #region PersonalizationManager

    /// <summary>
    /// Designs a PersonalizationManager-type control.
    /// </summary>
    [
            DefaultProperty("Text"),
            ToolboxData("<{0}:PersonalizationManager runat=server></{0}:PersonalizationManager>")
    ]
    public class PersonalizationManager : Jallavik.Cms.Controls.EkWebControl, INamingContainer
    {
        #region Member Variables

        private string m_LabelHeader = "Personalize Manager";                       // header text
        private string m_LabelResetState = "Reset To Default";                      // reset state
        private string m_LabelResetStateToolTip = "Reset the current user's personalization data for the page."; // reset state tool tip
        private string m_LabelUserScope = "Current User";                           // user scope text
        private string m_LabelSharedScope = "Public Users";                         // shared scope text
        private string m_LabelPersonalizeScopeText = "Personalization For";         // Personalize Scope Text
        private string m_LabelAdd = "Add Content";                                  // add content button text
        private string m_LabelEdit = "Personalize";                                 // personalize button text
        /// <summary>
        /// Label for the Design mode button (see GetDisplayName); the PersonalizeStartText setter
        /// keeps it equal to m_LabelEdit.
        /// </summary>
        private string m_LabelMove = "Personalize";                                 // personalize button text
        private string m_LabelExit = "Done";                                        // exit content button text
        private string m_LabelAddContentExit = "Done Add Content";                  // exit add content button text

        /// <summary>
        /// Filled in CreateChildControls from the page, or from ViewState when the page has none;
        /// every click and scope handler reads it.
        /// </summary>
        private dynamic m_manager;                                               // web part manager (late-bound: Mono's System.Web has no WebPartManager, and a field of that type stops the site's scan of its assemblies' types)

        /// <summary>
        /// Permission flags filled by GetPermissions; when all three of the move, edit and add
        /// flags are false, CreateChildControls hides the control and builds nothing.
        /// </summary>
        private bool m_permPersonalize = false;
        private bool m_permPersonalizeAdmin = false;
        private bool m_permPersonalizeEditOnly = false; // add/move/delete/edit content
        private bool m_permPersonalizeAddOnly = false;  // add content
        private bool m_permPersonalizeMoveOnly = false; // move content

        /// <summary>
        /// Together with the admin flag, decides whether the user/shared scope radio panel is
        /// built.
        /// </summary>
        private bool m_AllowScopeChage = true;
        /// <summary>
        /// Cache for FormControl, filled on first access outside design time.
        /// </summary>
        private HtmlForm _FormControl;

        /// <summary>
        /// Chooses the separator between mode buttons: a line break for Vertical, a non-breaking
        /// space otherwise.
        /// </summary>
        private EkWebControl.DisplayFormat _Display = EkWebControl.DisplayFormat.Vertical;
        /// <summary>
        /// Copied into the hidden tellaraUrlCompareMode field on every build; the default is
        /// "Path".
        /// </summary>
        private string _UrlCompareMode = "Path";
        #endregion

        #region Properties

        /// <summary>
        /// Gets/Sets whether the personalization scope can be changed.
        /// </summary>
        [
            Bindable(false),
            Category("Jallavik"),
            Description(""),
        ]
        public bool AllowScopeChange
        {
            get
            {
                return m_AllowScopeChage;
            }
            set
            {
                // Only a real change marks the control dirty through the base class's SetDirty;
                // setting the same value again does nothing.
                if (value != m_AllowScopeChage)
                {
                    m_AllowScopeChage = value;
                    SetDirty();
                }
            }
        }

        [
            Bindable(false),
            Category("Jallavik"),
            Description(""),
        ]
        public string UrlCompareMode
        {
            get
            {
                return _UrlCompareMode;
            }
            set
            {
                // As with the other text properties, SetDirty runs only when the value differs
                // from the stored one.
                if (_UrlCompareMode != value)
                {
                    SetDirty();
                    _UrlCompareMode = value;
                }
            }
        }

        [
            Category("Jallavik"),
            Bindable(true),
            DefaultValue(EkWebControl.DisplayFormat.Vertical),
            Description("The display format of the image - horizontal or vertical.")
        ]
        public EkWebControl.DisplayFormat Display
        {
            get 
            {
                return _Display; 
            }
            set
            {
                // A change marks the control dirty and calls DesignTimeFill, so the new separator
                // style is applied the next time the buttons are built.
                if (_Display != value)
                {
                    SetDirty();
                    _Display = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets/Sets the header text.
        /// </summary>
        [
            Category("Jallavik"),
            Bindable(false),
            TypeConverter(typeof(LocalizablePropTypeConverter)),
            DefaultValue("res_pcm_header"),
            Description("The HeaderText of the control. Default value is set as \"res_pcm_header\".")
        ]
        public string HeaderText
        {
            get
            {
                return m_LabelHeader;
            }
            set
            {
                // The header text is placed into the header label on each CreateChildControls run.
                if (m_LabelHeader != value)
                {
                    SetDirty();
                    m_LabelHeader = value;
                    DesignTimeFill();
                }
            }
        }

        private Color m_HeaderBackColor;
        /// <summary>
        /// HeaderBackColor sets the header background color.
        /// </summary>
        [
            Description("HeaderBackColor sets the header background color."),
            Category("Jallavik"),
            Bindable(false),
            Browsable(true),
            TypeConverter(typeof(WebColorConverter)),
        ]
        public Color HeaderBackColor
        {
            get
            {
                return m_HeaderBackColor;
            }
            // Stored without a change check or SetDirty call; CreateChildControls applies it to
            // the header label after BackColor, so it overrides the header's background.
            set
            {
                m_HeaderBackColor = value;
            }
        }

        /// <summary>
        /// Gets/Sets the reset link text.
        /// </summary>
        [
            Category("Jallavik"),
            Bindable(false),
            TypeConverter(typeof(LocalizablePropTypeConverter)),
            DefaultValue("res_pcm_resetstate"),
            Description("The display text for the reset link. Default value is set as \"res_pcm_resetstate\".")
        ]
        public string ResetLinkText
        {
            get
            {
                return m_LabelResetState;
            }
            set
            {
                if (m_LabelResetState != value)
                {
                    SetDirty();
                    m_LabelResetState = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets/Sets the reset link tool tip.
        /// </summary>
        [
            Category("Jallavik"),
            Bindable(false),
            TypeConverter(typeof(LocalizablePropTypeConverter)),
            DefaultValue("res_pcm_reset_alt"),
            Description("The display text for the reset link. Default value is set as \"res_pcm_reset_alt.\".")
        ]
        public string ResetLinkToolTip
        {
            get
            {
                return m_LabelResetStateToolTip;
            }
            set
            {
                // Used only as the reset link's tool tip.
                if (m_LabelResetStateToolTip != value)
                {
                    m_LabelResetStateToolTip = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the current user radio button text.
        /// </summary>
        [
            Category("Jallavik"),
            Bindable(false),
            TypeConverter(typeof(LocalizablePropTypeConverter)),
            DefaultValue("res_pcm_usrscope"),
            Description("The display text for the current user radio button. Default value is set as \"res_pcm_usrscope\".")
        ]
        public string CurrentUserButtonText
        {
            get
            {
                return m_LabelUserScope;
            }
            set
            {
                if (m_LabelUserScope != value)
                {
                    SetDirty();
                    m_LabelUserScope = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets/Sets the public user radio button text.
        /// </summary>
        [
            Category("Jallavik"),
            Bindable(false),
            TypeConverter(typeof(LocalizablePropTypeConverter)),
            DefaultValue("res_pcm_shrscope"),
            Description("The display text for the public user radio button. Default value is set as \"res_pcm_shrscope\".")
        ]
        public string PublicUserButtonText
        {
            get
            {
                return m_LabelSharedScope;
            }
            set
            {
                if (m_LabelSharedScope != value)
                {
                    SetDirty();
                    m_LabelSharedScope = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets/Sets the Personalize Scope text.
        /// </summary>
        [
            Category("Jallavik"),
            Bindable(false),
            TypeConverter(typeof(LocalizablePropTypeConverter)),
            DefaultValue("res_pcm_scptxt"),
            Description("Set legend text for Personalize Scope fields. Default value is set as \"res_pcm_scptxt\".")
        ]
        public String PersonalizeScopeText
        {
            get
            {
                return m_LabelPersonalizeScopeText;
            }
            set
            {
                if (m_LabelPersonalizeScopeText != value)
                {
                    SetDirty();
                    m_LabelPersonalizeScopeText = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets/Sets the start personalize link text.
        /// </summary>
        [
            Category("Jallavik"),
            Bindable(false),
            TypeConverter(typeof(LocalizablePropTypeConverter)),
            DefaultValue("res_pcm_start"),
            Description("Set text for start personalize link. Default value is set as \"res_pcm_start\".")
        ]
        public string PersonalizeStartText
        {
            get
            {
                return m_LabelEdit;
            }
            set
            {
                // Sets both the Edit label and the Move (Design) label, so the two buttons always
                // share one caption.
                if (m_LabelEdit != value)
                {
                    SetDirty();
                    m_LabelEdit = value;
                    m_LabelMove = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets/Sets the add content label prompt.
        /// </summary>
        [
            Category("Jallavik"),
            Bindable(false),
            TypeConverter(typeof(LocalizablePropTypeConverter)),
            DefaultValue("res_pcm_add"),
            Description("Set text for add content link. Default value is set as \"res_pcm_add\".")
        ]
        public string AddContentText
        {
            get
            {
                return m_LabelAdd;
            }
            set
            {
                // Becomes the Catalog button's label through GetDisplayName.
                if (m_LabelAdd != value)
                {
                    SetDirty();
                    m_LabelAdd = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets/Sets the exit add content label prompt.
        /// </summary>
        [
            Category("Jallavik"),
            Bindable(false),
            TypeConverter(typeof(LocalizablePropTypeConverter)),
            DefaultValue("res_pcm_addexit"),
            Description("Set text for exit add content link. Default value is set as \"res_pcm_addexit\".")
        ]
        public string AddContentExitText
        {
            get
            {
                return m_LabelAddContentExit;
            }
            set
            {
                // Shown on the Edit or Design button while in Catalog mode; RefreshButton swaps it
                // in and puts the exit icon beside it.
                if (m_LabelAddContentExit != value)
                {
                    SetDirty();
                    m_LabelAddContentExit = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets/Sets the exit label prompt.
        /// </summary>
        [
            Category("Jallavik"),
            Bindable(false),
            TypeConverter(typeof(LocalizablePropTypeConverter)),
            DefaultValue("res_pcm_exit"),
            Description("Set text for exit personalization mode link. Default value is set as \"res_pcm_exit\".")
        ]
        public string PersonalizeExitText
        {
            get
            {
                return m_LabelExit;
            }
            set
            {
                // Becomes the Browse (exit) button's label through GetDisplayName.
                if (m_LabelExit != value)
                {
                    SetDirty();
                    m_LabelExit = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Looks up the enclosing form from the parent only once and outside design time; at design
        /// time the property stays null, so CheckFormExists does nothing there.
        /// </summary>
        protected HtmlForm FormControl
        {
            get
            {
                if (_FormControl == null && !DesignTime)
                {
                    _FormControl = EkFunctions.FindForm(this.Parent);
                }
                return _FormControl;
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Builds the toolbar in a fixed order: permission check, manager lookup, header, optional
        /// scope radios, mode buttons, reset link, hidden browse button, hidden field. Outside
        /// design time the mode buttons come from the manager's supported modes. At design time a
        /// fixed Browse/Edit/Catalog preview is used instead.
        /// </summary>
        protected override void CreateChildControls()
        {
            if (!DesignTime)
            {
                // At design time the permissions are not read here; Fill sets them before it calls
                // this method.
                GetPermissions();
            }

            // Example: a user in none of the mover, editor or contributor roles (and not a
            // personalizer or admin) gets an invisible control with no children.
            if ((!m_permPersonalizeMoveOnly) && (!m_permPersonalizeEditOnly) && (!m_permPersonalizeAddOnly))
            {
                this.Visible = false;
                Hide = true;
                return;
            }

			string buttonIconURL = "";
            int htmlElementCount = 0;
            // The manager comes from the page first, then from the ViewState entry. If it is still
            // null outside design time, the method returns before Controls.Clear, so no new
            // toolbar is built.
            if (this.Page != null)
                m_manager = WebPartManager.GetCurrentWebPartManager(this.Page);
            if (m_manager == null)
            {
                m_manager = (WebPartManager)this.ViewState["JallavikPersonalizationManager"];
                if (m_manager == null && !DesignTime) 
                {
                    return;
                }
            }

            // Removes earlier children so repeated calls, such as the design-time call from Fill,
            // don't duplicate the toolbar.
            Controls.Clear();

            // setup panel
            Panel panel = new Panel();
            // The panel copies this control's width, background color and font names so the
            // toolbar matches the control's own styling.
            panel.Width = this.Width;
            panel.BackColor = this.BackColor;
            panel.Font.Names = this.Font.Names;

            panel.Controls.Clear();

            // add header label
            Label labelHeader = new Label();
            labelHeader.BackColor = this.BackColor;
            labelHeader.Style.Add("white-space", "no-wrap");
            labelHeader.Text = m_LabelHeader;
            labelHeader.Width = Unit.Percentage(100);
            // Replaces the BackColor set a few lines above, so the header uses HeaderBackColor.
            labelHeader.BackColor = HeaderBackColor;

            panel.Controls.Add(labelHeader);

            // add scope selection radio
            if (m_permPersonalizeAdmin && this.AllowScopeChange)
            {
                // force new line after header text
                panel.Controls.Add(new LiteralControl("<br />"));

                // The scope panel is shown only to personalization admins when AllowScopeChange is
                // true. Its GroupingText renders as a legend titled with the scope text.
                Panel panelScope = new Panel();
                panelScope.ID = "panelScope";
                panelScope.Style.Add("white-space", "no-wrap");
                panelScope.GroupingText = m_LabelPersonalizeScopeText;

                // create current user scope radio button
                RadioButton radioCurrentUser = new RadioButton();
                radioCurrentUser.GroupName = "scope";
                // Both radios share the group "scope", so only one can be checked. AutoPostBack
                // posts the change right away, and the CheckedChanged handlers then switch the
                // manager's scope.
                radioCurrentUser.AutoPostBack = true;
                radioCurrentUser.Text = m_LabelUserScope;
                radioCurrentUser.CheckedChanged += new EventHandler(UserScope_CheckedChanged);
                panelScope.Controls.Add(radioCurrentUser);

                // create shared user scope radio button
                RadioButton radioSharedUser = new RadioButton();
                radioSharedUser.GroupName = "scope";
                radioSharedUser.AutoPostBack = true;
                radioSharedUser.Text = m_LabelSharedScope;
                radioSharedUser.CheckedChanged += new EventHandler(SharedScope_CheckedChanged);
                panelScope.Controls.Add(radioSharedUser);

                // Hidden by default. At run time it is shown only when the manager reports
                // CanEnterSharedScope, and the radio matching the current scope is checked. At
                // design time it is always shown, with Current User checked.
                panelScope.Visible = false;

                // set scope visibility
                if (!DesignTime)
                {
                    if (m_manager.Personalization.CanEnterSharedScope)
                    {
                        panelScope.Visible = true;

                        // set default scope selection
                        if ((m_manager.Personalization.Scope) == PersonalizationScope.User)
                            radioCurrentUser.Checked = true;
                        else
                            radioSharedUser.Checked = true;
                    }
                }
                else
                {
                    panelScope.Visible = true;
                    radioCurrentUser.Checked = true;
                }

                panel.Controls.Add(panelScope);

                // force new line after inital items
                panel.Controls.Add(new LiteralControl("<br />"));
            }

            // add mode selection buttons
            if (!DesignTime)
            {
                // Remembers the button for the manager's current display mode so RefreshButton can
                // be applied once all buttons exist.
                LinkButton defaultActiveButton = null;
                foreach (WebPartDisplayMode mode in m_manager.SupportedDisplayModes)
                {
                    if (mode.IsEnabled(m_manager))
                    {
                        // Only enabled modes are considered. Edit needs the edit flag, Catalog
                        // needs the add flag, and Browse is skipped here because it gets its own
                        // button later. Design is hidden for an editor who is not an admin and
                        // otherwise follows the move flag. Any other mode is shown. Example: a
                        // Personalizer who is not an admin has all three flags, so Edit and
                        // Catalog show but Design is hidden.
                        bool showButton = true;

                        // show move button even without edit rights
                        if (mode.Name.ToLower() == "edit") showButton = m_permPersonalizeEditOnly;
                        if (mode.Name.ToLower() == "design")
                        {
                            if (m_permPersonalizeEditOnly && !m_permPersonalizeAdmin)
                            {
                                showButton = false;
                            }
                            else
                            {
                                showButton = m_permPersonalizeMoveOnly;
                            }
                        }
                        if (mode.Name.ToLower() == "catalog") showButton = m_permPersonalizeAddOnly;
                        if (mode.Name.ToLower() == "browse") showButton = false;

                        if (showButton)
                        {
                            string startTag = "";
                            // Each button is preceded by a separator literal, chosen by Display.
                            if (Display == EkWebControl.DisplayFormat.Vertical)
                            {
                                startTag = "<br />";
                            }
                            else
                            {
                                startTag = "&nbsp;";
                            }

								// Create the button
								LinkButton button = new LinkButton();
                            button.Text = GetDisplayName(mode.Name);
                            // The CSS class equals the ID, so the buttons can be styled per mode.
                            button.CssClass = "tellaraModeBtn_" + mode.Name;
                            // RefreshButton and FindControl look buttons up by the ID
                            // "tellaraModeBtn_" plus the mode name. Changing this pattern breaks every
                            // visibility and label switch.
                            button.ID = "tellaraModeBtn_" + mode.Name;
                            button.Style.Add("white-space", "no-wrap");
                            button.ToolTip = button.Text;
                            // LinkButtonModes_Click maps CommandName back to the mode through
                            // SupportedDisplayModes, so the command must be the exact mode name.
                            button.CommandName = mode.Name;
                            button.Click += new EventHandler(this.LinkButtonModes_Click);

                            // set button icon
                            buttonIconURL = GetIconSrc(mode.Name);
                            if (buttonIconURL != String.Empty)
                            {
                                buttonIconURL = "<img src=\"" + buttonIconURL + "\" border=\"0\" alt=\"" + button.Text + "\" />" + "&nbsp;" + button.Text;
                                button.Text = buttonIconURL;
                            }


                            // The Catalog button starts hidden unless the manager is already in
                            // Edit or Design mode; RefreshButton later shows it when one of those
                            // modes is entered.
                            if (mode.Name.ToLower() == "browse")
                            {
                                // prevent miskilled button from showing
                                if (this.m_manager.DisplayMode == WebPartManager.BrowseDisplayMode)
                                {
                                    button.Visible = false;
                                }
                            }
                            else if (mode.Name.ToLower() == "catalog" &&
                                this.m_manager.DisplayMode != WebPartManager.EditDisplayMode &&
                              this.m_manager.DisplayMode != WebPartManager.DesignDisplayMode)
                            {
                                // prevent miskilled button from showing
                                button.Visible = false;
                            }

                            if (startTag != "")
                            {
                                // The literal's ID is the button ID plus "_lit", which lets
                                // RefreshButton show or hide a separator together with its button.
                                LiteralControl startButtonTag = new LiteralControl(startTag);
                                startButtonTag.ID = button.ID + "_lit";
                                // The separator is hidden when its button is hidden, or when no
                                // button has been added yet, so the list never starts with a break
                                // or space. Example: vertical layout with Edit then Catalog gives
                                // Edit no leading break, while Catalog gets one if it is visible.
                                if (button.Visible == false || htmlElementCount == 0) startButtonTag.Visible = false;
                                panel.Controls.Add(startButtonTag);
                            }

                            // determain default active display mode and hide the button
                            if (m_manager.DisplayMode == mode)
                            {
                                defaultActiveButton = button;
                            }


                            panel.Controls.Add(button);
                            // Counts only buttons that were actually added, which drives the
                            // leading-separator rule above.
                            htmlElementCount++;
                        }
                    } // if enabled
                } // for each mode in supported modes

                // set button visibility
                if (defaultActiveButton != null)
                    RefreshButton(this.m_manager.DisplayMode, defaultActiveButton);
            }
            else
            {
                // Design-time preview: three fixed buttons with no IDs, click handlers or
                // permission filtering, and the first separator hidden.
                foreach (string modeName in new string[] { "Browse", "Edit", "Catalog" })
                {
                    string startTag = "";
                    if (Display == EkWebControl.DisplayFormat.Vertical)
                    {
                        startTag = "<br />";
                    }
                    else
                    {
                        startTag = "&nbsp;";
                    }

                    LinkButton button = new LinkButton();
                    button.Text = GetDisplayName(modeName);

                    // set button icon
                    buttonIconURL = GetIconSrc(modeName);
                    if (buttonIconURL != String.Empty)
                    {
                        buttonIconURL = "<img src=\"" + buttonIconURL + "\" border=\"0\" alt=\"" + button.Text + "\" />" + "&nbsp;" + button.Text;
                        button.Text = buttonIconURL;
                    }
                    button.Style.Add("white-space", "no-wrap");
                    if (startTag != "")
                    {
                        LiteralControl startButtonTag = new LiteralControl(startTag);
                        if (htmlElementCount == 0) startButtonTag.Visible = false;
                        panel.Controls.Add(startButtonTag);
                    }
                    panel.Controls.Add(button);
                    htmlElementCount++;
                }
            }

            // add break between control buttons and default control mode buttons
            panel.Controls.Add(new LiteralControl("<br />"));

            // add reset button
            LinkButton buttonReset = new LinkButton();
            buttonReset.Text = this.m_LabelResetState;
            buttonReset.ID = "tellaraModeBtn_reset";
            buttonReset.Style.Add("white-space", "no-wrap");
            buttonReset.ToolTip = m_LabelResetStateToolTip;
            buttonReset.Click += new EventHandler(this.LinkButton_Click);
            buttonReset.Visible = false;

            // set button icon
            buttonIconURL = GetIconSrc("reset");
            if (buttonIconURL != String.Empty)
            {
                buttonIconURL = "<img src=\"" + buttonIconURL + "\" border=\"0\" alt=\"" + buttonReset.Text + "\" />" + "&nbsp;" + buttonReset.Text;
                buttonReset.Text = buttonIconURL;
            }
            panel.Controls.Add(buttonReset);

            // add browse display mode button
            if (WebPartManager.BrowseDisplayMode.IsEnabled(m_manager))
            {
                // add break between control buttons and default control mode buttons
                panel.Controls.Add(new LiteralControl("<br />"));

                LinkButton button = new LinkButton();
                // GetDisplayName maps Browse to the exit label, so this button reads as the "Done"
                // action.
                button.Text = GetDisplayName(WebPartManager.BrowseDisplayMode.Name);
                button.ID = "tellaraModeBtn_" + WebPartManager.BrowseDisplayMode.Name;
                button.Style.Add("white-space", "no-wrap");
                // Unlike the other mode buttons, the tool tip is the raw mode name, not the
                // display label.
                button.ToolTip = WebPartManager.BrowseDisplayMode.Name;
                button.CommandName = WebPartManager.BrowseDisplayMode.Name;
                button.Click += new EventHandler(this.LinkButtonModes_Click);
                button.Visible = false;

                // set button icon
                buttonIconURL = GetIconSrc(WebPartManager.BrowseDisplayMode.Name);
                if (buttonIconURL != String.Empty)
                {
                    buttonIconURL = "<img src=\"" + buttonIconURL + "\" border=\"0\" alt=\"" + button.Text + "\" />" + "&nbsp;" + button.Text;
                    button.Text = buttonIconURL;
                }

                panel.Controls.Add(button);
            }

            // add a hidden input for UrlCompareMode
            HiddenField tellaraUrlCompareMode = new HiddenField();
            tellaraUrlCompareMode.ID = "tellaraUrlCompareMode";
            tellaraUrlCompareMode.Value = this.UrlCompareMode.ToString();
            panel.Controls.Add(tellaraUrlCompareMode);

            // finish panel and add to control
            Controls.Add(panel);
        }

        /// <summary>
        /// Calls EnsureChildControls before the base rendering so the toolbar exists even if
        /// nothing else triggered CreateChildControls.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter output)
        {

            EnsureChildControls();
            base.RenderContents(output);
        }

        /// <summary>
        /// Order matters: permissions are read first so the flags are set before the design-time
        /// call to CreateChildControls. The form's onsubmit handler is checked last.
        /// </summary>
        public override void Fill()
        {
            GetPermissions();
            base.Fill();

            if (DesignTime)
            {
                this.CreateChildControls();
            }

            CheckFormExists();
        }

        #region helper methods

        /// <summary>
        /// Matches mode names without regard to case and builds each icon URL under the application
        /// path. Edit and Design share one image. Unknown names return an empty string, which
        /// callers test to keep a text-only label.
        /// </summary>
        private string GetIconSrc(string modeName)
        {
            switch (modeName.ToLower())
            {
                case "browse":
                    return Connection.GetApplicationPath() + "images/application/pers_personalize_exit_link.gif";
                case "design":
                    return Connection.GetApplicationPath() + "images/application/pers_link.gif";
                case "catalog":
                    return Connection.GetApplicationPath() + "images/application/pers_addcontent_link.gif";
                case "edit":
                    return Connection.GetApplicationPath() + "images/application/pers_link.gif";
                case "reset":
                    return Connection.GetApplicationPath() + "images/application/pers_personalize_reset_link.gif";
                default:
                    return "";
            }
        }

        /// <summary>
        /// At run time, admin membership implies personalize, and personalize sets all three flags.
        /// Otherwise each flag comes from its own role: mover to move, editor to edit, contributor
        /// to add. Those three are only ever set to true here and are queried again only while
        /// still false, so once set they stay set for this instance. Example: a user who is only a
        /// contributor gets just the add flag and sees only the Catalog button.
        /// </summary>
        private void GetPermissions()
        {
            if (!DesignTime)
            {
                m_permPersonalizeAdmin = ((CommonApi)Connection.api).IsARoleMember(EkEnumeration.CmsRoleIds.PersonalizationAdminWP);
                if (m_permPersonalizeAdmin)
                {
                    m_permPersonalize = true;
                }
                if (!m_permPersonalize)
                {
                    m_permPersonalize = ((CommonApi)Connection.api).IsARoleMember(EkEnumeration.CmsRoleIds.Personalizer);
                }
                if (m_permPersonalize)
                {
                    m_permPersonalizeMoveOnly = true;
                    m_permPersonalizeEditOnly = true;
                    m_permPersonalizeAddOnly = true;
                }
                else
                {
                    if (!m_permPersonalizeMoveOnly)
                    {
                        m_permPersonalizeMoveOnly = ((CommonApi)Connection.api).IsARoleMember(EkEnumeration.CmsRoleIds.PersonalizationMover);
                    }
                    if (!m_permPersonalizeEditOnly)
                    {
                        m_permPersonalizeEditOnly = ((CommonApi)Connection.api).IsARoleMember(EkEnumeration.CmsRoleIds.PersonalizationEditor);
                    }
                    if (!m_permPersonalizeAddOnly)
                    {
                        m_permPersonalizeAddOnly = ((CommonApi)Connection.api).IsARoleMember(EkEnumeration.CmsRoleIds.PersonalizationContributor);
                    }
                }
            }
            else
            {
                // At design time no role lookup is made; the flags are set directly for the
                // designer preview.
                m_permPersonalize = true;
                m_permPersonalizeAdmin = true;
                m_permPersonalizeEditOnly =  true;
                m_permPersonalizeEditOnly = true;
                m_permPersonalizeAddOnly = true;
            }
        }

        /// <summary>
        /// Looks up the selected value as a mode name; when no mode matches, the current display
        /// mode is kept.
        /// </summary>
        void DisplayModeDropdown_SelectedIndexChanged(object sender, EventArgs e)
        {
            string selectedMode = ((DropDownList)sender).SelectedValue;
            WebPartDisplayMode mode = this.m_manager.SupportedDisplayModes[selectedMode];

            if (mode != null)
            {
                this.m_manager.DisplayMode = mode;
            }
        }

        /// <summary>
        /// Handler for the reset link; it clears the current personalization data through the
        /// manager.
        /// </summary>
        void LinkButton_Click(object sender, EventArgs e)
        {
            m_manager.Personalization.ResetPersonalizationState();
        }

        /// <summary>
        /// Toggles only when the current scope is Shared, so checking Current User again never
        /// flips the scope back. An HttpException from the manager is caught, and the scope stays
        /// as it was.
        /// </summary>
        void UserScope_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (m_manager.Personalization.Scope == PersonalizationScope.Shared)
                {
                    m_manager.Personalization.ToggleScope();
                }
            }
            catch (HttpException error)
            {
                error.Message.ToString();
            }
        }

        /// <summary>
        /// Mirror of UserScope_CheckedChanged: it toggles only from User scope into Shared.
        /// </summary>
        void SharedScope_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (this.m_manager.Personalization.Scope == PersonalizationScope.User)
                {
                    m_manager.Personalization.ToggleScope();
                }
            }
            catch (HttpException error)
            {
                error.Message.ToString();
            }
        }

        /// <summary>
        /// Uses the button's CommandName to look up its mode. If the lookup gives no mode,
        /// RefreshButton does nothing.
        /// </summary>
        void LinkButtonModes_Click(object sender, EventArgs e)
        {
            LinkButton ctl = (LinkButton)sender;
            RefreshButton(m_manager.SupportedDisplayModes[ctl.CommandName], ctl);
        }

        /// <summary>
        /// Sets the manager to the given mode, then adjusts the buttons in passes. It shows every
        /// other mode's button and separator and hides the clicked one. It applies the Catalog,
        /// Design/Edit or Browse rules, then hides the clicked button's separator. Last come the
        /// Catalog, reset and Design visibility rules. Buttons are found by the ID pattern, and
        /// missing ones are skipped.
        /// </summary>
        public void RefreshButton(WebPartDisplayMode mode, LinkButton button)
        {
            if (mode != null)
            {
                this.m_manager.DisplayMode = mode;
                LinkButton controlBtn = null;
                LiteralControl controlLit;
                string buttonIconURL = "";

                // make buttons visible
                foreach (WebPartDisplayMode controlMode in this.m_manager.SupportedDisplayModes)
                {
                    // Each mode other than the target has its button and separator made visible
                    // before the mode-specific rules narrow them down.
                    if (mode != controlMode)
                    {
                        controlBtn = (LinkButton)this.FindControl("tellaraModeBtn_" + controlMode.Name);
                        controlLit = (LiteralControl)this.FindControl("tellaraModeBtn_" + controlMode.Name + "_lit");

                        if (controlBtn != null) controlBtn.Visible = true;
                        if (controlLit != null) controlLit.Visible = true;

                    }
                }

                // hide current button
                button.Visible = false;

                // hide control buttons that are not supported in the current state
                if (mode == WebPartManager.CatalogDisplayMode)
                {
                    if (this.m_permPersonalizeEditOnly)
                    {
                        // show the edit button
                        button.Visible = true;

                        // hide edit/design button while in catalog mode
                        controlBtn = (LinkButton)this.FindControl("tellaraModeBtn_" + WebPartManager.EditDisplayMode.Name);

                        if (controlBtn != null)
                        {
                            // hide control
                            controlBtn.Visible = false;

                            // get browse/exit button icon
                            buttonIconURL = GetIconSrc(WebPartManager.BrowseDisplayMode.Name);

                            // set button icon
                            controlBtn.Text = m_LabelAddContentExit;
                            if (buttonIconURL != String.Empty)
                            {
                                buttonIconURL = "<img src=\"" + buttonIconURL + "\" border=\"0\" alt=\"" + controlBtn.Text + "\" />" + "&nbsp;" + controlBtn.Text;
                                controlBtn.Text = buttonIconURL;
                            }

                            controlLit = (LiteralControl)this.FindControl(controlBtn.ID + "_lit");

                            if (controlLit != null) controlLit.Visible = true;
                            controlBtn.Visible = true;

                        }
                    }
                    else
                    {
                        // hide edit/design button while in catalog mode
                        controlBtn = (LinkButton)this.FindControl("tellaraModeBtn_" + WebPartManager.DesignDisplayMode.Name);

                        if (controlBtn != null)
                        {
                            // get browse/exit button icon
                            buttonIconURL = GetIconSrc(WebPartManager.BrowseDisplayMode.Name);

                            // set button icon
                            controlBtn.Text = m_LabelAddContentExit;
                            if (buttonIconURL != String.Empty)
                            {
                                buttonIconURL = "<img src=\"" + buttonIconURL + "\" border=\"0\" alt=\"" + controlBtn.Text + "\" />" + "&nbsp;" + controlBtn.Text;
                                controlBtn.Text = buttonIconURL;
                            }

                            // show control
                            controlBtn.Visible = true;

                            controlLit = (LiteralControl)this.FindControl(controlBtn.ID + "_lit");

                            if (controlLit != null) controlLit.Visible = true;
                            controlBtn.Visible = true;
                        }
                    }
                    // hide browser button due to limitation in webParts API
                    controlBtn = (LinkButton)this.FindControl("tellaraModeBtn_" + WebPartManager.BrowseDisplayMode.Name);
                    if (controlBtn != null) controlBtn.Visible = false;
                }
                else if ((mode == WebPartManager.DesignDisplayMode) || (mode == WebPartManager.EditDisplayMode))
                {
                    // show browse button while in design/personalize mode
                    controlBtn = (LinkButton)this.FindControl("tellaraModeBtn_" + WebPartManager.BrowseDisplayMode.Name);

                    if (controlBtn != null)
                    {
                        controlBtn.Visible = true;
                    }
                }
                else if (mode == WebPartManager.BrowseDisplayMode)
                {
                    if (this.m_permPersonalizeEditOnly)
                    {
                        controlBtn = (LinkButton)this.FindControl("tellaraModeBtn_" + WebPartManager.EditDisplayMode.Name);

                        if (controlBtn != null)
                        {
                            // get edit button icon
                            buttonIconURL = GetIconSrc(WebPartManager.EditDisplayMode.Name);

                            // set button icon
                            controlBtn.Text = m_LabelEdit;
                            if (buttonIconURL != String.Empty)
                            {
                                buttonIconURL = "<img src=\"" + buttonIconURL + "\" border=\"0\" alt=\"" + controlBtn.Text + "\" />" + "&nbsp;" + controlBtn.Text;
                                controlBtn.Text = buttonIconURL;
                            }
                        }
                    }
                    else
                    {
                        // reset personalize button text while in browse mode
                        controlBtn = (LinkButton)this.FindControl("tellaraModeBtn_" + WebPartManager.DesignDisplayMode.Name);
                        if (controlBtn != null)
                        {
                            // get design button icon
                            buttonIconURL = GetIconSrc(WebPartManager.DesignDisplayMode.Name);

                            // set button icon
                            controlBtn.Text = m_LabelEdit;
                            if (buttonIconURL != String.Empty)
                            {
                                buttonIconURL = "<img src=\"" + buttonIconURL + "\" border=\"0\" alt=\"" + controlBtn.Text + "\" />" + "&nbsp;" + controlBtn.Text;
                                controlBtn.Text = buttonIconURL;
                            }
                        }
                    }
                }

                // The clicked button's separator is hidden. For Catalog this runs after the button
                // itself was re-shown, so the button can appear without its leading separator.
                controlLit = (LiteralControl)this.FindControl(button.ID + "_lit");

                if (controlLit != null) controlLit.Visible = false;

                // determine if catalog button should be visible
                controlBtn = (LinkButton)this.FindControl("tellaraModeBtn_" + WebPartManager.CatalogDisplayMode.Name);
                controlLit = (LiteralControl)this.FindControl("tellaraModeBtn_" + WebPartManager.CatalogDisplayMode.Name + "_lit");
                if (controlBtn != null)
                {
                    // Reads the display mode just assigned above. The Catalog button appears only
                    // in Design, Edit or Catalog mode.
                    if ((this.m_manager.DisplayMode == WebPartManager.DesignDisplayMode) || (this.m_manager.DisplayMode == WebPartManager.EditDisplayMode) || (this.m_manager.DisplayMode == WebPartManager.CatalogDisplayMode))
                    {
                        controlBtn.Visible = true;
                        if (controlLit != null) controlLit.Visible = true;
                    }
                    else
                    {
                        controlBtn.Visible = false;
                        if (controlLit != null) controlLit.Visible = false;
                    }
                }

                // determine if reset button should be visible
                controlBtn = (LinkButton)this.FindControl("tellaraModeBtn_reset");

                if (controlBtn != null)
                {
                    // Reset is offered in every mode except Browse.
                    if (mode != WebPartManager.BrowseDisplayMode)
                    {
                        controlBtn.Visible = true;
                    }
                    else
                    {
                        controlBtn.Visible = false;
                    }
                }

                // determine if design button should be visible
                controlBtn = (LinkButton)this.FindControl("tellaraModeBtn_Design");

                if (controlBtn != null)
                {
                    if (mode == WebPartManager.BrowseDisplayMode || mode == WebPartManager.DesignDisplayMode)
                    {
                        controlBtn.Visible = false;
                    }
                    else
                    {
                        controlBtn.Visible = true;
                    }
                }
            }
        }

        /// <summary>
        /// Compares names without regard to case against the standard mode names and returns the
        /// matching label. Any other name is returned unchanged, so a custom mode shows its own
        /// name.
        /// </summary>
        private string GetDisplayName(string modeName)
        {
            if (modeName.ToLower() == WebPartManager.BrowseDisplayMode.Name.ToLower()) return m_LabelExit;
            if (modeName.ToLower() == WebPartManager.CatalogDisplayMode.Name.ToLower()) return m_LabelAdd;
            if (modeName.ToLower() == WebPartManager.DesignDisplayMode.Name.ToLower()) return m_LabelMove;
            if (modeName.ToLower() == WebPartManager.EditDisplayMode.Name.ToLower()) return m_LabelEdit;
            return modeName;
        }

        /// <summary>
        /// Removes onsubmit only when it contains that exact validation call; any other onsubmit
        /// handler is left in place. It does nothing when no form is found.
        /// </summary>
        public void CheckFormExists()
        {
            // when editing/browsing or entering personalize mode it should cause the current form to submit.
            // If validation is enabled in code it will throw a script error because the control
            // validation script is not used/enabled here.
            if (FormControl != null && FormControl.Attributes["onsubmit"] != null && FormControl.Attributes["onsubmit"].ToString().IndexOf("return EkControlFmValidate(this);") >= 0)
            {
                FormControl.Attributes.Remove("onsubmit");
            }
        }

        #endregion

        #endregion
    }

    #endregion
}
