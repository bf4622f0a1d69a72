/*
 * Renders a Facebook sign-in block and logs in a CMS user from a key posted back by the page.
 * During init it adds the Facebook SDK loader and its root div to the form once per request, and
 * registers the control's scripts and styles. On load it reads the posted key, then rebuilds and
 * data-binds its children. The children are a FacebookLoginData container filled from the login or
 * logout template according to the current sign-in state, followed by a hidden field and a hidden
 * link button. A client callback looks up a CMS user id for its argument, and a postback from the
 * hidden button logs that key's user in and redirects back to the same URL.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Configuration;
using Jallavik.Cms;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// This control allows users to log in to the site with their facebook credentials.
    /// </summary>
    [
        DefaultProperty("DefaultObjectID"),
        ToolboxData("<{0}:FacebookLogin runat=server></{0}:FacebookLogin>"),
    ]
    public class FacebookLogin : EkWebControl, INamingContainer, ICallbackEventHandler
    {
        /// <summary>
        /// Connection used for application paths in RegisterResources and handed to the default
        /// templates; it is created only outside design time, so it stays null in the designer.
        /// </summary>
        private CmsConnection _cmsConnection;
        #region Constants
        private const string FacebookReceiverPage = "xd_receiver.htm";
        private const string FacebookReceiverPageSsl = "xd_receiver_ssl.htm";
        private const string FacebookConnectScript = "http://static.ak.connect.facebook.com/js/api_lib/v0.4/FeatureLoader.js.php";
        private const string FacebookConnectScriptSsl = "https://ssl.connect.facebook.com/js/api_lib/v0.4/FeatureLoader.js.php";
        /// <summary>
        /// Format string for string.Format with the app id as {0}, which it uses twice; the doubled
        /// braces come out as single literal braces in the emitted JavaScript. The script sets
        /// fbAsyncInit, which calls FB.init and then the client FacebookLogin init if that object
        /// exists. It also appends the SDK script tag inside the element with id fb-root, so that
        /// element must exist before this script runs.
        /// </summary>
        private const string FacebookGraphScript = @"  
                                                      window.fbAsyncInit = function() {{
                                                        FB.init({{appId: '{0}', status: true, cookie: true, xfbml: true}});
                                                        if ('undefined' != typeof Jallavik.FacebookLogin)  Jallavik.FacebookLogin.init('{0}');
                                                      }};
                                                      (function() {{
                                                        var e = document.createElement('script'); e.async = true;
                                                        e.src = document.location.protocol +
                                                          '//connect.facebook.net/en_US/all.js';
                                                        document.getElementById('fb-root').appendChild(e);
                                                      }}());
                                                ";

        #endregion
        #region Private Members

        private bool IsHttps
        {
            get
            {
                // False when there is no current HTTP context, such as outside a request; the
                // scheme is lowercased so that any casing of https counts.
                return (null != HttpContext.Current) && ("https" == HttpContext.Current.Request.Url.Scheme.ToLower());
            }
        }

        private string FacebookApiKey
        {
            get
            {
                // Read from appSettings on every access, so it is null when the key is missing;
                // RegisterJsBlocks logs that case but carries on.
                return ConfigurationManager.AppSettings["ek_FacebookApiKey"];
            }
        }

        private string FacebookSecretKey
        {
            get
            {
                return ConfigurationManager.AppSettings["ek_FacebookSecret"];
            }
        }

        #endregion
        #region Public Properties

        /// <summary>
        /// Gets or Sets a boolean indicating whether to automatically log the user in or not.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("If true, facebook users who are CMS users will be automatically logged in.")
        ]

        public bool AutoLogin
        {
            get
            {
                // A value stored in view state wins; otherwise the field default, which the
                // constructor sets to false.
                object autoLogin = ViewState["FacebookLogin_AutoLogin"];
                return (null == autoLogin) ? _autologin : (bool)autoLogin;
            }
            set
            {
                ViewState["FacebookLogin_AutoLogin"] = value;
            }
        }

        /// <summary>
        /// Gets or Sets the directory path of the new user signup template.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("Use this property to define the template for the signup page for new users.")
        ]
        public string SignupTemplate
        {
            get
            {
                // Falls back to _signupTemplate, which the constructor never assigns, so the
                // default is null; RegisterJsBlocks then writes it as an empty JavaScript string
                // ''.
                object signupTemplate = ViewState["FacebookLogin_SignupTemplate"];
                return (null == signupTemplate) ? _signupTemplate : (string)signupTemplate;
            }
            set
            {
                ViewState["FacebookLogin_SignupTemplate"] = value;
            }
        }

        /// <summary>
        /// Gets or Sets the text that will be the instruction header on the policy page.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("Use this property to set the instructions header text for the facebook login control.")
        ]
        public string InstructionHeader
        {
            get
            {
                // Without a view state value, this falls back to the localized default that the
                // constructor loads through GetMessage; InstructionDetail and FacebookButtonText
                // follow the same pattern.
                object instructionHeader = ViewState["FacebookLogin_InstructionHeader"];
                return (null == instructionHeader) ? _instructionHeader : (string)instructionHeader;
            }
            set
            {
                ViewState["FacebookLogin_InstructionHeader"] = value;
            }
        }

        /// <summary>
        /// Gets or Sets the text that will be the instruction detail on the policy page.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("Use this property to set the instruction detail text for the facebook login control.")
        ]
        public string InstructionDetail
        {
            get
            {
                object instructionDetail = ViewState["FacebookLogin_InstructionDetail"];
                return (null == instructionDetail) ? _instructionDetail : (string)instructionDetail;
            }
            set
            {
                ViewState["FacebookLogin_InstructionDetail"] = value;
            }
        }

        /// <summary>
        /// Gets or Sets the text that will be the text of the facebook button.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("Use this property to set the text of the Facebook button.")
        ]
        public string FacebookButtonText
        {
            get
            {
                object facebookButtonText = ViewState["FacebookLogin_FacebookButtonText"];
                return (null == facebookButtonText) ? _facebookButtonText : (string)facebookButtonText;
            }
            set
            {
                ViewState["FacebookLogin_FacebookButtonText"] = value;
            }
        }
        /// <summary>
        /// If true, jallavik.allcommunity.css will be included with the control.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(true),
        Description("Gets or Sets a boolean indicating whether or not to include the control's CSS file.  Default value is \"true\".")
        ]
        public bool IncludeCss
        {
            get
            {
                object test = ViewState["FacebookLoginIncludeCss"];
                // Defaults to true when never set, matching its DefaultValue attribute.
                // RegisterResources reads it during OnInit, so a value set after init has no
                // effect on the current request.
                return (null == test) ? true : (bool)test;
            }
            set
            {
                ViewState["FacebookLoginIncludeCss"] = value;
            }
        }

        [
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)
        ]
        public FacebookLoginData FacebookLoginData
        {
            get
            {
                // Building the child controls first ensures that _fbLoginData exists. In the
                // designer, CreateChildControls returns early, so this still returns null there.
                EnsureChildControls();
                return _fbLoginData;
            }
        }

        [
        Description("Gets or Sets the template markup for the control."),
        TemplateContainer(typeof(FacebookLoginData)),
        PersistenceMode(PersistenceMode.InnerProperty),
        DefaultValue((string)null),
        Browsable(false)
        ]
        public virtual ITemplate LoginTemplate
        {
            get
            {
                // Filled from inner markup of the tag; when it is null, GetCurrentTemplate
                // substitutes DefaultFacebookLoginTemplate for signed-out users.
                return _loginTemplate;
            }
            set
            {
                _loginTemplate = value;
            }
        }

        [
        Description("Gets or Sets the template markup for the control."),
        TemplateContainer(typeof(FacebookLoginData)),
        PersistenceMode(PersistenceMode.InnerProperty),
        DefaultValue((string)null),
        Browsable(false)
        ]
        public virtual ITemplate LogoutTemplate
        {
            get
            {
                // Consulted only when GetCurrentTemplate finds the user signed in; when it is
                // null, DefaultFacebookLogoutTemplate is used instead.
                return _logoutTemplate;
            }
            set
            {
                _logoutTemplate = value;
            }
        }

        #endregion
        #region Private Members

        private FacebookLoginData _fbLoginData;

        private ITemplate _loginTemplate;
        private ITemplate _logoutTemplate;

        private string _signupTemplate;
        private string _instructionHeader;
        private string _instructionDetail;
        private string _facebookButtonText;
        /// <summary>
        /// Value posted in the hidden field, read in OnLoad on postback and consumed by
        /// loginBtn_Click.
        /// </summary>
        private string _fbUserKey;
        /// <summary>
        /// Result of the last RaiseCallbackEvent call, handed back by GetCallbackResult.
        /// </summary>
        private string _callbackValue;
        private bool _autologin;

        #endregion
        #region Constructor

        /// <summary>
        /// A base constructor with a tag of <jallavik:FacebookLogin runat="server"></jallavik:FacebookLogin>
        /// </summary>
        public FacebookLogin()
            : base()
        {
            // In the designer the constructor stops here, leaving the connection and the text
            // defaults null; GetMessage is called only at run time.
            if (DesignTime)
            {
                return;
            }

            _loginTemplate = null;
            _fbLoginData = null;
            _cmsConnection = new CmsConnection();
            _autologin = false;

            SuppressWrapperTags = true;

            _instructionDetail = GetMessage("facebooklogin instructionDetail");
            _instructionHeader = GetMessage("facebooklogin instructionHeader");
            _facebookButtonText = GetMessage("facebooklogin buttonText");
        }

        #endregion

        #region Template Implementations

        /// <summary>
        /// Built-in markup for signed-out users: an outer div holding an instructions div (an h4
        /// and a p) and a div for the button. All of them are filled during data binding from the
        /// FacebookLoginData naming container.
        /// </summary>
        internal sealed class DefaultFacebookLoginTemplate : ITemplate
        {
            private FacebookLogin _FacebookLogin;
            private CmsConnection _connection;
            private string _cssClass;

            public DefaultFacebookLoginTemplate(FacebookLogin control, CmsConnection connection)
            {
                _FacebookLogin = control;
                _connection = connection;
            }

            void ITemplate.InstantiateIn(Control container)
            {
                // An empty CssClass on the control selects the built-in class list; any non-empty
                // value replaces that list entirely rather than being appended to it.
                if (String.IsNullOrEmpty(_FacebookLogin.CssClass))
                {
                    _cssClass = "jallavik jallavikFacebookLogin ui-helper-clearfix";
                }
                else
                {
                    _cssClass = _FacebookLogin.CssClass;
                }
                Panel outer = new Panel();
                // Gives the rendered outer div the control's ClientID as its id.
                outer.Attributes.Add ("id", _FacebookLogin.ClientID);
                outer.CssClass = _cssClass;

                Panel infoWrapper = new Panel ();
                infoWrapper.CssClass = "instructions";
                HtmlGenericControl infoheader = new HtmlGenericControl("h4");
                // The text is set in the DataBinding handler, not here, so it appears only after
                // DataBind runs; FacebookLogin.OnLoad calls DataBind on every request.
                infoheader.DataBinding += new EventHandler(header_DataBind);
                HtmlGenericControl infoDetail = new HtmlGenericControl("p");
                infoDetail.DataBinding += new EventHandler(details_DataBind);
                infoWrapper.Controls.Add (infoheader);
                infoWrapper.Controls.Add(infoDetail);
                outer.Controls.Add (infoWrapper);

                Panel fbButtonWrapper = new Panel ();
                fbButtonWrapper.CssClass = "fbButton";
                fbButtonWrapper.DataBinding += new EventHandler(fbButtonWrapper_DataBinding);
                outer.Controls.Add (fbButtonWrapper);

                container.Controls.Add(outer);
            }

            private void fbButtonWrapper_DataBinding(object sender, EventArgs e)
            {
                Panel fbButtonWrapper = (Panel)sender;
                // The cast holds because Panels are not naming containers and InstantiateIn
                // receives the FacebookLoginData container, which is therefore the nearest naming
                // container of every control built here.
                FacebookLoginData container = (FacebookLoginData)fbButtonWrapper.NamingContainer;
                LiteralControl button = new LiteralControl ();
                // LiteralControl writes the button markup unencoded, so the HTML built in
                // CreateChildControls renders as a link; the header and detail handlers below use
                // InnerText, which HTML-encodes their text.
                button.Text = container.FacebookButton;
                fbButtonWrapper.Controls.Add(button);
            }

            private void header_DataBind(object sender, EventArgs e)
            {
                HtmlGenericControl l = (HtmlGenericControl)sender;
                FacebookLoginData container = (FacebookLoginData)l.NamingContainer;
                l.InnerText = container.InstructionHeader;
            }

            private void details_DataBind(object sender, EventArgs e)
            {
                HtmlGenericControl l = (HtmlGenericControl)sender;
                FacebookLoginData container = (FacebookLoginData)l.NamingContainer;
                l.InnerText = container.InstructionDetail;
            }
        }

        /// <summary>
        /// Fallback template for signed-in users when no LogoutTemplate is supplied.
        /// </summary>
        internal sealed class DefaultFacebookLogoutTemplate : ITemplate
        {
            private FacebookLogin _FacebookLogin;
            private CmsConnection _connection;

            public DefaultFacebookLogoutTemplate(FacebookLogin control, CmsConnection connection)
            {
                _FacebookLogin = control;
                _connection = connection;
            }

            void ITemplate.InstantiateIn(Control container)
            {
            }
        }

        #endregion

        private void RegisterResources()
        {
            // Nothing is registered in the designer. At run time it registers the shared core
            // scripts, then the control's FacebookLogin.js, then the master stylesheet, and
            // finally the control's own stylesheet, but only when IncludeCss is true.
            if (RunTime)
            {
                Jallavik.Cms.Framework.UI.Packages.JallavikCoreJS.RegisterJS(this, true);

                Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJFunctionsJS);
                Framework.UI.JavaScript.Register(this, Connection.GetApplicationPath() + "java/Community/FacebookLogin.js", true);

                Jallavik.Cms.API.Css.RegisterCss(this, Jallavik.Cms.API.Css.ManagedStyleSheet.JallavikMastercontentCss);
                if (IncludeCss)
                {
                    Jallavik.Cms.Framework.UI.Css.Register(this, _cmsConnection.GetApplicationPath() + "csslib/jallavik.FacebookLogin.css", Jallavik.Cms.Framework.UI.BrowserTarget.All, true, "");
                }
            }
        }

        private void RegisterJsBlocks()
        {
            // A missing API key is only logged; the script below is still emitted, and
            // AppendFormat turns the null key into an empty string inside init('').
            if (string.IsNullOrEmpty (FacebookApiKey))
            {
                Jallavik.Cms.Instrumentation.Log.WriteError ("FacebookLogin: ek_FacebookApiKey not set in web.config.");
            }

            bool secure = IsHttps;
            StringBuilder js = new StringBuilder();
            // Each value is concatenated into a single-quoted JavaScript string literal; a null
            // SignupTemplate becomes ''.
            js.AppendLine("Jallavik.FacebookLogin.signupTemplate = '" + SignupTemplate + "';");
            // Passes the server UniqueID, which is the prefix of the names that the child controls
            // post, such as the hidden field that OnLoad reads.
            js.AppendLine("Jallavik.FacebookLogin.uniqueId = '" + UniqueID + "';");
            js.AppendLine("Jallavik.FacebookLogin.CmsUserId = '" + Connection.UserID() + "';");
            // bool.ToString yields True or False, so the result is lowercased to form a JavaScript
            // boolean literal: true gives "True" and then "true".
            js.AppendLine("Jallavik.FacebookLogin.AutoLogin = " + AutoLogin.ToString ().ToLower () + ";");
            js.AppendFormat("Jallavik.FacebookLogin.init('{0}');\r\n", FacebookApiKey);

            Jallavik.Cms.Framework.UI.JavaScriptResolver.RegisterJavaScriptBlock (this, js.ToString (), true);
        }

        #region Private Methods

        private Control GetHiddenLoginButton()
        {
            // The fixed CssClass gives a selector that does not change with the naming-container
            // prefix, unlike the generated client id.
            LinkButton loginBtn = new LinkButton()
            {
                ID = "JallavikFacebookLoginLoginBtn",
                CssClass = "JallavikFacebookLoginLoginBtn"
            };
            // Hidden with an inline style so it never shows; a postback raised from it runs
            // loginBtn_Click.
            loginBtn.Style.Add("display", "none");
            loginBtn.Click += new EventHandler(loginBtn_Click);
            return loginBtn;
        }

        private Control GetHiddenIdField()
        {
            HtmlInputHidden field = new HtmlInputHidden();
            field.Attributes.Add("class", "ek_facebooklogin_userId");
            // Because this control is a naming container, a control with UniqueID ctl00$fb posts
            // this field as ctl00$fb$ek_facebooklogin_userId, which is the exact key OnLoad reads;
            // renaming this ID requires changing that key too.
            field.ID = "ek_facebooklogin_userId";
            ViewState["ek_facebooklogin_userId"] = field.UniqueID;
            return field;
        }

        private ITemplate GetCurrentTemplate()
        {
            ITemplate enteredTemplate = LoginTemplate;
            // Signed in means a positive CMS user id and a permissions load that reports
            // IsLoggedIn. Only then is the logout template chosen; otherwise the login template is
            // used, with a built-in default whenever none was supplied.
            if (Connection.UserID() > 0 &&
                Connection.contentapi.LoadPermissions(0, "users", Jallavik.Cms.ContentAPI.PermissionResultType.Common).IsLoggedIn)
            {
                if (null != LogoutTemplate)
                {
                    enteredTemplate = LogoutTemplate;
                }
                else
                {
                    enteredTemplate = new DefaultFacebookLogoutTemplate(this, _cmsConnection);
                }
            }
            else
            {
                if (null != LoginTemplate)
                {
                    enteredTemplate = LoginTemplate;
                }
                else
                {
                    enteredTemplate = new DefaultFacebookLoginTemplate(this, _cmsConnection);
                }
            }
            return enteredTemplate;
        }

        #endregion

        /// <summary>
        /// ChildControls property
        /// </summary>
        public override ControlCollection Controls
        {
            get
            {
                // Building the children on first access means the returned collection is already
                // populated.
                EnsureChildControls();
                return base.Controls;
            }
        }

        /// <summary>
        /// Create child controls
        /// </summary>
        protected override void CreateChildControls()
        {
            if (DesignTime)
            {
                // In the designer only a placeholder text is produced; RenderContents writes it
                // out.
                this.Text = DesignTimeParse("FacebookLogin [ ControlID=" + this.ID + " ]");
                return;
            }

            // Clearing first makes repeated calls, such as the one from DataBind on every load,
            // rebuild the children rather than duplicate them.
            Controls.Clear();
            // The button markup is built here and handed to the container, whose button handler
            // writes it out raw.
            string facebookButton = "<a class='ek_fbButton ek_fbButton_med'><span class='ek_fbButton_text'>" + FacebookButtonText + "</span></a>";

            // The container captures the property values at this moment, so later property changes
            // show only after the children are rebuilt.
            _fbLoginData = new FacebookLoginData(SignupTemplate, InstructionHeader, InstructionDetail, facebookButton);
            // The template fills the container before the container joins the tree; the hidden
            // field and the button follow, so Controls holds the container, then the field, then
            // the button.
            GetCurrentTemplate().InstantiateIn(_fbLoginData);
            Controls.Add(_fbLoginData);
            
            Controls.Add (GetHiddenIdField ());
            Controls.Add (GetHiddenLoginButton ());

            // Registered on each rebuild, using the property values current at that time.
            RegisterJsBlocks();
        }

        /// <summary>
        /// Over-ride DataBind method
        /// </summary>
        public override void DataBind()
        {
            // Rebuilds the children unconditionally, then marks them as created so
            // EnsureChildControls does not build them again. base.DataBind then raises DataBinding
            // on the new template controls, which is what fills the header, the detail and the
            // button.
            CreateChildControls();
            this.ChildControlsCreated = true;
            base.DataBind();
        }

        protected override void OnInit(EventArgs e)
        {
            // The handler runs when the page raises Init. The Page.Items flag lasts for the
            // current request, so only the first FacebookLogin on a page adds the script and the
            // root div.
            Page.Init += new EventHandler ((object sender, EventArgs e_Init) =>
                {
                    if (!Page.Items.Contains("FB_ROOT_DIV_REGISTERED"))
                    {
                        HtmlGenericControl fbDiv = new HtmlGenericControl("script");
                        fbDiv.Attributes.Add("type", "text/javascript");
                        fbDiv.InnerHtml = string.Format (FacebookGraphScript, FacebookApiKey);

                        Page.Form.Controls.AddAt(0, fbDiv);
                        HtmlGenericControl fbRootWrapper = new HtmlGenericControl("div");
                        fbRootWrapper.ID = "fb-rootWrapper";
                        fbRootWrapper.InnerHtml = "<div id='fb-root'></div>";
                        // Both controls are inserted at index 0, so the script added first moves
                        // to index 1 and the div ends up before it; the fb-root element therefore
                        // precedes the script that looks it up.
                        Page.Form.Controls.AddAt(0, fbRootWrapper);
                        Page.Items.Add("FB_ROOT_DIV_REGISTERED", "FB_ROOT_DIV_REGISTERED");
                    }
                });

            // Resources are registered before base.OnInit raises this control's own Init event.
            RegisterResources();
            base.OnInit(e);
        }

        protected override void OnLoad(EventArgs e)
        {
            if (Page.IsPostBack)
            {
                // The key is read from the raw request before DataBind rebuilds the hidden field,
                // so it does not depend on the recreated control; on a first request it stays
                // null.
                _fbUserKey = Page.Request.Params[UniqueID + "$ek_facebooklogin_userId"];
            }

            // Postback click handlers run after Load, so loginBtn_Click sees the _fbUserKey set
            // above.
            DataBind();
            base.OnLoad(e);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (DesignTime)
            {
                // Designer rendering writes the placeholder from CreateChildControls ahead of the
                // base contents.
                writer.Write(this.Text);
            }
            base.RenderContents(writer);
        }

        /// <summary>
        /// This and the overrides below keep the base behavior and only hide the member from the
        /// designer's property browser through Browsable(false).
        /// </summary>
        [Browsable(false)]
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

        [Browsable(false)]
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

        [Browsable(false)]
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

        [Browsable(false)]
        public override string BackImageUrl
        {
            get
            {
                return base.BackImageUrl;
            }
            set
            {
                base.BackImageUrl = value;
            }
        }

        [Browsable(false)]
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

        [Browsable(false)]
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

        [Browsable(false)]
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

        [Browsable(false)]
        public override FontInfo Font
        {
            get
            {
                return base.Font;
            }
        }

        [Browsable(false)]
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

        [Browsable(false)]
        public override string GroupingText
        {
            get
            {
                return base.GroupingText;
            }
            set
            {
                base.GroupingText = value;
            }
        }

        [Browsable(false)]
        public override string DefaultButton
        {
            get
            {
                return base.DefaultButton;
            }
            set
            {
                base.DefaultButton = value;
            }
        }

        [Browsable(false)]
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

        [Browsable(false)]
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

        [Browsable(false)]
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

        [Browsable(false)]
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

        [Browsable(false)]
        public override bool SuppressWrapperTags
        {
            get
            {
                return base.SuppressWrapperTags;
            }
            set
            {
                base.SuppressWrapperTags = value;
            }
        }

        [Browsable(false)]
        public override string WrapTag
        {
            get
            {
                return base.WrapTag;
            }
            set
            {
                base.WrapTag = value;
            }
        }

        [Browsable(false)]
        public override ContentDirection Direction
        {
            get
            {
                return base.Direction;
            }
            set
            {
                base.Direction = value;
            }
        }

        [Browsable(false)]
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

        [Browsable(false)]
        public override HorizontalAlign HorizontalAlign
        {
            get
            {
                return base.HorizontalAlign;
            }
            set
            {
                base.HorizontalAlign = value;
            }
        }

        [Browsable(false)]
        public override ScrollBars ScrollBars
        {
            get
            {
                return base.ScrollBars;
            }
            set
            {
                base.ScrollBars = value;
            }
        }

        [Browsable(false)]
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

        /// <summary>
        /// Hidden like the properties around it; wrapping is delegated unchanged to the base.
        /// </summary>
        [Browsable(false)]
        public override string Wrap(string Html)
        {
            return base.Wrap(Html);
        }

        /// <summary>
        /// The web part members from here on are hidden in the same way and pass straight through
        /// to the base.
        /// </summary>
        [Browsable(false)]
        public override string CatalogIconImageUrl
        {
            get
            {
                return base.CatalogIconImageUrl;
            }
            set
            {
                base.CatalogIconImageUrl = value;
            }
        }

        [Browsable(false)]
        public override PartChromeState ChromeState
        {
            get
            {
                return base.ChromeState;
            }
            set
            {
                base.ChromeState = value;
            }
        }

        [Browsable(false)]
        public override PartChromeType ChromeType
        {
            get
            {
                return base.ChromeType;
            }
            set
            {
                base.ChromeType = value;
            }
        }

        [Browsable(false)]
        public override string Description
        {
            get
            {
                return base.Description;
            }
            set
            {
                base.Description = value;
            }
        }

        [Browsable(false)]
        public override bool Hidden
        {
            get
            {
                return base.Hidden;
            }
            set
            {
                base.Hidden = value;
            }
        }

        [Browsable(false)]
        public override string ImportErrorMessage
        {
            get
            {
                return base.ImportErrorMessage;
            }
            set
            {
                base.ImportErrorMessage = value;
            }
        }

        [Browsable(false)]
        public override string Title
        {
            get
            {
                return base.Title;
            }
            set
            {
                base.Title = value;
            }
        }

        [Browsable(false)]
        public override string TitleIconImageUrl
        {
            get
            {
                return base.TitleIconImageUrl;
            }
            set
            {
                base.TitleIconImageUrl = value;
            }
        }

        [Browsable(false)]
        public override bool AllowClose
        {
            get
            {
                return base.AllowClose;
            }
            set
            {
                base.AllowClose = value;
            }
        }

        [Browsable(false)]
        public override bool AllowConnect
        {
            get
            {
                return base.AllowConnect;
            }
            set
            {
                base.AllowConnect = value;
            }
        }

        [Browsable(false)]
        public override bool AllowEdit
        {
            get
            {
                return base.AllowEdit;
            }
            set
            {
                base.AllowEdit = value;
            }
        }

        [Browsable(false)]
        public override bool AllowHide
        {
            get
            {
                return base.AllowHide;
            }
            set
            {
                base.AllowHide = value;
            }
        }

        [Browsable(false)]
        public override bool AllowMinimize
        {
            get
            {
                return base.AllowMinimize;
            }
            set
            {
                base.AllowMinimize = value;
            }
        }

        [Browsable(false)]
        public override bool AllowZoneChange
        {
            get
            {
                return base.AllowZoneChange;
            }
            set
            {
                base.AllowZoneChange = value;
            }
        }

        [Browsable(false)]
        public override string AuthorizationFilter
        {
            get
            {
                return base.AuthorizationFilter;
            }
            set
            {
                base.AuthorizationFilter = value;
            }
        }

        [Browsable(false)]
        public override WebPartExportMode ExportMode
        {
            get
            {
                return base.ExportMode;
            }
            set
            {
                base.ExportMode = value;
            }
        }

        [Browsable(false)]
        public override WebPartHelpMode HelpMode
        {
            get
            {
                return base.HelpMode;
            }
            set
            {
                base.HelpMode = value;
            }
        }

        [Browsable(false)]
        public override string HelpUrl
        {
            get
            {
                return base.HelpUrl;
            }
            set
            {
                base.HelpUrl = value;
            }
        }

        [Browsable(false)]
        public override string TitleUrl
        {
            get
            {
                return base.TitleUrl;
            }
            set
            {
                base.TitleUrl = value;
            }
        }

        #region ICallbackEventHandler Members

        /// <summary>
        /// Runs first in a client callback, before GetCallbackResult, and maps the argument to a
        /// CMS user id string. The result stays "0" when the argument is null, when no user is
        /// found, when the user is deleted, or when the lookup throws.
        /// </summary>
        public void RaiseCallbackEvent(string eventArgument)
        {
            _callbackValue = "0";
            if (null != eventArgument)
            {
                string fbid = eventArgument;
                // Does the use exist in our DB?
                try
                {
                    // The lookup runs in admin access mode, with the same first argument, 1, that
                    // loginBtn_Click passes to Login, and with the callback argument as the key.
                    UserData user = new Framework.User.UserManager(Framework.ApiAccessMode.Admin).GetItem(1, fbid);
                    if (null != user && !user.IsDeleted)
                    {
                        _callbackValue = user.Id.ToString();
                    }
                }
                catch (Exception ex)
                {
                    // The error is logged and swallowed, so the client receives "0", just as for
                    // an unknown user.
                    Jallavik.Cms.Instrumentation.Log.WriteError("Error retrieving Facebook user info:\r\n" + ex.ToString ());
                }
            }
        }

        public string GetCallbackResult()
        {
            // Returns the value computed by the preceding RaiseCallbackEvent; the two calls share
            // their state only through _callbackValue.
            return _callbackValue;
        }

        #endregion

        private void loginBtn_Click(object sender, EventArgs e)
        {
            // When no key was posted, the click does nothing and the page is left as it is.
            if (!string.IsNullOrEmpty(_fbUserKey))
            {
                new Jallavik.Cms.Framework.User.UserManager().Login (1, _fbUserKey);
                // Redirecting to the same raw URL makes the browser reload the page with a fresh
                // request, so the control is rebuilt with the new sign-in state; Redirect also
                // ends the current response.
                Page.Response.Redirect(Page.Request.RawUrl);
            }
        }
    }

    /// <summary>
    /// This is a container representing the data input for the FacebookLogin Control
    /// </summary>
    [
    ToolboxItem(false)
    ]
    public class FacebookLoginData : Control, INamingContainer
    {
        /// <summary>
        /// Internal, so only this assembly can create it, which CreateChildControls does; template
        /// controls reach it through NamingContainer during data binding.
        /// </summary>
        internal FacebookLoginData(string signupTemplate, string instructionHeader, string instructionDetail, string facebookButton)
        {
            SignupTemplate = signupTemplate;
            InstructionHeader = instructionHeader;
            InstructionDetail = instructionDetail;
            FacebookButton = facebookButton;
        }

        /// <summary>
        /// Setters are internal, so templates can read these values but cannot change them.
        /// </summary>
        public string SignupTemplate { get; internal set; }
        public string InstructionHeader { get; internal set; }
        public string InstructionDetail { get; internal set; }
        public string FacebookButton { get; internal set; }
    }
}
