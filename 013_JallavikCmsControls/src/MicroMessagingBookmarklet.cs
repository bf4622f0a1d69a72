using System;
using System.ComponentModel;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Text;
using Jallavik.Cms.API;

namespace Jallavik.Cms.Controls
{
    [ToolboxData("<{0}:MicroMessagingBookmarklet runat=server></{0}:MicroMessagingBookmarklet>")]
    [DefaultProperty("DefaultObjectID")]
    public class MicroMessagingBookmarklet : EkWebControl, INamingContainer
    {
        #region Nested Types

        /// <summary>
        /// The built-in layout: a wrapper div that carries the control's client ID, containing the
        /// share link followed by two paragraphs of bookmarking instructions. Link address and
        /// instruction text are filled in during data binding.
        /// </summary>
        internal sealed class DefaultTemplate : ITemplate
        {
            private MicroMessagingBookmarklet _microMessagingBookmarklet;
            private CmsConnection _connection;
            private string _cssClass;
            private string _linkText;
            private string _siteName;

            public DefaultTemplate(MicroMessagingBookmarklet control, CmsConnection connection)
            {
                _microMessagingBookmarklet = control;
                _connection = connection;
            }

            void ITemplate.InstantiateIn(Control container)
            {
                
                // An empty CssClass falls back to the built-in classes, including the jQuery UI
                // clearfix helper.
                if (String.IsNullOrEmpty(_microMessagingBookmarklet.CssClass))
                {
                    _cssClass = "jallavik jallavikMicroMessagingBookmarklet ui-helper-clearfix";
                }
                else
                {
                    _cssClass = _microMessagingBookmarklet.CssClass;
                }

                if (String.IsNullOrEmpty(_microMessagingBookmarklet.LinkText))
                {
                    // The LinkText getter returns "Share This" when nothing is set, so this
                    // message lookup only happens when an empty string was assigned.
                    _linkText = _connection.GetMessage("micromessagingbookmarklet linktext");
                }
                else
                {
                    _linkText = _microMessagingBookmarklet.LinkText;
                }

                if (String.IsNullOrEmpty(_microMessagingBookmarklet.SiteName))
                {
                    _siteName = _connection.GetMessage("micromessagingbookmarklet sitename");
                }
                else
                {
                    _siteName = _microMessagingBookmarklet.SiteName;
                }

                // Output wrapper div
                Panel wrapper = new Panel();
                wrapper.Attributes.Add("id", _microMessagingBookmarklet.ClientID);
                wrapper.CssClass = _cssClass;

                // Create and assemble anchor link to open popup
                HyperLink anchorLink = new HyperLink();
                anchorLink.ToolTip = _linkText;
                anchorLink.CssClass = "shareThisLink bluehover";
                // Returning false stops the link from running on this page. Its only purpose is to
                // be dragged or saved as a bookmark.
                anchorLink.Attributes.Add("onclick", "return false;");
                anchorLink.DataBinding += new EventHandler(link_DataBind);

                // Output ui icon span if OutputLinkIcon == true
                if (_microMessagingBookmarklet.OutputLinkIcon)
                {
                    HtmlGenericControl linkIcon = new HtmlGenericControl("span");
                    linkIcon.Attributes.Add("class", "ui-icon ui-icon-shareThisIcon");
                    anchorLink.Controls.Add(linkIcon);
                }

                // Output span containing link text
                HtmlGenericControl linkSpan = new HtmlGenericControl("span");
                linkSpan.Attributes.Add("class", "linkText");
                linkSpan.InnerText = _linkText;
                anchorLink.Controls.Add(linkSpan);

                // Output div containing text instructions for adding link to bookmarks
                Panel instructionPanel = new Panel();
                instructionPanel.CssClass = "instructions";

                HtmlGenericControl instructions1 = new HtmlGenericControl("p");
                instructions1.Attributes.Add("class", "instructions1");
                instructions1.DataBinding += new EventHandler(part1_DataBind);
                HtmlGenericControl intstructions2 = (new HtmlGenericControl("p"));
                intstructions2.Attributes.Add("class", "instructions2");
                intstructions2.DataBinding += new EventHandler(part2_DataBind);
                
                instructionPanel.Controls.Add(instructions1);
                instructionPanel.Controls.Add(intstructions2);

                wrapper.Controls.Add(anchorLink);
                wrapper.Controls.Add(instructionPanel);
                container.Controls.Add(wrapper);
            }

            private void link_DataBind(object sender, EventArgs e)
            {
                HyperLink l = (HyperLink)sender;
                // The template is always built inside a MicroMessagingBookmarkletData, so the
                // naming container can be cast to it directly.
                MicroMessagingBookmarkletData ew = (MicroMessagingBookmarkletData)l.NamingContainer;

                // The link address is the whole javascript: bookmarklet source.
                l.NavigateUrl = ew.BookmarkletCode;
            }

            // first line of text instructions

            private void part1_DataBind(object sender, EventArgs e)
            {
                HtmlGenericControl l = (HtmlGenericControl)sender;
                MicroMessagingBookmarkletData ew = (MicroMessagingBookmarkletData)l.NamingContainer;

                l.InnerText = ew.InstructionsPart1;
            }

            // second line of instruction

            private void part2_DataBind(object sender, EventArgs e)
            {
                HtmlGenericControl l = (HtmlGenericControl)sender;
                MicroMessagingBookmarkletData ew = (MicroMessagingBookmarkletData)l.NamingContainer;

                l.InnerText = ew.InstructionsPart2;
            }
        }

        #endregion Nested Types

        #region Fields

        private string _appPath;
        private Jallavik.Cms.API.Common _commonApi;
        private CmsConnection _connection;
        private string _formUrl;
        private StringBuilder _href;
        private string _instructionsPart1;
        private string _instructionsPart2;
        private MicroMessagingBookmarkletData _microMessagingBookmarkletData;
        private string _protocol;
        private ITemplate _template;
        private bool _locked;
        private bool _lockChecked;

        #endregion Fields

        #region Properties

        /// <summary>
        /// Gets or Sets the URL for the popup window containing a form for generating a micro-message. 
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("Use this property to override the default path for the popup window containing a form that will generate the micro-message when the bookmarklet is used.")]

        public string FormUrl
        {
            get
            {
                object o = ViewState["MicroMessagingBookmarkletFormUrl"];

                if (o == null)
                {
                    return _formUrl;
                }
                else
                {
                    return (String)o;
                }
            }
            set
            {
                ViewState["MicroMessagingBookmarkletFormUrl"] = value;
            }
        }

        /// <summary>
        /// Gets or Sets a boolean indicating whether or not to include the control's stylesheet.  Default value is true.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(true)]
        [Description("Gets or Sets a boolean indicating whether or not to include the control's CSS file.  Default value is \"true\".")]

        public bool IncludeCss
        {
            get
            {
                object o = ViewState["MicroMessagingBookmarkletIncludeCss"];

                if (o == null)
                {
                    return true;
                }
                else
                {
                    return (bool)o;
                }
            }
            set
            {
                ViewState["MicroMessagingBookmarkletIncludeCss"] = value;
            }
        }

        /// <summary>
        /// Gets or Sets the inner text and title of the link containing the bookmarklet code when the Default Template is used.  Default value is "Share This".
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("Share This")]
        [Description("Gets or Sets the inner text and title attribute of the link containing the bookmarklet code for the Default Template.  Default value is \"Share This\".")]

        public string LinkText
        {
            get
            {
                object o = ViewState["MicroMessagingBookmarkletLinkText"];

                if (o == null)
                {
                    return "Share This";
                }
                else
                {
                    return (String)o;
                }
            }
            set
            {
                ViewState["MicroMessagingBookmarkletLinkText"] = value;
            }
        }

        /// <summary>
        /// Gets the MicroMessagingBookmarkletData data created for this control.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public MicroMessagingBookmarkletData MicroMessagingBookmarkletData
        {
            get
            {
                // Reading this property builds the child controls first; while the feature is
                // locked it stays null.
                this.EnsureChildControls();

                return _microMessagingBookmarkletData;
            }
        }

        /// <summary>
        /// Gets or Sets the template markup for the control.
        /// </summary>
        [Browsable(false)]
        [Description("Gets or Sets the template markup for the control.")]
        [DefaultValue((String)null)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [TemplateContainer(typeof(MicroMessagingBookmarkletData))]
        public virtual ITemplate MicroMessagingBookmarkletTemplate
        {
            get
            {
                return _template;
            }
            set
            {
                _template = value;
            }
        }

        /// <summary>
        /// Gets or Sets the boolean indicating whether or not to ouput the markup span used to display an icon for the bookmarklet link in the Default Template.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(true)]
        [Description("Gets or Sets the boolean indicating whether or not to ouput the markup span used to display an icon for the bookmarklet link in the Default Template.")]

        public bool OutputLinkIcon
        {
            get
            {
                object o = ViewState["MicroMessagingBookmarkletOutputLinkIcon"];

                if (o == null)
                {
                    return true;
                }
                else
                {
                    return (bool)o;
                }
            }
            set
            {
                ViewState["MicroMessagingBookmarkletOutputLinkIcon"] = value;
            }
        }

        /// <summary>
        /// Gets or Sets the height (in pixels) of the popup window that is shown when the user clicks on the bookmarklet.  Default height is 440px.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(440)]
        [Description("Gets or Sets the height of the popup window that is shown when the user clicks on the bookmarklet.  Default height is 440px.")]

        public int PopUpHeight
        {
            get
            {
                object o = ViewState["MicroMessagingBookmarkletPopUpHeight"];

                if (o == null)
                {
                    return 440;
                }
                else
                {
                    return (int)o;
                }
            }
            set
            {
                ViewState["MicroMessagingBookmarkletPopUpHeight"] = value;
            }
        }

        /// <summary>
        /// Gets or Sets the width (in pixels) of the popup window that is shown when the user clicks on the bookmarklet.  Default width is 620px.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(620)]
        [Description("Gets or Sets the width of the popup window that is shown when the user clicks on the bookmarklet.  Default width is 620px.")]

        public int PopUpWidth
        {
            get
            {
                object o = ViewState["MicroMessagingBookmarkletPopUpWidth"];

                if (o == null)
                {
                    return 620;
                }
                else
                {
                    return (int)o;
                }
            }
            set
            {
                ViewState["MicroMessagingBookmarkletPopUpWidth"] = value;
            }
        }

        /// <summary>
        /// Gets or Sets the site name displayed in the instructions for adding the bookmarklet to the user's bookmarks. Default value is "this site".
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("this site")]
        [Description("Gets or Sets the site name displayed in the instructions for adding the bookmarklet to the user's bookmarks. Default value is \"this site\".")]

        public string SiteName
        {
            get
            {
                object o = ViewState["MicroMessagingBookmarkletSiteName"];

                if (o == null)
                {
                    return "this site";
                }
                else
                {
                    return (String)o;
                }
            }
            set
            {
                ViewState["MicroMessagingBookmarkletSiteName"] = value;
            }
        }

        #endregion Properties

        #region Constructor

        public MicroMessagingBookmarklet() : base ()
        {
            // At design time there is no HTTP context, so the constructor returns before anything
            // touches HttpContext.Current; the fields stay null.
            if (DesignTime)
            {
                return;
            }

            _commonApi = new Jallavik.Cms.API.Common();
            _href = new StringBuilder();

            _appPath = _commonApi.AppPath;
            _template = null;
            _microMessagingBookmarkletData = null;

            _connection = new CmsConnection();
            
            _protocol = "http";
            if (IsSecureURL(HttpContext.Current))
            {
                _protocol = "https";
            }
            _formUrl = _protocol + "://" + HttpContext.Current.Request.ServerVariables["SERVER_NAME"].ToLower() + _appPath + "share.aspx";

            // The setter only runs when nothing was supplied yet, so a value from markup or view
            // state is not overwritten by the computed default.
            if (String.IsNullOrEmpty(FormUrl))
            {
                FormUrl = _formUrl;
            }


            // The control writes no tag of its own around its children. The template supplies the
            // outer div and its ID.
            SuppressWrapperTags = true;
        }

        #endregion Constructor

        #region Methods

        private bool RegisterResources()
        {
            Framework.UI.Packages.jQuery.jQueryUI.ThemeRoller.RegisterCss(this);

            if (IncludeCss)
            {
                // The stylesheet path is relative to the application path. The theme CSS is
                // registered even when IncludeCss is false.
                Framework.UI.CssResolver.Create(_appPath + "csslib/jallavik.micromessaging.bookmarklet.css").Register(this);
            }

            return true;
        }

        private bool IsSecureURL(HttpContext currentContext)
        {
            // A connection counts as secure when the request itself is secure or when the HTTPS
            // server variable equals "on", compared without regard to case.
            if (currentContext.Request.IsSecureConnection || ((currentContext.Request.ServerVariables["HTTPS"] != null) && (currentContext.Request.ServerVariables["HTTPS"].ToLower() == "on")))
            {
                //'forms authentication doesn't check the HTTPS var for rewritten URLs -- this is how it checks
                return true;
            }
            else
            {
                // As a last resort, a Host header ending in 443 is treated as HTTPS. This is a
                // plain suffix test on the text, so it can also match any port number that ends in
                // those digits.
                if (!(String.IsNullOrEmpty(currentContext.Request.ServerVariables["HTTP_HOST"].ToString())))
                {
                    if (currentContext.Request.ServerVariables["HTTP_HOST"].ToString().EndsWith("443"))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        protected bool CheckLocked()
        {
            if (!_lockChecked)
            {
                // The licence lookup runs at most once for each control instance. Both
                // CreateChildControls and RenderContents call this method, and the cached result
                // keeps them in agreement.
                _locked = !Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.Micromessaging, RunTime);

                _lockChecked = true;
            }

            if (_locked)
            {
                // When the feature is locked, the error message replaces Text, so no bookmarklet
                // markup is built.
                _Error = Text = Connection.GetMessage("feature locked error");
            }

            return _locked;
        }

        #endregion Methods

        #region Inherited Implementation

        /// <summary>
        /// Overrides EkWebPart collection to ensure child controls are created
        /// </summary>
        public override ControlCollection Controls
        {
            get
            {
                // Reading Controls always builds the children first, so outside code never sees an
                // empty collection.
                this.EnsureChildControls();

                return base.Controls;
            }
        }

        #endregion Inherited Implementation

        #region Virtual Methods

        protected override void CreateChildControls()
        {
            if (DesignTime)
            {
                Text = DesignTimeParse("MicroMessagingBookmarklet [ ControlID=" + this.ID + " ]");
                return;
            }

            // reset control collection to recreate children
            this.Controls.Clear();

            if (CheckLocked())
            {
                return;
            }

            // _href is reused between calls, so it must be emptied before the script is rebuilt.
            _href.Clear();
            _href.Append("javascript:");

            // if the jallavik JS namespace has not been defined, define it
            _href.Append("if('undefined' === typeof Jallavik)");
            _href.Append("{");
            _href.Append("Jallavik = {};");
            _href.Append("}");

            // if the jallavik MicroMessagingBookmarklet JS namespace has not been defined, define it
            _href.Append("if('undefined'===typeof Jallavik.MicroMessagingBookmarklet)");
            _href.Append("{");

            // _href is the URL that is run when the icon is clicked
            _href.Append("Jallavik.MicroMessagingBookmarklet=function()");
            _href.Append("{");
            _href.Append("var d=document,");
            _href.Append("l=d.location,");
            _href.Append("ds=Jallavik.MicroMessagingBookmarklet.GetDescription(d),");
            _href.Append("e=encodeURIComponent,");
            // FormUrl is placed inside a single-quoted JavaScript string without escaping, so a
            // value holding a quote, backslash or line break ends the literal early and breaks the
            // whole bookmarklet script.
            _href.Append("u='" + FormUrl + "',");
            // Each value is passed through encodeURIComponent so that an ampersand, question mark
            // or hash in the page address, title or description stays inside its own query
            // parameter. For example, a title of "A&B" is sent as t=A%26B.
            _href.Append("q='?url='+e(l.href)+'&t='+e(d.title)+'&ds='+e(ds),");
            _href.Append("o=function()");
            _href.Append("{");
            // The window name 'shareThis' is fixed, so a second click reuses the open popup rather
            // than opening another. The width and height are written as plain integers from
            // PopUpWidth and PopUpHeight, 620 by 440 unless changed.
            _href.Append("Jallavik.MicroMessagingBookmarklet.shareWindow=window.open(u+q,'shareThis','toolbar=0,status=0,resizable=1,width=" + PopUpWidth + ",height=" + PopUpHeight + "');");
            // window.open can return null when a popup blocker acts, so focus is only called when
            // both window.focus and the returned window exist.
            _href.Append("if(window.focus&&Jallavik.MicroMessagingBookmarklet.shareWindow) {Jallavik.MicroMessagingBookmarklet.shareWindow.focus();}");
            _href.Append("};");
            // On Firefox the popup is opened on a one-millisecond timer instead of straight away;
            // other browsers call it directly. Keep both branches calling the same function o so
            // the window options stay the same everywhere.
            _href.Append("if(/Firefox/.test(navigator.userAgent))");
            _href.Append("{");
            _href.Append("setTimeout(o,1);");
            _href.Append("}");
            _href.Append("else");
            _href.Append("{");
            _href.Append("o();");
            _href.Append("}");
            _href.Append("};");

            // get page description, if any
            _href.Append("Jallavik.MicroMessagingBookmarklet.GetDescription=function(doc)");
            _href.Append("{");
                _href.Append("var ds='';");
                _href.Append("var m=doc.getElementsByTagName('meta');");
                _href.Append("for(var x=0;x<m.length;x++)");
                _href.Append("{");
                    // When a page has more than one description meta tag, the last one with
                    // non-empty content wins, because the loop keeps going after a match. If none
                    // is found the result is an empty string, so ds is never undefined.
                    _href.Append("if(m[x].name.toLowerCase()=='description')");
                    _href.Append("{");
                        _href.Append("if(m[x].content)");
                        _href.Append("{");
                            _href.Append("ds = m[x].content;");
                        _href.Append("}");
                    _href.Append("}");
                _href.Append("}");
                _href.Append("return ds;");
            _href.Append("}");
            _href.Append("};");

            // void(0) closes the javascript: URL so the browser does not replace the current page
            // with the script's return value.
            _href.Append("Jallavik.MicroMessagingBookmarklet();");
            _href.Append("void(0);");

            // output text instructions for bookmarking the page

            HttpBrowserCapabilities b = HttpContext.Current.Request.Browser;
            string userAgent = b.Browser;

            // possible values - "AppleMAC-Safari", "Safari3Plus", "IE", "InternetExplorer", Mozilla", "Safari" (which is short for Mac Safari, argh)
            switch (userAgent)
            {
                case "IE":
                    {
                        // Both IE8 and IE9 in compatibility mode report an older major version.
                        // The Trident token in the raw user agent string is what sorts them into
                        // the newer instruction set.
                        string actualUserAgent = HttpContext.Current.Request.ServerVariables["HTTP_USER_AGENT"];

                        // calling an IE8 or IE9 in compatibility mode just IE. Watch for Trident token to get accurate version.
                        if (b.MajorVersion >= 8 || actualUserAgent.Contains("Trident/"))
                        {
                            // The instruction message is used as a format string with SiteName as
                            // its {0} argument. Any other literal braces in the message text would
                            // have to be doubled.
                            _instructionsPart1 = String.Format(_connection.GetMessage("micromessagingbookmarklet instructions1 gtie8"), SiteName);
                            _instructionsPart2 = _connection.GetMessage("micromessagingbookmarklet instructions2 gtie8");
                        }
                        else
                        {
                            _instructionsPart1 = String.Format(_connection.GetMessage("micromessagingbookmarklet instructions1 ltie8"), SiteName);
                            _instructionsPart2 = _connection.GetMessage("micromessagingbookmarklet instructions2 ltie8");
                        }
                        break;
                    }
                case "AppleMAC-Safari":
                    {
                        // Chrome is reported with the same browser name as Safari, so the user
                        // agent string is checked for "chrome" to choose its own instructions.
                        if (HttpContext.Current.Request.UserAgent.ToLower().Contains("chrome"))
                        {
                            // bizarro, Chrome says it's safari, which of course it is (sort of)
                            _instructionsPart1 = String.Format(_connection.GetMessage("micromessagingbookmarklet instructions1 chrome"), SiteName);
                            _instructionsPart2 = _connection.GetMessage("micromessagingbookmarklet instructions2 chrome");
                        }
                        else
                        {
                            // a plain-old safari
                            _instructionsPart1 = String.Format(_connection.GetMessage("micromessagingbookmarklet instructions1 safari"), SiteName);
                            _instructionsPart2 = _connection.GetMessage("micromessagingbookmarklet instructions2 safari");
                        }
                        break;
                    }
                case "Opera":
                    {
                        // grab the first version of the message
                        _instructionsPart1 = String.Format(_connection.GetMessage("micromessagingbookmarklet instructions1 opera"), SiteName);
                        _instructionsPart2 = _connection.GetMessage("micromessagingbookmarklet instructions2 opera");
                        break;
                    }
                // Any browser that no case recognises gets the Firefox instructions.
                case "Firefox":
                default:
                    {
                        // firefox and everyone else
                        // grab the first version of the message
                        _instructionsPart1 = String.Format(_connection.GetMessage("micromessagingbookmarklet instructions1 ff"), SiteName);
                        _instructionsPart2 = _connection.GetMessage("micromessagingbookmarklet instructions2 ff");
                        break;
                    }
            }

            // The data object holds the finished script and both instruction lines. Template
            // bindings read these values from it through NamingContainer.
            _microMessagingBookmarkletData = new MicroMessagingBookmarkletData(_href.ToString(), _instructionsPart1, _instructionsPart2);

            ITemplate template = MicroMessagingBookmarkletTemplate;
            // When no template is given in markup, the built-in layout is used.
            if (template == null)
            {
                template = new DefaultTemplate(this, _connection);
            }
            // The template is built inside the data container, so controls in custom templates can
            // bind against its properties.
            template.InstantiateIn(_microMessagingBookmarkletData);
            this.Controls.Add(_microMessagingBookmarkletData);
        }

        public override void DataBind()
        {
            // Child controls are rebuilt before binding, so the binding handlers always find a
            // fresh data container. Marking them as created stops EnsureChildControls from
            // building them again.
            CreateChildControls();
            this.ChildControlsCreated = true;
            base.DataBind();
        }

        #endregion Virtual Methods

        #region Event Handling

        /// <summary>
        /// Initializes the edit control, registering any necessary resources before the control is rendered.
        /// </summary>
        /// <param name="e">
        /// An EventArgs that contains event data.
        /// </param>
        protected override void OnLoad(EventArgs e)
        {
            // Styles are registered and binding happens during Load, so the link address and
            // instruction text are filled in before rendering.
            RegisterResources();
            DataBind();
            base.OnLoad(e);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            // CheckLocked is called again here so that Text carries the locked message when
            // rendering. The value is cached, so no second licence lookup happens.
            CheckLocked();

            if (DesignTime)
            {
                writer.Write(Text);
            }
            base.RenderContents(writer);
        }

        #endregion

        #region Hidden Properties

        /// <summary>
        /// Sets or retrieves the access key that allows you to quickly navigate to the 
        /// button.
        /// </summary>
        #region Style Properties
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string AccessKey { get { return base.AccessKey; } set { base.AccessKey = value; } }

        /// <summary>
        /// Gets or sets the background color of the element.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override Color BackColor { get { return base.BackColor; } set { base.BackColor = value; } }

        /// <summary>
        /// Gets or sets the URL of an image to display as the background for the element.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string BackImageUrl { get { return base.BackImageUrl; } set { base.BackImageUrl = value; } }

        /// <summary>
        /// Gets or sets the border color of a Web server control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override Color BorderColor { get { return base.BorderColor; } set { base.BorderColor = value; } }

        /// <summary>
        /// Gets or sets the border style for a Web server control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override System.Web.UI.WebControls.BorderStyle BorderStyle { get { return base.BorderStyle; } set { base.BorderStyle = value; } }

        /// <summary>
        /// Gets or sets the border width of a Web server control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override System.Web.UI.WebControls.Unit BorderWidth { get { return base.BorderWidth; } set { base.BorderWidth = value; } }

        /// <summary>
        /// Gets the font properties of a Web server control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override System.Web.UI.WebControls.FontInfo Font { get { return base.Font; } }

        /// <summary>
        /// Gets or sets the foreground color (typically the color of the text) of the 
        /// Web server control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override Color ForeColor { get { return base.ForeColor; } set { base.ForeColor = value; } }

        /// <summary>
        /// Gets or sets the caption for the group of controls.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string GroupingText { get { return base.GroupingText; } set { base.GroupingText = value; } }

        /// <summary>
        /// Gets or sets the ID of the button control to use as the default button for a 
        /// Panel control or a page..
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string DefaultButton { get { return base.DefaultButton; } set { base.DefaultButton = value; } }

        /// <summary>
        /// Gets or sets a value indicating whether a server control is enabled.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override bool Enabled { get { return base.Enabled; } set { base.Enabled = value; } }

        /// <summary>
        /// Applies the properties of a Skin object to a WebControl.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override bool EnableTheming { get { return base.EnableTheming; } set { base.EnableTheming = value; } }

        /// <summary>
        /// Sets or gets the skin ID.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string SkinID { get { return base.SkinID; } set { base.SkinID = value; } }

        /// <summary>
        /// Gets or sets informative text that can be used as an advisory for the user.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string ToolTip { get { return base.ToolTip; } set { base.ToolTip = value; } }

        /// <summary>
        /// A property used for designing a abstract class. Should not be used. Gets or sets 
        /// a value indicating whether to suppress writing of start and end tag.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override bool SuppressWrapperTags { get { return base.SuppressWrapperTags; } set { base.SuppressWrapperTags = value; } }

        /// <summary>
        /// Gets or sets a value that determines the tag of the generated input tag. Default 
        /// value is "span" (when the server does not find a device-filtered value).
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string WrapTag { get { return base.WrapTag; } set { base.WrapTag = value; } }

        #endregion Style Properties
        #region Hidden Behaviors

        /// <summary>
        /// Sets direction of text in Web server control and its descendants.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override ContentDirection Direction { get { return base.Direction; } set { base.Direction = value; } }

        /// <summary>
        /// Gets or sets the height of the server control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override Unit Height { get { return base.Height; } set { base.Height = value; } }

        /// <summary>
        /// Gets or sets the horizontal alignment in a control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override System.Web.UI.WebControls.HorizontalAlign HorizontalAlign { get { return base.HorizontalAlign; } set { base.HorizontalAlign = value; } }

        /// <summary>
        /// Gets or sets the status of vertical and horizontal scroll bars in a Panel control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override System.Web.UI.WebControls.ScrollBars ScrollBars { get { return base.ScrollBars; } set { base.ScrollBars = value; } }

        /// <summary>
        /// Gets or sets the width of the server control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override Unit Width { get { return base.Width; } set { base.Width = value; } }

        /// <summary>
        /// Encloses the specified html in the control's HTML tag, and where applicable 
        /// adds any WebPart or EditZones which might also be required.
        /// </summary>

        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string Wrap(string Html) { return base.Wrap(Html); }
        #endregion Hidden Behaviors

        /// <summary>
        /// Settable catalog icon image.
        /// </summary>
        #region Hidden WebPart Properties
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override String CatalogIconImageUrl { get { return base.CatalogIconImageUrl; } set { base.CatalogIconImageUrl = value; } }

        /// <summary>
        /// Chrome state is the same for editable and normal parts
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override System.Web.UI.WebControls.WebParts.PartChromeState ChromeState { get { return base.ChromeState; } set { base.ChromeState = value; } }

        /// <summary>
        /// Chrome type is set to be the same for both minmal and editable Web Parts.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override System.Web.UI.WebControls.WebParts.PartChromeType ChromeType { get { return base.ChromeType; } set { base.ChromeType = value; } }

        /// <summary>
        /// Gets the description for the control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override String Description { get { return base.Description; } set { base.Description = value; } }

        /// <summary>
        /// Sets whether Control is hidden.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override Boolean Hidden { get { return base.Hidden; } set { base.Hidden = value; } }

        /// <summary>
        /// Download error message.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override String ImportErrorMessage { get { return base.ImportErrorMessage; } set { base.ImportErrorMessage = value; } }

        /// <summary>
        /// Gets the title of the control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string Title { get { return base.Title; } set { base.Title = value; } }

        /// <summary>
        /// Gets the title icon for the control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string TitleIconImageUrl { get { return base.TitleIconImageUrl; } set { base.TitleIconImageUrl = value; } }

        /// <summary>
        /// Determines whether the part can be closed.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override bool AllowClose { get { return base.AllowClose; } set { base.AllowClose = value; } }

        /// <summary>
        /// Determines whether the part can be connected with other Web Parts using connection 
        /// interfaces.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override bool AllowConnect { get { return base.AllowConnect; } set { base.AllowConnect = value; } }

        /// <summary>
        /// Determines whether or not whether the part can be edited.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override bool AllowEdit { get { return base.AllowEdit; } set { base.AllowEdit = value; } }

        /// <summary>
        /// Determines whether the part can be hidden.
        /// </summary>

        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override bool AllowHide { get { return base.AllowHide; } set { base.AllowHide = value; } }

        /// <summary>
        /// Determines if the part can be minimized.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override bool AllowMinimize { get { return base.AllowMinimize; } set { base.AllowMinimize = value; } }

        /// <summary>
        /// Determines if the part can be zoned.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override bool AllowZoneChange { get { return base.AllowZoneChange; } set { base.AllowZoneChange = value; } }

        /// <summary>
        /// Settable AuthorizationFilter.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override string AuthorizationFilter { get { return base.AuthorizationFilter; } set { base.AuthorizationFilter = value; } }

        /// <summary>
        /// Safly allow the user to import or export a control.
        /// </summary>
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override System.Web.UI.WebControls.WebParts.WebPartExportMode ExportMode { get { return base.ExportMode; } set { base.ExportMode = value; } }

        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override System.Web.UI.WebControls.WebParts.WebPartHelpMode HelpMode { get { return base.HelpMode; } set { base.HelpMode = value; } }
        
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override String HelpUrl { get { return base.HelpUrl; } set { base.HelpUrl = value; } }

        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override String TitleUrl { get { return base.TitleUrl; } set { base.TitleUrl = value; } }

        /// <summary>
        /// Specifies the position of the TAB key in the tabbing order of the intrinsic type.
        /// </summary>

        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override short TabIndex { get { return base.TabIndex; } set { base.TabIndex = value; } }
        #endregion Hidden WebPart Properties

        #endregion Hidden Properties
    }
}
