/*
 * Renders a community user's profile as HTML inside a web part, as either fixed markup or an XSLT
 * transform of generated XML. UserID picks the user: DefaultUserID at design time, otherwise
 * DefaultUserID (or the connection's current user when it is 0), or a positive numeric
 * query-string value named by DynamicParameter. Property setters call SetDirty. Fill checks the
 * community feature licence and, while dirty, runs GetMode, ReadAll and BuildOutput, which stores
 * markup in Text that RenderContents then writes. When DisplayXslt is "Basic Profile",
 * GetBasicHtmlString builds the markup. Otherwise GetUiXml builds user XML into _Doc and LoadXsl
 * loads the stylesheet applied to it. Email and custom properties are shown only when the user's
 * privacy property allows the current viewer.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls.WebParts;
using System.Xml;
using System.Drawing;
using System.Windows.Forms;
using Jallavik.Cms;
using Jallavik.Cms.Widget;
using static Jallavik.Cms.ObjectFactory;
using AliasData = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Displays a profile for the specified user.
    /// </summary>
    [DefaultProperty("DefaultUserID"), ToolboxData("<{0}:UserProfile runat=server></{0}:UserProfile>")]
    public class UserProfile : EkXsltWebPart
    {
        /// <summary>
        /// Backing store for DisplayXslt. It holds either the literal "Basic Profile" selector, a
        /// trimmed path as given, or the application xslt folder prefixed to "ProfileBasic.xsl".
        /// </summary>
        private string xsltFilePath = string.Empty;

        #region variables
        /// <summary>
        /// Name of the query-string parameter that carries the user ID. When it is blank or equals
        /// the converter's second standard value, Static is true and the query string is ignored.
        /// </summary>
        string _DynamicParameter = "";
        string _cssfile = "";
        long _DefaultUserID = 0;
        /// <summary>
        /// Chooses between Wrap(Text) and Text in ToString. Wrap returns its input unchanged, so
        /// both branches yield the same string.
        /// </summary>
        bool WrapMe = true;
        /// <summary>
        /// Set by GetMode from the request at run time only, together with _urlparams.
        /// </summary>
        private string _urlpath = "";
        private System.Collections.Specialized.NameValueCollection _urlparams = new System.Collections.Specialized.NameValueCollection();
        /// <summary>
        /// Cache key set by IsCached from GetIdentifier, for example "Profile_42" for user 42.
        /// </summary>
        private string _identifier = "";
        /// <summary>
        /// Avatar size in pixels. The basic markup writes a width or height attribute only when the
        /// value is greater than 0.
        /// </summary>
        private int _avatarwidth = 74;
        private int _avatarheight = 74;
        private Jallavik.Cms.Controls.EkWebControl.ItemLinkTargets _tagTemplateTarget;
        private string _tagTemplate = "";
        private long _taxonomyId = 0;
        private bool _enableEmailDisplay = false;
        /// <summary>
        /// Lazily filled by AppImgPath. An empty string means the path has not been read from
        /// Connection.api yet.
        /// </summary>
        private string _imgPath = string.Empty;
        /// <summary>
        /// Lazily filled by AppPath, which AppXslPath and AppCssPath build on. An empty string
        /// means the path has not been read yet.
        /// </summary>
        private string _applicationPath = string.Empty;
        #endregion

        #region Constructor

        /// <summary>
        /// Do not use.
        /// </summary>
        public UserProfile()
        {
            // Goes through the DisplayXslt setter. "Basic Profile" does not match
            // "profilebasic.xsl", so it is stored as is, and BuildProfileUI compares against this
            // exact literal to choose the hand-built markup.
            DisplayXslt = "Basic Profile";
            _cssfile = "Use Default";
        }
        #endregion


        /// <summary>
        /// Specifies which taxonomy to use for the display of link elements in the resulting profile. Default is root (0).
        /// </summary>
        [Category("Jallavik"), Description("Enter the ID number of the taxonomy or category to appear in this server control. Root is 0."), DefaultValue("0"), Browsable(true)
        , Bindable(true), Editor(typeof(TaxonomyIdUiTypeEditor), typeof(System.Drawing.Design.UITypeEditor))
        ]
        public long TaxonomyId
        {
            get
            {
                return _taxonomyId;
            }
            set
            {
                // Assigning 0 is ignored, so once a non-zero taxonomy is set it cannot be reset to
                // root through this setter. The value is only used to add a taxonomyId to the edit
                // link and the XML.
                if (value != 0)
                {
                    SetDirty();
                    _taxonomyId = value;
                }
            }
        }

        /// <summary>
        /// Sets the css for the control.
        /// </summary>
        /// <value>css file</value>
        [Bindable(true), Category("Jallavik"), DefaultValue("Use Default"), TypeConverter(typeof(CssTypeConverter)), Description("Sets the Css for the control.  Select either 'Use Default', 'None', or enter a path to a custom Css file."), Personalizable(System.Web.UI.WebControls.WebParts.PersonalizationScope.Shared)]
        public string Stylesheet
        {
            get
            {
                return _cssfile;
            }
            set
            {
                _cssfile = value;
            }
        }
        /// <summary>
        /// Sets the way to open the URL links (_blank, _self, parent , _top).
        /// </summary>
        /// <value>link target</value>
        [Bindable(true), Category("Jallavik"), DefaultValue(Jallavik.Cms.Controls.EkWebControl.ItemLinkTargets._self), Description("The target attribute of the personal tag links (_blank, _self, _parent or _top), to select opening in the same window, a popup, etc.")]
        public Jallavik.Cms.Controls.EkWebControl.ItemLinkTargets TagTemplateTarget
        {
            get
            {
                return _tagTemplateTarget;
            }
            set
            {
                // Marks the control dirty so the next Fill rebuilds the tag links with the new
                // target.
                _tagTemplateTarget = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Sets the template that runs a user search when a personal tag is clicked.
        /// </summary>
        /// <value>template url</value>
        [Bindable(true), Category("Jallavik"), DefaultValue(""), TypeConverter(typeof(FavoriteLinkConverter)), Description("The template to open and run a user search, when a tag is clicked (example: UserSearch.aspx).")]
        public string TagTemplate
        {

            get
            {
                return _tagTemplate;
            }
            set
            {
                _tagTemplate = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Head over to the file system and you'll find '[site root]/productname/xslt/community/ProfileBasic.xsl'
        /// 
        /// </summary>
        /// <value></value>
        [Bindable(true), Category("Jallavik"), Description("The Xslt to use to render the control (optional)"), TypeConverter(typeof(XsltProfileTypeConverter)), DefaultValue("ProfileBasic.xsl"), Personalizable(System.Web.UI.WebControls.WebParts.PersonalizationScope.Shared)]
        public override string DisplayXslt
        {
            get
            {
                return this.xsltFilePath;
            }
            set
            {
                // Skips the change when the new value matches the stored one either raw or with
                // the xslt folder prefixed. For example, if "/w/xslt/ProfileBasic.xsl" is stored
                // and "ProfileBasic.xsl" is set again, nothing happens. Trim throws on a null
                // value.
                if (this.xsltFilePath != value.Trim() && this.xsltFilePath != AppXslPath() + value.Trim())
                {
                    // Only the name "profilebasic.xsl", in any case, gets the xslt folder prefix;
                    // for example " ProfileBasic.XSL " becomes AppXslPath() + "ProfileBasic.XSL".
                    // At design time AppXslPath returns empty, so the bare name is stored.
                    if ("profilebasic.xsl" == value.ToLower().Trim())
                    {
                        this.xsltFilePath = AppXslPath() + value.Trim();
                    }
                    else
                    {
                        this.xsltFilePath = value.Trim();
                    }
                    SetDirty();
                    // Flags the stylesheet as changed in addition to the general dirty flag.
                    // LoadXsl sets the same flag when loading fails.
                    DisplayXsltDirty = true;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Default value for DynamicParameter.  Inserted into this value, the ID will be used when the ID is not available.
        /// </summary>
        /// <value></value>
        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("Gets or sets the default user ID for this control. This is the user ID that will be shown if the DynamicParameter does not get a value. (e.g. userprofile.aspx?userid=2 will get the value 2 for a DynamicParameter of \"id\", and will use DefaultUserID otherwise.)")]
        public long DefaultUserID
        {
            get
            {
                return _DefaultUserID;
            }
            set
            {
                if (value != _DefaultUserID)
                {
                    // IsValidDefault accepts only values of -1 and above, so for example -5 is
                    // ignored silently and the previous ID is kept.
                    if (IsValidDefault(value))
                    {
                        SetDirty();
                        _DefaultUserID = value;
                        DesignTimeFill();
                    }
                }
            }
        }
        /// <summary>
        /// Replaces the content block to show in the event the ID is not passed into the URL
        /// </summary>
        /// <value></value>
        [Bindable(true), Category("Jallavik"), Description("To make this control dynamic, select ID. When you do, this server control is attached to the user passed as a URL parameter."), TypeConverter(typeof(DynamicContentIDTypeConverter)), DefaultValue("None - Use Default")]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            set
            {
                CheckForSpecialChars("DynamicParameter", value);
                _DynamicParameter = value;
                SetDirty();
            }
        }
        /// <summary>
        /// Gets or Sets the avatar width
        /// </summary>
        /// <value>int</value>
        [Bindable(true), Category("Jallavik")
        , DefaultValue(74), Description("Gets or Sets the avatar width. Use 0 for the actual image dimensions.")]
        public int AvatarWidth
        {
            get
            {
                return _avatarwidth;
            }
            set
            {
                // Each avatar setter marks the control dirty and calls DesignTimeFill even when
                // the value is unchanged. CacheInterval below only does so on a real change.
                SetDirty();
                _avatarwidth = value;
                DesignTimeFill();
            }
        }
        /// <summary>
        /// Gets or Sets the avatar height
        /// </summary>
        /// <value>int</value>
        [Bindable(true), Category("Jallavik")
        , DefaultValue(74), Description("Gets or Sets the avatar height. Use 0 for the actual image dimensions.")]
        public int AvatarHeight
        {
            get
            {
                return _avatarheight;
            }
            set
            {
                SetDirty();
                _avatarheight = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// The amount of time, in seconds, the control's data is cached. The default is 0.
        /// </summary>
        /// <value></value>
        [Bindable(true), Category("Jallavik"), Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."), DefaultValue(0), Personalizable(System.Web.UI.WebControls.WebParts.PersonalizationScope.Shared)]
        public virtual double CacheInterval
        {
            get
            {
                return this._cacheinterval;
            }
            set
            {
                // The cache interval is only stored and the control marked dirty when the value
                // actually changes.
                if (this._cacheinterval != value)
                {
                    this._cacheinterval = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// Email display for profile info
        /// </summary>
        /// <value></value>
        [Bindable(true), Category("Jallavik"), TypeConverter(typeof(bool)), DefaultValue("false")
		, Description("Set to true to display the users email address in the profile info, set to false to hide this (default)"), Personalizable(System.Web.UI.WebControls.WebParts.PersonalizationScope.Shared)]
        public bool EnableEmailDisplay
        {
            get
            {
                return _enableEmailDisplay;
            }
            set
            {
                // Read by GetBasicHtmlString, where email shows only if this is true and
                // ShowPersonalInfo also allows it. The XSLT path passes the flag as the
                // enableEmailDisplay element, while emailAddress is emitted whenever
                // ShowPersonalInfo allows.
                _enableEmailDisplay = value;
            }
        }
        #region Properties - Hidden

        /// <summary>
        /// These styling members return fixed values and are hidden from the property grid and from
        /// IntelliSense, so designers cannot set them.
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Drawing.Color BorderColor
        {
            get { return System.Drawing.Color.Black; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override string AccessKey
        {
            get { return null; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Drawing.Color BackColor
        {
            get { return Color.Black; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.BorderStyle BorderStyle
        {
            get { return System.Web.UI.WebControls.BorderStyle.Solid; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.Unit BorderWidth
        {
            get { return System.Web.UI.WebControls.Unit.Empty; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public string CatalogIconImageUrl
        {
            get { return ""; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.FontInfo Font
        {
            get { return null; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Drawing.Color ForeColor
        {
            get { return Color.Black; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.Unit Height
        {
            get { return System.Web.UI.WebControls.Unit.Empty; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.Unit Width
        {
            get { return System.Web.UI.WebControls.Unit.Empty; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public string Title
        {
            get { return ""; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public string TitleIconImageUrl
        {
            get { return ""; }
        }
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public string TitleUrl
        {
            get { return ""; }
        }
        #endregion

        #region IMethod Support
        /// <summary>
        /// Determines how the userid is found.
        /// </summary>
        /// <returns>In Static mode the DefaultUserID property is used (the current user when it is 0); in Dynamic mode the user ID is read from the query string parameter named by DynamicParameter.</returns>
        protected long UserID
        {
            get
            {
                // Resolution order: design time gives DefaultUserID as is; Static gives
                // DefaultUserID or the current user when it is 0; otherwise GetDynamicUserID reads
                // the query string. With DynamicParameter "id", "?id=7" gives 7, and "?id=abc"
                // falls back as in Static.
                if (DesignTime)
                {
                    return DefaultUserID;
                }
                else
                {
                    if (Static)
                    {
                        if (this.DefaultUserID == 0)
                        {
                            // A DefaultUserID of 0 means "show whoever is viewing". A default of
                            // -1 passes IsValidDefault and is returned unchanged, and the later
                            // UserID > 0 checks then produce no profile output.
                            return Connection.UserID();
                        }
                        else
                        {
                            return DefaultUserID;
                        }
                    }
                    else
                    {
                        return (GetDynamicUserID());
                    }
                }
            }
        }
        /// <summary>
        /// Checks to see whether or not the DynamicParameter is set to <Define in code.  WebPartsNoQs.ascx...></Define> or <Define in code.  WebPartsQs.ascx...></Define>.
        /// </summary>
        /// <returns>
        /// true - DynamicParameter is set to "<Define in code.  WebPartsNoQs.ascx...></Define>"
        /// false - DynamicParameter is set to "<Define in code.  WebPartsQs.ascx...></Define>"
        /// </returns>
        protected bool Static
        {
            get
            {
                // The property is re-evaluated on every access, creating a new converter and
                // reading its standard values each time.
                DynamicContentIDTypeConverter idconverter = new DynamicContentIDTypeConverter();

                TypeConverter.StandardValuesCollection staticValue = new System.ComponentModel.TypeConverter.StandardValuesCollection(idconverter.GetStandardValues());

                // The comparison requires the converter to supply at least two standard values,
                // because index 1 is read directly. A blank parameter is also treated as static.
                if (staticValue[1].ToString() == this.DynamicParameter.Trim() || this.DynamicParameter.Trim() == string.Empty)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }
        /// <summary>
        /// Scripts and styles are registered before base.OnInit so the ThickBox edit link and the
        /// community stylesheet are present on the page.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            RegisterJQueryScript();
            RegisterThickBoxScript();
            RegisterThickBoxCSS();
            RegisterCssTag();
            
            // Falls back to ClientID so the control always has an ID. ClientID is also the prefix
            // FormSubmitted uses for its form field.
            if (null == this.ID)
            {
                this.ID = this.ClientID;
            }

            // Only on a first, non-callback request at run time, this adds a script that appends a
            // hidden input holding the HTML-encoded current page URL to the form. The block is
            // registered under the key "Ek_MemberProfileEditRedirectUrl".
            if (RunTime && !(this.Page.IsCallback || this.Page.IsPostBack))
            {
                Jallavik.Cms.API.JS.RegisterJSBlock(this, "$jallavik(\"form\").append(\"<input type='hidden' id='Ek_MemberEditRedirectUrlValue' value='" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.Context.Request.Url.ToString()) + "' />\");", "Ek_MemberProfileEditRedirectUrl");
            }
            base.OnInit(e);
        }
        /// <summary>
        /// Returns the query value only when it parses as a long greater than 0. Otherwise it uses
        /// DefaultUserID, or the current user when that is 0. For example, "?id=0" or "?id=-3"
        /// falls back. Any exception gives 0, which later leads to empty output.
        /// </summary>
        private long GetDynamicUserID()
        {
            long lngid = 0;
            long lngtemp = 0;

            try
            {
                if (this.Page.Request.QueryString[DynamicParameter] != null && long.TryParse(this.Page.Request.QueryString[DynamicParameter], out lngtemp) && lngtemp > 0)
                {
                    lngid = lngtemp;
                }
                else if (this.DefaultUserID == 0)
                {
                    lngid = Connection.UserID();
                }
                else
                {
                    lngid = this.DefaultUserID;
                }
            }
            catch
            {
                lngid = 0;
            }
            return lngid;
        }

        /// <summary>
        /// Computes and stores the cache key as a side effect, even when the result is false.
        /// Output counts as cached only outside preview, when a cache entry exists under the key
        /// and the resolved user ID is positive.
        /// </summary>
        protected override bool IsCached()
        {
            bool cached = false;
            this._identifier = GetIdentifier();
            if (!this.Preview && Cache.GetCache(this._identifier) != null && this.UserID > 0)
            {
                cached = true;
            }
            return cached;
        }

        

        protected void ReadAll()
        {

        }
        /// <summary>
        /// The licence check runs first. A locked feature puts the message in Text at design time
        /// or in _Error at run time, and clears Dirty so no rebuild is attempted.
        /// </summary>
        public override void Fill()
        {

            if (!Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.Community, RunTime))
            {
                if (DesignTime)
                {
                    Text = string.Format(Connection.GetMessage("feature locked error"));
                }
                else
                {
                    _Error = string.Format(Connection.GetMessage("feature locked error"));
                }
                Dirty = false;
                return;
            }

            // A rebuild happens only while the control is dirty and the base CallBackCheck allows
            // it. SetClean afterwards prevents repeated builds within the same state.
            if (this.Dirty && this.CallBackCheck())
            {
                GetMode();
                _FillCount += 1;

                ReadAll();

                BuildOutput();
                SetClean();

            }
        }
        /// <summary>
        /// Returns the markup unchanged, so no extra container is added around the profile.
        /// </summary>
        public override string Wrap(string Html)
        {
            return Html;
        }
        /// <summary>
        /// If Text was empty before this render, it is cleared again afterwards, so markup built
        /// for this render is not kept into the next. When the control is hidden or produced no
        /// text, a placeholder for "Profile[USER=n]" is written instead. Any exception writes
        /// ErrorNotice and keeps the exception text in _Error.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                bool ClearTxt = false;
                if (Text.Trim() == string.Empty)
                {
                    ClearTxt = true;
                }
                Fill();
                if (!Hide && Text.Trim().Length > 0)
                {
                    writer.Write(Wrap(Text));
                }
                else
                {
                    writer.Write(DesignTimeParse("Profile[USER=" + UserID.ToString() + "]"));
                }

                if (ClearTxt)
                {
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception exc)
            {
                writer.Write(ErrorNotice);
                _Error = exc.ToString();
            }
        }
        /// <summary>
        /// The key varies only by user, so every instance showing the same user shares one cache
        /// key.
        /// </summary>
        private string GetIdentifier()
        {
            return ("Profile_" + this.UserID.ToString());
        }
        /// <summary>
        /// Markup is built only when Text is blank. Run time uses BuildProfileUI and design time
        /// uses GetDisplayString. WsDneException and NullReferenceException fall back to the
        /// placeholder; other exceptions add " - error occured" to it and record the exception in
        /// _Error.
        /// </summary>
        protected override void BuildOutput()
        {
            if (Text.Trim() == string.Empty)
            {
                try
                {
                    if (!DesignTime)
                    {
                        // A whitespace-only Text passes the trimmed check above but not this one,
                        // so for example "  " is left as is and nothing is built.
                        if (string.IsNullOrEmpty(this.Text))
                        {
                            Text = BuildProfileUI();
                        }
                    }
                    else
                    {
                        Text = GetDisplayString();
                    }
                }
                catch (WsDneException)
                {
                    Text = DesignTimeParse("Profile[USER=" + UserID.ToString() + "]");
                }
                catch (System.NullReferenceException)
                {
                    Text = DesignTimeParse("Profile[USER=" + UserID.ToString() + "]");
                }
                catch (Exception exc)
                {
                    Text = DesignTimeParse("Profile[USER=" + UserID.ToString() + "] - error occured");
                    _Error = exc.ToString();
                }
            }
        }


        override public string ToString()
        {
            if (WrapMe)
            {
                return (Wrap(Text));
            }
            else
            {
                return (Text);
            }
        }

        /// <summary>
        /// At run time this fills only when _Doc is still empty. Only the XSLT path of
        /// BuildProfileUI populates _Doc, so after a basic-profile Fill it remains empty.
        /// </summary>
        protected override void CreateXml()
        {
            if (!DesignTime)
            {
                if (_Doc.InnerXml == "")
                {
                    try
                    {
                        Fill();
                    }
                    catch (Exception exc)
                    {
                        _Error = exc.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// At design time an empty document is loaded from empty.xml under the application path. At
        /// run time CreateXml may trigger Fill first. The setter replaces _Doc and marks the
        /// control dirty.
        /// </summary>
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                if (DesignTime)
                {
                    if (this._Doc.InnerXml.Trim().Length == 0)
                        this._Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
                }
                else
                {
                    CreateXml();
                }

                return (_Doc);
            }
            set
            {
                SetDirty();
                _Doc = value;
            }
        }
        /// <summary>
        /// Captures the request URL and query string at run time. At design time there is no
        /// request, so the previous values are kept.
        /// </summary>
        private void GetMode()
        {

            if (DesignTime == false)
            {
                _urlpath = this.Context.Request.ServerVariables["URL"];
                _urlparams = this.Context.Request.QueryString;
            }
        }
        /// <summary>
        /// True only on a postback that carries a non-empty form field named ClientID +
        /// "_wasSubmitted".
        /// </summary>
        private bool FormSubmitted()
        {
            bool tmpSubmitted = false;
            if (this.Page.IsPostBack)
            {
                if (this.Page.Request.Form[this.ClientID + "_wasSubmitted"] != null && this.Page.Request.Form[this.ClientID + "_wasSubmitted"].ToString() != "")
                {
                    tmpSubmitted = true;
                }
            }
            return tmpSubmitted;
        }
        /// <summary>
        /// Accepts -1, 0 and positive IDs. Anything lower is rejected by the DefaultUserID setter.
        /// </summary>
        protected bool IsValidDefault(long ID)
        {
            if (ID >= -1)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// At run time the message is looked up in the content language when the API and its
        /// message reference exist; otherwise the key itself is returned. Design time uses
        /// LocalizeString. Any exception also returns the key unchanged.
        /// </summary>
        protected string GetLocalizedString(string msg)
        {
            string strResult = msg;

            try
            {
                if (!DesignTime)
                {
                    if (Connection.api != null && Connection.api.EkMsgRef != null)
                    {
                        strResult = Connection.api.EkMsgRef.GetMessageForLanguage(msg, Connection.api.ContentLanguage);
                    }
                }
                else
                {
                    strResult = Connection.LocalizeString(msg);
                }
            }

            catch
            {
                strResult = msg;
            }
            return strResult;
        }
        /// <summary>
        /// Reads the image path once and reuses it. Design time or any exception returns an empty
        /// string, so the default avatar then becomes just "who.jpg".
        /// </summary>
        protected string AppImgPath()
        {
            string ret = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    if (string.Empty == _imgPath || _imgPath == null)
                    {
                        _imgPath = Connection.api.AppImgPath;
                    }
                    ret = this._imgPath;
                }
            }
            catch
            {
            }
            return (ret);
        }

        /// <summary>
        /// Reads the application path once and caches it in _applicationPath. Design time or a
        /// failure returns an empty string.
        /// </summary>
        protected string AppPath()
        {
            string ret = string.Empty;
            try
            {
                if (!DesignTime)
                {                   
                    if (string.Empty == _applicationPath || _applicationPath == null)
                    {
                        _applicationPath = Connection.api.AppPath;
                    }
                    ret = _applicationPath;
                }
            }
            catch
            {
            }
            return (ret);
        }
        /// <summary>
        /// Appends "xslt/" to the application path; for example "/w/" gives "/w/xslt/". At design
        /// time the result is empty, which the DisplayXslt setter relies on to keep a bare file
        /// name.
        /// </summary>
        protected string AppXslPath()
        {
            string ret = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    ret = AppPath() + "xslt/";
                }
            }
            catch
            {
            }
            return ret;
        }

        /// <summary>
        /// Same pattern as AppXslPath with the "csslib/" folder, and empty at design time.
        /// </summary>
        protected string AppCssPath()
        {
            string ret = string.Empty;
            try
            {
                if (!DesignTime)
                {                
                    ret = AppPath() + "csslib/";
                }
            }
            catch
            {
            }
            return ret;
        }

        /// <summary>
        /// The stylesheet is parsed into a temporary document and a clone is stored, so a failed
        /// load leaves _XsltDoc as it was. A failure only sets DisplayXsltDirty, and GetDocXsl may
        /// then return the previous stylesheet or an empty string.
        /// </summary>
        protected void LoadXsl()
        {
            try
            {
                string xsltpath = ValidateXsltPath(DisplayXslt);
                System.Xml.XmlDocument tmp = null;
                tmp = new System.Xml.XmlDocument();
                tmp.Load(xsltpath);
                _XsltDoc = (System.Xml.XmlDocument)tmp.Clone();
            }
            catch
            {
                DisplayXsltDirty = true;
            }
        }
        /// <summary>
        /// Design time always reports logged in. Run time asks the content API, and any exception
        /// gives false.
        /// </summary>
        protected bool IsLoggedIn()
        {
            bool ret = false;
            try
            {
                if (DesignTime)
                    ret = true;
                else
                    ret = Connection.contentapi.IsLoggedIn;
            }
            catch
            {
                ret = false;
            }
            return (ret);
        }

        /// <summary>
        /// Returns empty when _XsltDoc is null or unreadable, which makes BuildProfileUI emit the
        /// raw XML instead of transformed markup.
        /// </summary>
        protected string GetDocXsl()
        {
            string ret = string.Empty;
            try
            {
                ret = _XsltDoc.InnerXml.ToString();
            }
            catch
            {
            }
            return (ret);
        }

        protected string GetDocXml()
        {
            string ret = string.Empty;
            try
            {
                ret = _Doc.InnerXml.ToString();
            }
            catch
            {
            }
            return (ret);
        }

        /// <summary>
        /// Produces markup only at run time for a positive user ID; otherwise it returns "". The
        /// "Basic Profile" comparison is exact and case-sensitive. Any exception is swallowed and
        /// leaves whatever ret held, normally "".
        /// </summary>
        protected string BuildProfileUI()
        {
            StringBuilder sb = null;
            string ret = "";

            try
            {
                if (this.DesignTime == false)
                {
                    if (UserID > 0)
                    {
                        if ("Basic Profile" == DisplayXslt)
                        {
                            ret = GetBasicHtmlString();
                        }
                        else
                        {
                            sb = new StringBuilder();
                            sb.Append(GetUiXml());

                            // GetUiXml already loaded the same string into _Doc. Here _Doc is
                            // replaced by a fresh document parsed from the returned text. An empty
                            // string from a failed GetUiXml makes LoadXml throw, so the result
                            // stays "".
                            _Doc = new XmlDocument();
                            _Doc.LoadXml(sb.ToString());

                            LoadXsl();
                            string xsl = GetDocXsl();
                            // Without a stylesheet, the serialized XML itself becomes the
                            // control's markup.
                            if (xsl.Length > 0)
                            {
                                ret = Jallavik.Cms.EkXml.XSLTransform(GetDocXml(), xsl, false, false, null, true, null);
                            }
                            else
                            {
                                ret = GetDocXml();
                            }
                        }
                    }
                }
            }
            catch
            {
            }
            finally
            {
                sb = null;
            }
            return ret;
        }
        
        /// <summary>
        /// Only at run time. The Stylesheet setting and the default community.css path are passed
        /// to the base RegisterCSS, which chooses what to emit.
        /// </summary>
        protected void RegisterCssTag()
        {
            if (this.RunTime == true)
            {
                RegisterCSS(this.Stylesheet, "community", Connection.GetApplicationPath() + "csslib/community.css");
            }
        }
        /// <summary>
        /// Builds the fixed profile markup: header with display name, avatar, personal tags, screen
        /// name, optional email, custom properties, an optional alias link and an optional edit
        /// link. Display name falls back from DisplayName to FirstName to a localized "no display
        /// name" label, with each name HTML-encoded.
        /// </summary>
        protected string GetBasicHtmlString()
        {
            string ret = string.Empty;
            StringBuilder sb = new StringBuilder();
            int PrivacyTemp = 0; /* integer version of CustomProperties[i].Value if the attribute is the privacy attribute */
            UserAPI uapi = new UserAPI();
            string avatar = AppImgPath() + "who.jpg";
            CommunityUserData ud = new CommunityUserData();
            string alias = string.Empty;
            try
            {
                if (this.UserID > 0)
                {
                    ud = uapi.GetCommunityUserById(UserID);
                    // A null Avatar would throw here. The catch below then makes the method return
                    // "", because ret is only assigned after all markup is built.
                    if (ud.Avatar.Length > 0)
                    {
                        avatar = Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.Avatar);
                    }
                    string displayName = Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.DisplayName);
                    if (displayName.Length == 0)
                    {
                        displayName = Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.FirstName);
                        if (displayName.Length == 0)
                        {
                            displayName = GetLocalizedString("lbl no display name");
                        }
                    }

                    sb.Append("	<div class=\"TellaraProfileCtl\">").Append(Environment.NewLine);
                    sb.Append("		<div class=\"TellaraProfileCtl_HeaderBar\" >").Append(Environment.NewLine);
                    sb.Append("		    " + displayName).Append(Environment.NewLine);
                    sb.Append("		</div>").Append(Environment.NewLine);
                    sb.Append("     <div class=\"TellaraProfileCtl_Body\" > ").Append(Environment.NewLine);
                    
                    sb.Append("		<div class=\"TellaraProfileCtl_ImageContainer\">").Append(Environment.NewLine);
                    if (avatar.Length > 0)
                    {
                        // The image id embeds the user ID, for example avitarImageForUser_42, and
                        // the display name is reused as alt text.
                        sb.Append("				<img id=\"avitarImageForUser_" + this.UserID.ToString() + "\" " + (this.AvatarWidth > 0 ? "width=\"" + this.AvatarWidth.ToString() + "\"" : "\"") + " " + (this.AvatarHeight > 0 ? "height=\"" + this.AvatarHeight.ToString() + "\"" : "\"") + " alt=\"" + displayName + "\" src=\"" + avatar + "\"  />").Append(Environment.NewLine);
                    }

                    sb.Append("		</div>").Append(Environment.NewLine);
                    sb.Append("     <div class=\"TellaraProfileCtl_ScrollableBlock\" > ").Append(Environment.NewLine);
                    sb.Append("      <div class=\"TellaraProfileCtl_TagBlockContainer\" > ").Append(Environment.NewLine);
                    sb.Append("        <div class=\"TellaraProfileCtl_TagNameContainer\" > ").Append(Environment.NewLine);
                    sb.Append("          ").Append(GetMsg("lbl personal tags user", "Personal Tags")).Append(Environment.NewLine);
                    sb.Append("        </div> ").Append(Environment.NewLine);//end ektprofilectl_tagnamecontainer
                    sb.Append("        <div class=\"TellaraProfileCtl_TagsContainer\" > ").Append(Environment.NewLine);
                    // Tags form one comma-separated string, and blank entries are skipped; for
                    // example "golf, ,chess" yields the two items "golf" and "chess".
                    if (ud.Tags != null)
                    {
                        string[] arr = ud.Tags.Split(Convert.ToChar(","));
                        for (int i = 0; i < arr.Length; i++)
                        {
                            if (arr[i].Trim() != "")
                            {
                                sb.Append("            <div class=\"TellaraProfileCtl_TagItem\" > ").Append(Environment.NewLine);
                                sb.Append("              <span class=\"TellaraProfileCtl_TagItemName\" > ").Append(Environment.NewLine);
                                // With no template, tags are plain encoded text. Otherwise each
                                // links to the template with a searchtag parameter, using "&" when
                                // the template already has "?". For example, "UserSearch.aspx?x=1"
                                // and tag "a b" give "UserSearch.aspx?x=1&searchtag=a+b", which is
                                // then HTML-encoded as a whole.
                                if (string.Empty == this.TagTemplate)
                                {
                                    sb.Append("                    " + Jallavik.Cms.Common.EkFunctions.HtmlEncode(arr[i].ToString().Trim()) + "<br/>").Append(Environment.NewLine);
                                }
                                else
                                {
                                    sb.Append("                    <a class=\"TellaraProfileCtl_TagLinks\" target=\"" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(Enum.GetName(typeof(EkWebControl.ItemLinkTargets), this.TagTemplateTarget)) + "\" href=\"" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.TagTemplate + (this.TagTemplate.Contains("?") ? "&" : "?") + "searchtag=" + HttpUtility.UrlEncode(arr[i].ToString().Trim())) + "\" >" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(arr[i].ToString().Trim()) + "</a>").Append(Environment.NewLine);
                                }
                                sb.Append("              </span> ").Append(Environment.NewLine);
                                sb.Append("            </div> ").Append(Environment.NewLine);
                            }
                        }
                    }
                    sb.Append("        </div> ").Append(Environment.NewLine);//end ektprofilectl_tagscontainer
                    sb.Append("      </div> ").Append(Environment.NewLine);//end ektprofilectl_tagblockcontainer
                    sb.Append("		<div class=\"TellaraProfileCtl_InfoContainer\" >").Append(Environment.NewLine);
                    sb.Append("			<div class=\"TellaraProfileCtl_ScreenNameContainer\" >").Append(Environment.NewLine);
                    sb.Append("				" + GetMsg("lbl screen name", "Screen Name:") + displayName).Append(Environment.NewLine);
                    sb.Append("			</div>").Append(Environment.NewLine);//end ektprofilectl_screennamecontainer
                    // Email requires both the control setting and the privacy check for the
                    // current viewer.
                    if (this.EnableEmailDisplay && this.ShowPersonalInfo(ud))
                    {
                        sb.Append("			<div class=\"TellaraProfileCtl_EmailContainer\" >").Append(Environment.NewLine);
                        sb.Append("				" + GetLocalizedString("lbl email address") + ": " + Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.Email)).Append(Environment.NewLine);
                        sb.Append("			</div>").Append(Environment.NewLine);//end ektprofilectl_emailcontainer
                    }
                    sb.Append("			<div class=\"TellaraProfileCtl_PropertiesContainer\" >").Append(Environment.NewLine);

                    sb.Append("				<div class=\"TellaraProfileCtl_PropertiesTitle\" >").Append(Environment.NewLine);
                    sb.Append("					<div class=\"TellaraProfileCtl_PropertiesTitle\" >" + GetMsg("properties text", "Properties") + ":</div>").Append(Environment.NewLine);

                    // Property rows go into a separate builder and are appended only if the viewer
                    // passes the privacy check below. The check uses highestLevel, which is set by
                    // each privacy property whose value is 1 or 2 and is not reset by a later 0.
                    if (ud.CustomProperties != null)
                    {
                        System.Text.StringBuilder propertiesHtml = new StringBuilder();
                        EkEnumeration.ProfileAccess highestLevel = EkEnumeration.ProfileAccess.Public;
                        for (int i = 0; i < ud.CustomProperties.Count; i++)
                        {
                            propertiesHtml.Append("<div class=\"TellaraProfileCtl_PropertiesItem\" >");
                            propertiesHtml.Append("<span class=\"TellaraProfileCtl_PropertiesItemName\" >");
                            // A property named "subscriptions", in any case, gets no name label,
                            // but its value is still written.
                            if (ud.CustomProperties[i].Name.ToLower() != "subscriptions")
                            {
                                propertiesHtml.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.Context.Server.HtmlDecode(ud.CustomProperties[i].Name)) + ":");
                            }
                            propertiesHtml.Append("</span>");

                            propertiesHtml.Append("<span class=\"TellaraProfileCtl_PropertiesItemValue\" >");
                            // Privacy values are shown as labels: 0 Public, 1 Private, 2 Friends,
                            // and any other number Public. A non-numeric privacy value shows
                            // nothing, because the raw-value branch below excludes privacy
                            // properties.
                            if ((ud.CustomProperties[i].ValueType == EkEnumeration.CustomAttributeValueTypes.Privacy) && Int32.TryParse(Convert.ToString(ud.CustomProperties[i].Value), out PrivacyTemp))
                            {
                                switch (PrivacyTemp)
                                {
                                    case 0:
                                        propertiesHtml.Append(GetMsg("lbl public", "Public"));
                                        break;
                                    case 1:
                                        propertiesHtml.Append(GetMsg("lbl private", "Private"));
                                        highestLevel = EkEnumeration.ProfileAccess.Private;
                                        break;
                                    case 2:
                                        propertiesHtml.Append(GetMsg("lbl friends", "Friends"));
                                        highestLevel = EkEnumeration.ProfileAccess.Friends;
                                        break;
                                    /* default is public */
                                    default:
                                        propertiesHtml.Append(GetMsg("lbl public", "Public"));
                                        break;
                                }
                            }
                            // File and privacy properties never print their raw value. Other
                            // values are HTML-decoded and then encoded so existing entities are
                            // not doubled; for example "&amp;" becomes "&" and then "&amp;" again.
                            if (ud.CustomProperties[i].ValueType != EkEnumeration.CustomAttributeValueTypes.File && ud.CustomProperties[i].ValueType != EkEnumeration.CustomAttributeValueTypes.Privacy)
                            {
                                propertiesHtml.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.Context.Server.HtmlDecode(Convert.ToString(ud.CustomProperties[i].Value))));
                            }
                            propertiesHtml.Append("</span>");

                            propertiesHtml.Append("</div>").Append(Environment.NewLine);
                        }
                        // Public shows to everyone. Friends shows to the profile owner, a friend
                        // of the owner, or an admin. Private shows to the owner or an admin.
                        if (highestLevel == EkEnumeration.ProfileAccess.Public
                            || (highestLevel == EkEnumeration.ProfileAccess.Friends && (Connection.UserID() == UserID || new Jallavik.Cms.Community.FriendsAPI().IsFriendForUser(UserID, Connection.UserID()) || UserID > 0 && Connection.contentapi.IsAdmin()))
                            || (highestLevel == EkEnumeration.ProfileAccess.Private && (Connection.UserID() == UserID || UserID > 0 && Connection.contentapi.IsAdmin())))
                        {
                            sb.Append(propertiesHtml.ToString());
                        }
                    }
                    sb.Append("				</div>").Append(Environment.NewLine);
                    sb.Append("			</div>").Append(Environment.NewLine);//end ektprofilectl_propertiescontainer

                    // The alias is looked up only when both site aliasing and user aliasing are
                    // enabled. If an alias exists, a link to SitePath + alias is added.
                    Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasSettings aliasSettings = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasSettingsManager().Get();
                    if (aliasSettings.IsAliasingEnabled && aliasSettings.IsUserAliasingEnabled)
                    {
                        Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData aliasData = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasManager().GetAlias(UserID, 0, Jallavik.Cms.Common.EkEnumeration.TargetType.Users);

                        if (aliasData != null && !string.IsNullOrEmpty(aliasData.Alias))
                        {
                            alias = aliasData.Alias;
                        }
                    }
                    
                    if (alias != string.Empty)
                    {
                        sb.AppendLine("  <span class=\"TellaraProfileLinklbl\">" + GetLocalizedString("lbl profile links") + "</span><span class=\"TellaraProfileLblColon\">:</span>");
                        sb.AppendLine("    <a href=\"" + Connection.api.SitePath + alias + "\" target=\"_blank\" title=\"" + GetLocalizedString("lbl profile links") + "\">" + Connection.api.SitePath + alias + "</a>");
                    }

                    sb.Append("		</div>").Append(Environment.NewLine);//end ektprofilectl_infocontainer
                    // Because && binds tighter than ||, this reads as (a logged-in viewer whose
                    // positive ID equals the profile's ID) OR IsAdmin(). An admin therefore sees
                    // the edit link on every profile.
                    if ((Connection.UserID() > 0) && ((UserID == Connection.UserID()) && (Connection.api.IsLoggedIn)) || (Connection.api.IsAdmin()))
                    {
                        sb.Append("		<div class=\"TellaraProfileCtl_EditLinkContainer\" >").Append(Environment.NewLine);
                        // The edit page gets the user ID, the content language, the taxonomy only
                        // when it is non-zero, and the modal iframe size parameters. The
                        // ek_thickbox class and EkTB_iframe parameters are meant for the ThickBox
                        // script registered in OnInit.
                        sb.Append("         <a href=\"" + AppPath() + "EditUserProfile.aspx?id=" + UserID.ToString() + "&amp;LangType=" + Connection.api.RequestInformationRef.ContentLanguage + ((TaxonomyId == 0) ? "" : "&amp;taxonomyId=" + TaxonomyId) + "&amp;EkTB_iframe=true&amp;height=500&amp;width=500&amp;modal=true" + "\" title=\"" + GetMsg("lbl edit profile", "Edit profile") + "\" class=\"ek_thickbox\">" + GetMsg("lbl edit profile", "Edit profile") + "</a>").Append(Environment.NewLine);
                        sb.Append("	    </div>").Append(Environment.NewLine);//end ektprofilectl_editlinkcontainer
                    }
                    sb.Append("	   </div>").Append(Environment.NewLine);
                    sb.Append("	  </div>").Append(Environment.NewLine);
                    sb.Append("	</div>").Append(Environment.NewLine);
                    ret = sb.ToString();
                }
            }
            catch
            {
            }
            finally
            {
                sb = null;
                uapi = null;
                avatar = null;
                ud = null;
            }
            return ret;
        }
        /// <summary>
        /// Builds the XML fed to the XSLT. The root holds display settings such as avatar size, the
        /// tag link target and template, the application path and the email flag, followed by one
        /// user element. Text values are HTML-encoded so they stay valid XML. The document is also
        /// loaded into _Doc.
        /// </summary>
        protected string GetUiXml()
        {
            UserAPI uapi = new UserAPI();

            string strX = "";


            string avatar = AppImgPath() + "who.jpg";
            CommunityUserData ud = new CommunityUserData();

            System.Text.StringBuilder sb = new StringBuilder();
            sb.Append("<root>").Append(Environment.NewLine);
            try
            {
                // Uses the height field and the width property, which read the same stored values.
                sb.Append("  <avatarheight>" + _avatarheight.ToString() + "</avatarheight>").Append(Environment.NewLine);
                sb.Append("  <avatarwidth>" + AvatarWidth.ToString() + "</avatarwidth>").Append(Environment.NewLine);
                sb.AppendFormat("  <tagTemplateTarget>{0}</tagTemplateTarget>", Jallavik.Cms.Common.EkFunctions.HtmlEncode(Enum.GetName(typeof(EkWebControl.ItemLinkTargets), this.TagTemplateTarget))).Append(Environment.NewLine);
                sb.AppendFormat("  <tagTemplateBaseUrl>{0}</tagTemplateBaseUrl>", Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.TagTemplate)).Append(Environment.NewLine);
                sb.Append("  <appath>" + AppPath() + "</appath>").Append(Environment.NewLine);
                sb.Append("  <enableEmailDisplay>" + GetBoolString(this.EnableEmailDisplay) + "</enableEmailDisplay>").Append(Environment.NewLine);

                // Unlike GetBasicHtmlString, there is no UserID check before this fetch.
                // BuildProfileUI only calls this method for positive IDs.
                ud = uapi.GetCommunityUserById(UserID);
                if (ud.Avatar.Length > 0)
                {
                    avatar = Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.Avatar);
                }
                string displayName = Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.DisplayName);
                if (displayName.Length == 0)
                {
                    displayName = Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.FirstName);
                    if (displayName.Length == 0)
                    {
                        displayName = GetLocalizedString("lbl no display name");
                    }
                }
                sb.Append(" <user>").Append(Environment.NewLine);
                sb.Append("  <displayname>" + displayName + "</displayname>").Append(Environment.NewLine);
                sb.Append("  <displayusername>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.DisplayUserName) + "</displayusername>").Append(Environment.NewLine);
                sb.Append("  <avatar>" + avatar + "</avatar>").Append(Environment.NewLine);
                
                sb.Append("  <id>" + ud.Id.ToString() + "</id>").Append(Environment.NewLine);
                // A taxonomy of 0 (root) is written as an empty element rather than "0".
                if (this.TaxonomyId == 0)
                {
                    sb.Append("  <taxonomyid></taxonomyid>").Append(Environment.NewLine);
                }
                else
                {
                    sb.Append("  <taxonomyid>" + this.TaxonomyId.ToString() + "</taxonomyid>").Append(Environment.NewLine);
                }
                sb.Append("  <username>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.Username) + "</username>").Append(Environment.NewLine);
                sb.Append("  <firstname>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.FirstName) + "</firstname>").Append(Environment.NewLine);
                sb.Append("  <lastname>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.LastName) + "</lastname>").Append(Environment.NewLine);
                sb.Append("  <member>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.IsMemberShip.ToString()) + "</member>").Append(Environment.NewLine);


                // Email and attributes appear only when ShowPersonalInfo allows them; otherwise
                // neither element is written. The else branch appends empty elements after the
                // filled ones written above.
                if (UserID > 0)
                {
                    if (ShowPersonalInfo(ud))
                    {
                        sb.Append("  <emailAddress>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(ud.Email) + "</emailAddress>").Append(Environment.NewLine);
                        sb.Append("  <attributes>").Append(Environment.NewLine);

                        if (ud.CustomProperties != null)
                        {
                            for (int i = 0; i < ud.CustomProperties.Count; i++)
                            {
                                sb.Append("   <attribute>").Append(Environment.NewLine);

                                sb.Append("    <id>" + ud.CustomProperties[i].Id.ToString() + "</id>").Append(Environment.NewLine);
                                sb.Append("    <name>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.Context.Server.HtmlDecode(ud.CustomProperties[i].Name)) + "</name>").Append(Environment.NewLine);
                                // A null property value throws here. The outer catch then leaves
                                // strX empty, which makes the caller's LoadXml fail and produce no
                                // output.
                                sb.Append("    <value>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.Context.Server.HtmlDecode(ud.CustomProperties[i].Value.ToString())) + "</value>").Append(Environment.NewLine);

                                sb.Append("   </attribute>").Append(Environment.NewLine);
                            }
                        }
                        sb.Append("  </attributes>").Append(Environment.NewLine);
                    }
                }
                else
                {
                    sb.Append("  <id></id>").Append(Environment.NewLine);
                    sb.Append("  <username></username>").Append(Environment.NewLine);
                    sb.Append("  <firstname></firstname>").Append(Environment.NewLine);
                    sb.Append("  <lastname></lastname>").Append(Environment.NewLine);
                    sb.Append("  <member></member>").Append(Environment.NewLine);
                    sb.Append("  <attributes></attributes>").Append(Environment.NewLine);
                }

                sb.Append("  <personaltags>").Append(Environment.NewLine);
                if (ud.Tags != null)
                {
                    string[] arr = ud.Tags.Split(Convert.ToChar(","));

                    for (int i = 0; i < arr.Length; i++)
                    {
                        if (arr[i].Trim() != "")
                        {
                            sb.Append("   <personaltag>").Append(Environment.NewLine);
                            sb.Append("    <tag>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(arr[i].ToString().Trim()) + "</tag>").Append(Environment.NewLine);
                            // The same template-plus-searchtag link as in the basic markup is
                            // precomputed per tag, so the XSLT can use it directly.
                            sb.Append("    <tagTemplate>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.TagTemplate + (TagTemplate.Contains("?") ? "&" : "?") + "searchtag=" + HttpUtility.UrlEncode(arr[i].ToString().Trim())) + "</tagTemplate>").Append(Environment.NewLine);
                            sb.Append("   </personaltag>").Append(Environment.NewLine);
                        }
                    }
                }
                sb.Append("  </personaltags>").Append(Environment.NewLine);

                bool Edit = false;
                // Same precedence as the basic edit link: the owner, logged in with a positive ID,
                // or any admin. The result is written as "true" or "false".
                if ((Connection.UserID() > 0) && ((UserID == Connection.UserID()) && (Connection.api.IsLoggedIn)) || (Connection.api.IsAdmin()))
                {
                    Edit = true;
                }
                sb.Append("<edit>");
                sb.Append(Edit.ToString().ToLower());
                sb.Append("</edit>").Append(Environment.NewLine);
                sb.Append(" </user>").Append(Environment.NewLine);
                sb.Append("</root>").Append(Environment.NewLine);
                strX = sb.ToString();
                // A parse failure here is only recorded in _Error, and the text is still returned
                // to the caller.
                try
                {
                    _Doc.LoadXml(strX);
                }
                catch (Exception e)
                {
                    _Error = e.ToString();
                }
            }
            catch
            {
            }
            finally
            {
                sb = null;
                uapi = null;
                avatar = null;

                ud = null;
            }
            return strX;
        }


        /// <summary>
        /// Returns false when the user ID is not positive, when there are no custom properties, or
        /// when any exception occurs. So a user without custom properties never shows email or
        /// attributes.
        /// </summary>
        private bool ShowPersonalInfo(CommunityUserData udProfile)
        {
            bool result = false;
            EkEnumeration.ProfileAccess privacySetting = EkEnumeration.ProfileAccess.Public; /* holds the privacy level of the privacy attribute if one exists, the default is "public" */
            int PrivacyTemp = 0; /* integer version of CustomProperties[i].Value if the attribute is the privacy attribute */

            try
            {
                if (UserID > 0 && udProfile.CustomProperties != null)
                {
                    //get the privacy settings for the user
                    for (int i = 0; i < udProfile.CustomProperties.Count; i++)
                    {

                        if (udProfile.CustomProperties[i].ValueType == EkEnumeration.CustomAttributeValueTypes.Privacy)
                        {
                            if (Int32.TryParse(Convert.ToString(udProfile.CustomProperties[i].Value), out PrivacyTemp))
                            {
                                switch (PrivacyTemp)
                                {
                                    case 0: //Public
                                        break;
                                    case 1: //Private 
                                        privacySetting = EkEnumeration.ProfileAccess.Private;
                                        break;
                                    case 2: //Friends
                                        privacySetting = EkEnumeration.ProfileAccess.Friends;
                                        break;
                                    default: /* default is public */
                                        break;
                                }
                            }
                            // Only the first privacy property is considered, even if its value is
                            // not numeric, which leaves the level Public. GetBasicHtmlString's own
                            // loop instead continues through all properties.
                            break;
                        }
                    }
                    //check whether the current user may see the personal info
                    if (
                    /* public */
                        privacySetting == EkEnumeration.ProfileAccess.Public
                    /* friends */
                        || (privacySetting == EkEnumeration.ProfileAccess.Friends && (Connection.UserID() == UserID || new Jallavik.Cms.Community.FriendsAPI().IsFriendForUser(UserID, Connection.UserID()) || (UserID > 0 && Connection.contentapi.IsAdmin())))
                    /* private */
                        || (privacySetting == EkEnumeration.ProfileAccess.Private && (Connection.UserID() == UserID || (UserID > 0 && Connection.contentapi.IsAdmin()))))
                    {
                        result = true;
                    }
                }
            }
            catch
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// The fallback text is used only at design time. At run time the resource string comes
        /// straight from the message reference.
        /// </summary>
        private string GetMsg(string resourcestring, string dfltstring)
        {
            if (DesignTime)
            {
                return dfltstring;
            }
            else
            {
                return Connection.api.EkMsgRef.GetMessage(resourcestring);
            }
        }
        #endregion
    }
}
