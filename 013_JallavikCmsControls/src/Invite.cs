/*
 * Renders an email invitation form and, when that form is posted back, sends the typed addresses
 * to the friends API and renders a per-recipient result list. RenderContents calls Fill, which
 * reads the request URL and query string, builds the output and marks the control clean.
 * BuildOutput calls GetInviteString, which gets an XML document from GetInviteXML and, for the
 * built-in "basic invite" choice, transforms it with the stylesheet text from GetInviteXSL. The
 * _calCustom bag carries the "xslt", "optionalMessageText", "xml" and "xsl" entries between these
 * steps, and _postBack must be set before GetInviteXML runs. The rendered client script marks this
 * control's own postback by filling the hidden field that ThisControlPostedBack checks.
 */
using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Drawing;
using System.Text;
using System.Xml;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Xml.Xsl;
using Microsoft.VisualBasic;
using Jallavik.Cms;
using Jallavik.Cms.DataIO;
using C = Jallavik.Cms.Community;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Web part that draws its markup from an XML document and an XSLT, both built in this class.
    /// The appearance properties below are overridden with getters that return fixed values and are
    /// hidden from the designer, so reads ignore whatever was assigned.
    /// </summary>
    public class Invite : EkXsltWebPart
    {
        /// <summary>
        /// Backing value for DisplayXslt. The text "basic invite", in any letter case, selects the
        /// stylesheet built by GetInviteXSL; any other value makes BuildOutput replace Text with
        /// the base GetDisplayString result.
        /// </summary>
        private string XslFileName = string.Empty;
        /// <summary>
        /// Prefix of the placeholder text that BuildOutput shows at design time, followed by the
        /// control ID.
        /// </summary>
        protected string _controlname = "InviteControl";
        /// <summary>
        /// Read only by ToString. Wrap returns its input unchanged, so both branches there yield
        /// Text.
        /// </summary>
        private bool _WrapMe;
        /// <summary>
        /// Named-attribute bag passed by ref between the build steps. "xslt" selects the
        /// stylesheet, "optionalMessageText" feeds the XML config, and "xml" and "xsl" hold the
        /// generated documents for BuildOutput and CreateXml to load.
        /// </summary>
        private CustomAttributeList _calCustom;
        private string _displaymode;
        /// <summary>
        /// Filled from the URL server variable by GetMode at run time and then passed on to
        /// GetInviteString.
        /// </summary>
        private string _urlpath;
        /// <summary>
        /// Replaced by the request's QueryString collection in GetMode, so after a run-time Fill it
        /// refers to the request's own collection.
        /// </summary>
        private NameValueCollection _urlparams;
        /// <summary>
        /// User ID returned by GetUserID only when not at design time and not logged in. Nothing in
        /// this file sets it after the constructor, so that path yields 0, which GetInviteXML
        /// treats as not logged in.
        /// </summary>
        private long _userid;
        /// <summary>
        /// Cache for AppImgPath. An empty or null value makes the next call look the path up again.
        /// </summary>
        private string _imgPath;
        private string _stylesheet;
        /// <summary>
        /// Default text for the optional-message textarea. It is paired with
        /// _optionalMessageInitialized so that the localized default is fetched only once.
        /// </summary>
        private string _optionalMessageText;
        /// <summary>
        /// False until the getter has loaded the localized default or the setter has stored a
        /// value. After the setter runs, even an empty assigned string is kept and not replaced by
        /// the localized default.
        /// </summary>
        private bool _optionalMessageInitialized;
        /// <summary>
        /// Copied into the request's UserMessageId when invitations are sent.
        /// </summary>
        private long _friendMessageId;
        /// <summary>
        /// Copied into the request's NonuserMessageId when invitations are sent.
        /// </summary>
        private long _inviteMessageId;
        /// <summary>
        /// Set to true by BuildOutput when ThisControlPostedBack reports that this control's own
        /// form was submitted. GetInviteXML reads it to choose between the send-and-report path and
        /// the blank form.
        /// </summary>
        private bool _postBack;

        /// <summary>
        /// Sets every field to a neutral start value. Stylesheet is assigned through its property,
        /// so "Community.css" gets the csslib prefix from AppCssPath when the application path can
        /// be found. If that lookup fails, AppPath catches the error and the plain file name is
        /// kept.
        /// </summary>
        public Invite()
        {
            base.DisplayXslt = "Basic Invite";
            _WrapMe = true;
            _calCustom = new Jallavik.Cms.CustomAttributeList();
            _displaymode = string.Empty;
            _urlpath = string.Empty;
            _urlparams = new NameValueCollection();
            _userid = 0;
            _imgPath = string.Empty;
            Stylesheet = "Community.css";
            _optionalMessageText = string.Empty;
            _optionalMessageInitialized = false;
            // Clears the cached application path so that AppPath looks it up again on its first
            // use.
            _appPath = string.Empty;
            _friendMessageId = 0;
            _inviteMessageId = 0;
            _postBack = false;
        }

        /// <summary>
        /// Name of the stylesheet used for rendering. It is compared case-insensitively against
        /// "basic invite" in BuildOutput and GetInviteString.
        /// </summary>
        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("The Xslt to use to render the control. (optional)")]
        [System.ComponentModel.TypeConverter(typeof(XsltInviteTypeConverter))]
        [System.ComponentModel.DefaultValue("Basic Invite")]
        public override string DisplayXslt
        {
            get
            {
                return XslFileName;
            }
            set
            {
                // Assigning the current value again does nothing, so it does not mark the control
                // dirty and does not trigger another design-time fill.
                if (XslFileName != value)
                {
                    SetDirty();
                    this.DisplayXsltDirty = true;
                    XslFileName = value;
                    // The comparison is lower-cased and trimmed, but the stored value is prefixed
                    // untrimmed. For example, "invite.xsl" becomes AppPath() + "xslt/invite.xsl"
                    // at run time. At design time AppXslPath returns an empty string, so the name
                    // stays bare.
                    if ("invite.xsl" == XslFileName.ToLowerInvariant().Trim())
                    {
                        XslFileName = AppXslPath() + XslFileName;
                    }
                    // Runs after the new name is stored, so the design-time refresh uses the
                    // updated value.
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Default text shown in the optional-message textarea of the form. BuildOutput copies it
        /// into the "optionalMessageText" entry, and GetInviteXML escapes it into
        /// defaultOptionalMsg.
        /// </summary>
        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("This is the default text that will be shown in the optional-message textarea, which can be edited by users.")]
        [System.ComponentModel.TypeConverter(typeof(string))]
        [System.ComponentModel.DefaultValue("Hello, I am sending you this email because I would like you to join me at this website.")]
        public string OptionalMessageText
        {
            get
            {
                // Loads the localized default lazily on the first read rather than in the
                // constructor. The connection's message source may not be usable at construction
                // time, and GetLocalizedString falls back to the key text itself.
                if (!_optionalMessageInitialized)
                {
                    _optionalMessageText = GetLocalizedString("default friend invite optional text");
                    _optionalMessageInitialized = true;
                }
                return _optionalMessageText;
            }
            set
            {
                SetDirty();
                _optionalMessageText = value;
                // Marks the value as initialized so that a later read does not overwrite an
                // explicit value, even an empty one, with the localized default.
                _optionalMessageInitialized = true;
                DesignTimeFill();
            }
        }

        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("This is the default stylesheet used to style the appearance of the control.")]
        [System.ComponentModel.TypeConverter(typeof(string))]
        [System.ComponentModel.DefaultValue("Community.css")]
        public string Stylesheet
        {
            get
            {
                return _stylesheet;
            }
            set
            {
                _stylesheet = value;
                // The assigned value must not be null, because ToLower is called on it directly.
                if ("community.css" == _stylesheet.ToLower().Trim())
                {
                    _stylesheet = AppCssPath() + _stylesheet;
                }
                SetDirty();
            }
        }

        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("The ID of the message to send in the link section of the friend request email (defined in the workarea), if zero then uses the default message.")]
        [System.ComponentModel.TypeConverter(typeof(int))]
        [System.ComponentModel.DefaultValue("0")]
        public long FriendMessageId
        {
            get
            {
                return _friendMessageId;
            }
            set
            {
                this._friendMessageId = value;
                SetDirty();
            }
        }

        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("The ID of the message to send in the link section of the invite email (defined in the workarea), if zero then uses the default message.")]
        [System.ComponentModel.TypeConverter(typeof(int))]
        [System.ComponentModel.DefaultValue("0")]
        public long InviteMessageId
        {
            get
            {
                return _inviteMessageId;
            }
            set
            {
                this._inviteMessageId = value;
                SetDirty();
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override Color BorderColor
        {
            get
            {
                return System.Drawing.Color.Black;
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override string AccessKey
        {
            get
            {
                return null;
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override Color BackColor
        {
            get
            {
                return System.Drawing.Color.Black;
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.BorderStyle BorderStyle
        {
            get
            {
                return System.Web.UI.WebControls.BorderStyle.Solid;
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.Unit BorderWidth
        {
            get
            {
                return System.Web.UI.WebControls.Unit.Empty;
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public string CatalogIconImageUrl
        {
            get
            {
                return "";
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.FontInfo Font
        {
            get
            {
                // Always returns null, so any code reading Font on this control must handle a null
                // result.
                return null;
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override Color ForeColor
        {
            get
            {
                return System.Drawing.Color.Black;
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.Unit Height
        {
            get
            {
                return System.Web.UI.WebControls.Unit.Empty;
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.Unit Width
        {
            get
            {
                return System.Web.UI.WebControls.Unit.Empty;
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public string Title
        {
            get
            {
                return "";
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public string TitleIconImageUrl
        {
            get
            {
                return "";
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public string TitleUrl
        {
            get
            {
                return "";
            }
        }

        #region Code

        /// <summary>
        /// Gets UserID
        /// </summary>
        protected long UserID
        {
            get
            {
                return GetUserID();
            }
        }

        /// <summary>
        /// Returns 1 at design time so that the designer preview renders the logged-in form. At run
        /// time it returns the logged-in user's ID, or otherwise _userid, which is 0 unless
        /// changed. GetInviteXML turns any value of 0 or less into the notLoggedIn mode.
        /// </summary>
        private long GetUserID()
        {
            if (DesignTime)
            {
                return 1;
            }
            if (IsLoggedIn)
            {
                return loggedInUserID;
            }
            return _userid;
        }
        #endregion

        #region Setup
        /// <summary>
        /// Returns the application's image path, cached in _imgPath after the first successful
        /// lookup. It returns an empty string at design time or if the API cast or lookup throws,
        /// and it retries on the next call while the cache is empty.
        /// </summary>
        protected string AppImgPath()
        {
            string result = string.Empty;

            try
            {
                if (!DesignTime)
                {
                    if (string.Empty == _imgPath || _imgPath == null)
                    {
                        _imgPath = ((CommonApi)Connection.api).AppImgPath;
                    }
                    result = _imgPath;
                }
            }
            catch { }
            return result;
        }

        /// <summary>
        /// Same caching scheme as AppImgPath, applied to the application root path. AppXslPath,
        /// AppCssPath and the [[ekapppath]] placeholder all depend on it, so an empty result makes
        /// each of them produce unprefixed paths.
        /// </summary>
        protected string AppPath()
        {
            string result = string.Empty;

            try
            {
                if (!DesignTime)
                {
                    if (string.Empty == _appPath || _appPath == null)
                    {
                        _appPath = ((CommonApi)Connection.api).AppPath;
                    }
                    result = _appPath;
                }
            }
            catch { }
            return result;
        }

        /// <summary>
        /// Appends "xslt/" to the application path. For example, an AppPath of "/app/" gives
        /// "/app/xslt/". At design time, or when AppPath yields empty, the result is an empty
        /// string or just "xslt/".
        /// </summary>
        protected string AppXslPath()
        {
            string result = string.Empty;

            try
            {
                if (!DesignTime)
                {
                    result = AppPath() + "xslt/";
                }
            }
            catch { }
            return result;
        }

        /// <summary>
        /// Appends "csslib/" to the application path in the same way. The Stylesheet setter uses it
        /// to turn "Community.css" into a full link.
        /// </summary>
        protected string AppCssPath()
        {
            string result = string.Empty;

            try
            {
                if (!DesignTime)
                {
                    result = AppPath() + "csslib/";
                }
            }
            catch { }
            return result;
        }

        protected void ReadAll()
        {
        }

        /// <summary>
        /// Refreshes the output when the control is dirty and CallBackCheck passes. If the
        /// collaboration feature is not licensed, it stores the locked message instead: in Text at
        /// design time, in _Error at run time. In that case it marks the control not dirty, so
        /// later calls skip the build.
        /// </summary>
        public override void Fill()
        {
            if (!Connection.IsFeatureEnable(DataIO.LicenseManager.Feature.Collaboration, RunTime))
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
            // GetMode must run before BuildOutput because it supplies the URL path and query
            // parameters that BuildOutput passes to GetInviteString. SetClean then keeps repeat
            // calls in the same request from rebuilding.
            if (Dirty && CallBackCheck())
            {
                GetMode();
                // Counts how many times this control has actually built its output.
                _FillCount += 1;
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }

        /// <summary>
        /// Returns the HTML unchanged. The generated markup already carries its own outer div, so
        /// no extra wrapper is added.
        /// </summary>
        public override string Wrap(string Html)
        {
            return Html;
        }

        /// <summary>
        /// Renders the output built by Fill. If Text was empty beforehand, it clears Text
        /// afterwards, so the next render builds fresh output instead of reusing this request's
        /// markup. Any exception writes ErrorNotice in place of the markup and keeps the full
        /// exception text in _Error.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                bool bTextIsEmpty = false;

                if (Text.Trim() == string.Empty)
                {
                    bTextIsEmpty = true;
                }
                Fill();
                // Writes nothing when the control is hidden or the built text is blank, but still
                // lets the base class render its own contents.
                if ((!Hide) && (Text.Trim().Length > 0))
                {
                    writer.Write(Wrap(Text));
                }
                if (bTextIsEmpty)
                {
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (System.Exception e)
            {
                writer.Write(ErrorNotice);
                _Error = e.ToString();
            }
        }

        /// <summary>
        /// At design time it shows a placeholder. At run time it builds Text only when Text is
        /// blank, so text set earlier is kept as it is. The steps are: link the stylesheet, record
        /// the xslt choice, detect this control's postback, build and transform the XML, load the
        /// XML and XSLT documents, re-render for a custom XSLT, and replace the placeholders.
        /// </summary>
        protected override void BuildOutput()
        {
            if (DesignTime)
            {
                Text = DesignTimeParse(_controlname + "[Invite ID=" + this.ID + "]");
            }
            else
            {
                if (Text.Trim() == string.Empty)
                {
                    try
                    {
                        string sUrl = string.Empty;

                        if (DesignTime == false)
                        {
                            // Adds the stylesheet link to the page head on each run-time build.
                            AddCssLink();

                            // Set basic data to CustomParams:
                            sUrl = ((CommonApi)this.Connection.api).AppPath;
                            string testXslt = this.DisplayXslt.ToLowerInvariant();
                            // Only the built-in choice writes the "xslt" entry. Without that entry
                            // GetInviteString returns the raw XML unchanged, and the custom-XSLT
                            // branch further down produces the final markup.
                            if (testXslt == "basic invite")
                            {
                                if (!_calCustom["xslt"].DoesAtrributeExist)
                                {
                                    _calCustom.Add("xslt");
                                }
                                _calCustom["xslt"].Value = this.DisplayXslt;
                            }
                        }
                        else
                        {
                            if (this.DisplayXslt.ToLowerInvariant() == "basic invite")
                            {
                                if (!_calCustom["xslt"].DoesAtrributeExist)
                                {
                                    _calCustom.Add("xslt");
                                }
                                _calCustom["xslt"].Value = this.DisplayXslt;
                            }
                        }
                        // On this control's own postback it sets _postBack so that GetInviteXML
                        // sends invitations and reports the results. Otherwise it stores the
                        // default optional text for the form. On a postback that entry is not
                        // refreshed, so defaultOptionalMsg is empty unless an earlier build by
                        // this same instance set it.
                        if (this.ThisControlPostedBack())
                        {
                            _postBack = true;
                        }
                        else
                        {
                            if (!_calCustom["optionalMessageText"].DoesAtrributeExist)
                            {
                                _calCustom.Add("optionalMessageText");
                            }
                            _calCustom["optionalMessageText"].Value = this.OptionalMessageText;
                        }

                        // Get XML & XSLT & necessary data:
                        this.Text = this.GetInviteString(this.GetUserID().ToString(), this.ClientID, _displaymode, _urlpath, _urlparams, ref _calCustom);
                        // Loads the generated XML and XSLT into _Doc and _XsltDoc. Each load has
                        // its own empty catch, so malformed or empty text leaves the previous
                        // document in place and the build continues.
                        if (!this.DesignTime)
                        {
                            try
                            {
                                string sXml = string.Empty;
                                if (_calCustom["xml"].DoesAtrributeExist)
                                {
                                    sXml = _calCustom["xml"].Value.ToString();
                                }
                                if (sXml.Trim().Length > 0)
                                {
                                    _Doc.LoadXml(sXml);
                                }
                            }
                            catch { }

                            try
                            {
                                string sXslt = string.Empty;
                                if (_calCustom["xsl"].DoesAtrributeExist)
                                {
                                    sXslt = _calCustom["xsl"].Value.ToString();
                                }
                                if (sXslt.Trim().Length > 0)
                                {
                                    _XsltDoc.LoadXml(sXslt);
                                }
                            }
                            catch { }

                            // Custom xslt: Must transform custom xML using custom xSLT:
                            if (this.DisplayXslt.ToLowerInvariant() != "basic invite")
                            {
                                // For a custom stylesheet, replaces the text from GetInviteString
                                // with the base GetDisplayString result, which is built after the
                                // documents above have been loaded.
                                this.Text = GetDisplayString();
                            }
                        }
                        else
                        {
                            // Custom xslt: Must transform xML using custom xSLT:
                            if (this.DesignTime && this.DisplayXslt.ToLower() != "basic invite")
                            {
                                this.Text = GetDisplayString();
                            }
                        }
                        // The placeholders are replaced after any transform, so they work in both
                        // built-in and custom markup. For example, "[[ekkey]]" becomes the
                        // control's ClientID, such as "ctl00_Invite1".
                        this.Text = this.Text.Replace("[[ekuserid]]", this.UserID.ToString());
                        this.Text = this.Text.Replace("[[ekkey]]", this.ClientID);
                        this.Text = this.Text.Replace("[[ekapppath]]", AppPath());
                        this.Text = this.Text.Replace("[[ekimgpath]]", AppImgPath());
                    }
                    catch (System.Exception e)
                    {
                        // Any failure in the build replaces Text with the parsed error text and
                        // keeps the exception details in _Error.
                        this.Text = DesignTimeParse("error occured");
                        this._Error = e.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Both branches return the same text, because Wrap is the identity.
        /// </summary>
        public override string ToString()
        {
            if (this._WrapMe)
            {
                return Wrap(this.Text);
            }
            else
            {
                return this.Text;
            }
        }

        /// <summary>
        /// Builds _Doc only while it is empty. Fill may run the whole build, which leaves the
        /// generated XML in the "xml" entry. If no XML exists, LoadXml("") throws an XmlException,
        /// which is kept in _Error, and _Doc stays empty.
        /// </summary>
        protected override void CreateXml()
        {
            if (_Doc.InnerXml == "")
            {
                Fill();
                try
                {
                    string sXml = string.Empty;
                    if (_calCustom["xml"].DoesAtrributeExist)
                    {
                        sXml = _calCustom["xml"].Value.ToString();
                    }
                    _Doc.LoadXml(sXml);
                }
                catch (System.Exception e)
                {
                    _Error = e.ToString();
                }
            }
        }

        /// <summary>
        /// The getter builds the XML on demand through CreateXml, so reading XmlDoc can trigger a
        /// full Fill and send invitations during a postback. The setter marks the control dirty so
        /// the next Fill rebuilds.
        /// </summary>
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                CreateXml();
                return _Doc;
            }
            set
            {
                SetDirty();
                _Doc = value;
            }
        }
        #endregion

        #region Invite
        /// <summary>
        /// Reads the request's URL server variable and query string at run time. At design time
        /// there is no request, so the constructor defaults are kept.
        /// </summary>
        private void GetMode()
        {
            if (!DesignTime)
            {
                _urlpath = Context.Request.ServerVariables["URL"];
                _urlparams = Context.Request.QueryString;
            }
        }

        /// <summary>
        /// Returns true only on a page postback where the hidden field "&lt;ClientID&gt;_inviteHdn"
        /// is non-empty. The form renders that field empty and SendInviteMsg sets it to '1' just
        /// before submitting. A postback caused by some other control therefore leaves this control
        /// on its blank form. For example, ClientID "ctl00_Invite1" reads the field
        /// "ctl00_Invite1_inviteHdn".
        /// </summary>
        private bool ThisControlPostedBack()
        {
            bool bRetVal = false;
            if (this.Page.IsPostBack)
            {
                if ((this.Page.Request.Form[this.ClientID + "_inviteHdn"] != null) && (this.Page.Request.Form[this.ClientID + "_inviteHdn"].ToString() != ""))
                {
                    bRetVal = true;
                }
            }
            return bRetVal;
        }

        /// <summary>
        /// Adds a stylesheet link to the page head. This requires the page to have a server-side
        /// header and a stylesheet name other than empty; otherwise the new link is dropped.
        /// </summary>
        protected void AddCssLink()
        {
            HtmlLink cssFile = new HtmlLink();
            if ((this.Page != null) && (this.Page.Header != null) && (_stylesheet != string.Empty))
            {
                cssFile.Href = _stylesheet;
                cssFile.Attributes["type"] = "text/css";
                cssFile.Attributes["rel"] = "stylesheet";
                this.Page.Header.Controls.Add(cssFile);
            }
        }

        /// <summary>
        /// Gets the XML from GetInviteXML, then transforms it with the built-in stylesheet when the
        /// "xslt" entry says "basic invite". It stores the stylesheet text in "xsl" for
        /// BuildOutput. Without an "xslt" entry the raw XML is returned. On any exception the
        /// message goes to _Error, and whatever sResult held, possibly an empty string, is
        /// returned.
        /// </summary>
        private string GetInviteString(string scUserID, string scClientID, string ShowMode, string urlpath, NameValueCollection urlparams, ref Jallavik.Cms.CustomAttributeList CustomParams)
        {
            string sRetVal = null;
            string sResult = "";
            long lUserID = 0;
            string sXml = "";
            string sXslt = "";
            try
            {
                if (scUserID != null)
                {
                    // A missing or non-numeric ID leaves lUserID at 0. That value is passed on
                    // only to GetInviteXSL.
                    long.TryParse(scUserID, out lUserID);
                }

                sXml = GetInviteXML(scUserID, scClientID, ShowMode, urlpath, urlparams, ref CustomParams);

                // Get XSLT, if desired:
                if (CustomParams["xslt"].DoesAtrributeExist)
                {
                    string testXslt = CustomParams["xslt"].Value.ToString();
                    if ("basic invite" == testXslt.ToLowerInvariant())
                    {
                        sXslt = GetInviteXSL(lUserID, scClientID);
                    }

                    // Transform the XML using the selected XSLT:
                    sResult = Jallavik.Cms.EkXml.XSLTransform(sXml, sXslt, false, false, (XsltArgumentList)null, true, (XmlResolver)null);
                    // Keeps the stylesheet text so that BuildOutput can load it into _XsltDoc
                    // after the transform.
                    if (!CustomParams["xsl"].DoesAtrributeExist)
                    {
                        CustomParams.Add("xsl");
                    }
                    CustomParams["xsl"].Value = sXslt;
                }
                else
                {
                    sResult = sXml;
                }
            }
            catch (System.Exception ex)
            {
                this._Error = ex.ToString();
            }
            finally
            {
                sRetVal = sResult;
            }

            return sRetVal;
        }

        /// <summary>
        /// Builds the XML that the stylesheet renders. The root is &lt;result&gt; with config and
        /// titlebar sections. A logged-in user also gets either the form sections (baseUI) or, on
        /// this control's postback, the send results (responseUI); everyone else gets only the
        /// config and titlebar. The finished XML is returned and also stored in the "xml" entry.
        /// </summary>
        private string GetInviteXML(string scUserID, string scClientID, string ShowMode, string urlpath, NameValueCollection urlparams, ref Jallavik.Cms.CustomAttributeList CustomParams)
        {
            string sRetVal = null;
            System.Text.StringBuilder sbOutput = new System.Text.StringBuilder();
            Jallavik.Cms.Community.FriendsAPI myFriendsApi = null;
            string sEmailAddress = "";
            string[] sEmailAddressArray;
            string sMessage = "";
            int i = 0;
            int iCount = 0;
            string sInfo = "";
            Collection<Jallavik.Cms.Community.Invitation> invitations = null;
            bool IsLoggedIn = false;
            long userMessageId = 0;
            long nonuserMessageId = 0;
            Jallavik.Cms.Common.InvitationSendRequestData requestData = null;
            string errorMessage = "";
            long lUserId = 0;

            try
            {
                // current-user's data:
                requestData = new Jallavik.Cms.Common.InvitationSendRequestData();
                // Logged-in status comes from the ID string passed in, not from the base property,
                // which this local variable hides. Any value of 0 or below, or one that does not
                // parse, selects notLoggedIn.
                if (long.TryParse(scUserID, out lUserId))
                {
                    IsLoggedIn = (0 < lUserId);
                }

                //get request form vafriables
                sEmailAddress = (this.Page.Request.Form[this.ClientID + "_inviteEmailAddress"] != null) ? (this.Page.Request.Form[this.ClientID + "_inviteEmailAddress"]) : (string.Empty);
                sMessage = (this.Page.Request.Form[this.ClientID + "_inviteMessage"] != null) ? (this.Page.Request.Form[this.ClientID + "_inviteMessage"]) : (string.Empty);


                sbOutput.Append("<?xml version=\"1.0\" encoding=\"utf-8\" ?>" + Environment.NewLine);
                sbOutput.Append("<result>" + Environment.NewLine);
                sbOutput.Append("    <config>" + Environment.NewLine);
                if (IsLoggedIn)
                {
                    // responseUI and baseUI are the mode names that GetInviteXSL tests. Any other
                    // value falls through to baseUI there.
                    sbOutput.Append("        <displayMode>" + (this._postBack ? "responseUI" : "baseUI") + "</displayMode>" + Environment.NewLine);
                }
                else
                {
                    sbOutput.Append("        <displayMode>notLoggedIn</displayMode>" + Environment.NewLine);
                }
                sbOutput.Append("        <uniqueId>" + scClientID + "</uniqueId>" + Environment.NewLine);
                sbOutput.Append("        <imagePath>" + AppImgPath() + "</imagePath>" + Environment.NewLine);
                sbOutput.Append("        <sentInvitationMsg>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl was sent an invitation") + "</sentInvitationMsg>" + Environment.NewLine);
                sbOutput.Append("        <alreadyUserMsg>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl already a site user - sent friend request") + "</alreadyUserMsg>" + Environment.NewLine);
                // The optional text is escaped because users can edit it. For example, "Tom &
                // Jerry" becomes "Tom &amp; Jerry", so the XML stays well-formed.
                sbOutput.Append("        <defaultOptionalMsg>" + (CustomParams["optionalMessageText"].DoesAtrributeExist ? (System.Security.SecurityElement.Escape(Convert.ToString(CustomParams["optionalMessageText"].Value))) : ("")) + "</defaultOptionalMsg>" + Environment.NewLine);
                sbOutput.Append("    </config>" + Environment.NewLine);

                sbOutput.Append("    <titlebar>" + Environment.NewLine);
                sbOutput.Append("        <itemEnabled>true</itemEnabled>" + Environment.NewLine);
                sbOutput.Append("        <itemText>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl invite people") + "</itemText>" + Environment.NewLine);
                sbOutput.Append("        <itemImage></itemImage>" + Environment.NewLine);
                sbOutput.Append("    </titlebar>" + Environment.NewLine);

                // Only logged-in users get body sections. For anonymous users the document ends
                // after the titlebar, and the notLoggedIn template shows a fixed notice.
                if (IsLoggedIn)
                {
                    if (_postBack)
                    {
                        if (sEmailAddress.Length > 0)
                        {
                            //swap these characters for some semi-colon delimiting
                            sEmailAddress = sEmailAddress.Replace("\r\n", ";");
                            sEmailAddress = sEmailAddress.Replace("\n", ";");
                            sEmailAddress = sEmailAddress.Replace("\r", ";");
                            sEmailAddress = sEmailAddress.Replace("\t", ";");
                            sEmailAddress = sEmailAddress.Replace("'", ";");
                            sEmailAddress = sEmailAddress.Replace("\"", ";");
                            sEmailAddress = sEmailAddress.Replace(" ", ";").Replace(",", ";").Replace("|", ";");

                            sEmailAddressArray = sEmailAddress.Split(new string[] { ";" }, StringSplitOptions.RemoveEmptyEntries);
                            for (i = 0; i <= sEmailAddressArray.Length - 1; i++)
                            {
                                // Entries are added untrimmed, and duplicates are not removed
                                // here. The client script removes duplicates before submitting.
                                // iCount counts the addresses added.
                                if (sEmailAddressArray[i].Trim().Length > 0)
                                {
                                    iCount += 1;
                                    requestData.EmailAddresses.Add(sEmailAddressArray[i]);
                                }
                            }
                        }

                        //if any good ones were found, send them to the API to be sent out
                        if (requestData.EmailAddresses.Count > 0)
                        {
                            // Sends all addresses in one request. The message IDs and the user's
                            // optional text from the form go along with them.
                            myFriendsApi = new Jallavik.Cms.Community.FriendsAPI();
                            try
                            {
                                userMessageId = _friendMessageId;
                                nonuserMessageId = _inviteMessageId;
                                requestData.UserMessageId = userMessageId;
                                requestData.NonuserMessageId = nonuserMessageId;
                                requestData.OptionalText = sMessage;
                                invitations = myFriendsApi.InviteUsers(requestData);
                                if (invitations.Count > 0)
                                {
                                    int newUserCount = 0;
                                    foreach (Jallavik.Cms.Community.Invitation invitation in invitations)
                                    {
                                        // Counts only invitations that reached a non-user without
                                        // errors. If at least one did, the "invitations were sent"
                                        // text is used; otherwise, for example when every
                                        // recipient was already a user or every send failed, the
                                        // colleague message is used.
                                        if ((invitation.Errors.Count == 0) && (!invitation.Recipient.IsUser))
                                        {
                                            newUserCount += 1;
                                        }
                                    }
                                    if (newUserCount > 0)
                                    {
                                        sInfo = ((CommonApi)Connection.api).EkMsgRef.GetMessage("invitations were sent");
                                    }
                                    else
                                    {
                                        sInfo = ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl colleague invitations sent");
                                    }
                                }
                                else
                                {
                                    // An empty result collection from the API gets this fixed
                                    // English text rather than a localized message.
                                    sInfo = "Error in invitation system: Unknown cause";
                                }
                            }
                            catch (System.Exception ex)
                            {
                                sInfo = "Error in invitation system: " + ex.Message;
                            }
                            finally
                            {
                                // Makes sure the collection is never null, so the items loop below
                                // runs even after the API call throws.
                                if (invitations == null)
                                {
                                    invitations = new Collection<C.Invitation>();
                                }
                            }
                        }
                        else
                        {
                            // No usable address was posted, so the response shows the
                            // email-required message and an empty items list.
                            sInfo = ((CommonApi)Connection.api).EkMsgRef.GetMessage("msg email req");
                            invitations = new Collection<C.Invitation>();
                        }

                        sbOutput.Append("    <background>" + Environment.NewLine);
                        sbOutput.Append("        <itemImage></itemImage>" + Environment.NewLine);
                        sbOutput.Append("    </background>" + Environment.NewLine);
                        sbOutput.Append("    <info>" + Environment.NewLine);
                        sbOutput.Append("        <itemEnabled>true</itemEnabled>" + Environment.NewLine);
                        sbOutput.Append("        <itemText>" + System.Security.SecurityElement.Escape(sInfo) + "</itemText>" + Environment.NewLine);
                        sbOutput.Append("        <itemImage></itemImage>" + Environment.NewLine);
                        sbOutput.Append("    </info>" + Environment.NewLine);

                        sbOutput.Append("    <items>" + Environment.NewLine);
                        // Writes one item for each invitation. Error messages are joined with no
                        // separator; for example, errors "A" and "B" become "AB". The email,
                        // userId and isUser elements appear only when a recipient is present.
                        // isUser is lower-cased to "true" or "false" because the item template
                        // compares it with 'true'.
                        foreach (Jallavik.Cms.Community.Invitation invitation in invitations)
                        {
                            sbOutput.Append("    <item>" + Environment.NewLine);
                            sbOutput.Append("    <id>" + (invitation.Id.ToString()) + "</id>" + Environment.NewLine);
                            if (invitation.Errors.Count > 0)
                            {
                                errorMessage = "";
                                for (i = 0; i <= invitation.Errors.Count - 1; i++)
                                {
                                    errorMessage += invitation.Errors[i];
                                }
                                sbOutput.Append("    <errorMsg>" + System.Security.SecurityElement.Escape(errorMessage) + "</errorMsg>" + Environment.NewLine);
                            }
                            if (invitation.Recipient != null)
                            {
                                sbOutput.Append("    <email>" + System.Security.SecurityElement.Escape(invitation.Recipient.Email) + "</email>" + Environment.NewLine);
                                sbOutput.Append("    <userId>" + (invitation.Recipient.UserId.ToString()) + "</userId>" + Environment.NewLine);
                                sbOutput.Append("    <isUser>" + (invitation.Recipient.IsUser.ToString().ToLower()) + "</isUser>" + Environment.NewLine);
                            }
                            sbOutput.Append("    </item>" + Environment.NewLine);
                        }
                        sbOutput.Append("    </items>" + Environment.NewLine);
                    }
                    else
                    {
                        // Form sections for the first visit. The columns and rows values, 30 and
                        // 5, are the textarea sizes the stylesheet reads.
                        sbOutput.Append("    <background>" + Environment.NewLine);
                        sbOutput.Append("        <itemImage></itemImage>" + Environment.NewLine);
                        sbOutput.Append("    </background>" + Environment.NewLine);
                        sbOutput.Append("    <info>" + Environment.NewLine);
                        sbOutput.Append("        <itemEnabled>true</itemEnabled>" + Environment.NewLine);
                        sbOutput.Append("        <itemText>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl invite colleague") + "</itemText>" + Environment.NewLine);
                        sbOutput.Append("        <itemImage></itemImage>" + Environment.NewLine);
                        sbOutput.Append("    </info>" + Environment.NewLine);

                        sbOutput.Append("    <emails>" + Environment.NewLine);
                        sbOutput.Append("        <itemText>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl recipient email addresses") + "</itemText>" + Environment.NewLine);
                        sbOutput.Append("        <itemImage></itemImage>" + Environment.NewLine);
                        sbOutput.Append("        <columns>30</columns>" + Environment.NewLine);
                        sbOutput.Append("        <rows>5</rows>" + Environment.NewLine);
                        sbOutput.Append("    </emails>" + Environment.NewLine);

                        sbOutput.Append("    <message>" + Environment.NewLine);
                        sbOutput.Append("        <itemEnabled>true</itemEnabled>" + Environment.NewLine);
                        sbOutput.Append("        <itemText>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl optional message") + "</itemText>" + Environment.NewLine);
                        sbOutput.Append("        <itemImage></itemImage>" + Environment.NewLine);
                        sbOutput.Append("        <columns>30</columns>" + Environment.NewLine);
                        sbOutput.Append("        <rows>5</rows>" + Environment.NewLine);
                        sbOutput.Append("    </message>" + Environment.NewLine);

                        sbOutput.Append("    <button>" + Environment.NewLine);
                        sbOutput.Append("        <itemText>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("btn send invitations") + "</itemText>" + Environment.NewLine);
                        sbOutput.Append("        <itemImage></itemImage>" + Environment.NewLine);
                        sbOutput.Append("    </button>" + Environment.NewLine);
                    }
                }
                // Stores the finished XML in the "xml" entry, where BuildOutput and CreateXml look
                // for it. If an exception happens earlier, this line is skipped: the entry keeps
                // its old value, and the partial text built so far is still returned from finally.
                sbOutput.Append("</result>" + Environment.NewLine);
                if (!CustomParams["xml"].DoesAtrributeExist)
                {
                    CustomParams.Add("xml");
                }
                CustomParams["xml"].Value = sbOutput.ToString();
            }
            catch (Exception ex)
            {
                this._Error = ex.ToString();
            }
            finally
            {
                sRetVal = sbOutput.ToString();
                sbOutput = null;
            }

            return sRetVal;
        }

        /// <summary>
        /// Builds an XSLT 1.0 stylesheet as text. The root template picks a mode from
        /// /result/config/displayMode: baseUI is the form, responseUI is the result list, and
        /// notLoggedIn is a fixed notice; anything else gets baseUI. Localized labels and alert
        /// texts are inserted when the text is built, so they are fixed in the stylesheet rather
        /// than read from the XML.
        /// </summary>
        private string GetInviteXSL(long userID, string scClientID)
        {
            string sRetVal = null;
            System.Text.StringBuilder sbOutput = new System.Text.StringBuilder();

            try
            {
                sbOutput.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>" + Environment.NewLine);
                sbOutput.Append("<xsl:stylesheet version=\"1.0\" xmlns:xsl=\"http://www.w3.org/1999/XSL/Transform\">" + Environment.NewLine);
                sbOutput.Append("<xsl:output method=\"xml\" indent=\"no\"/>" + Environment.NewLine);
                sbOutput.Append("<xsl:variable name=\"imgPath\" select=\"/result/config/imagePath\"/>" + Environment.NewLine);
                sbOutput.Append("<xsl:variable name=\"uniqueId\" select=\"/result/config/uniqueId\"/>" + Environment.NewLine);
                sbOutput.Append("<xsl:variable name=\"defaultOptionalMsg\" select=\"/result/config/defaultOptionalMsg\"/>" + Environment.NewLine);
                sbOutput.Append("<xsl:template match=\"/\">" + Environment.NewLine);
                sbOutput.Append("<xsl:choose>" + Environment.NewLine);
                sbOutput.Append("<xsl:when test=\"/result/config/displayMode='baseUI'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:apply-templates select=\"/result\" mode=\"baseUI\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:when>" + Environment.NewLine);
                sbOutput.Append("<xsl:when test=\"/result/config/displayMode='responseUI'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:apply-templates select=\"/result\" mode=\"responseUI\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:when>" + Environment.NewLine);
                sbOutput.Append("<xsl:when test=\"/result/config/displayMode='notLoggedIn'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:apply-templates select=\"/result\" mode=\"notLoggedIn\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:when>" + Environment.NewLine);
                sbOutput.Append("<xsl:otherwise>" + Environment.NewLine);
                sbOutput.Append("<xsl:apply-templates select=\"/result\" mode=\"baseUI\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:otherwise>" + Environment.NewLine);
                sbOutput.Append("</xsl:choose>" + Environment.NewLine);
                sbOutput.Append("</xsl:template>" + Environment.NewLine);
                sbOutput.Append("<xsl:template match=\"/result\" mode=\"baseUI\">" + Environment.NewLine);
                sbOutput.Append("<div class=\"TellaraInviteCtl\">" + Environment.NewLine);
                // In XPath 1.0 the > comparison turns '0' into a number, so the style attribute is
                // added only when the image name is non-blank. The same test guards every optional
                // image below.
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(background/itemImage)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"style\">" + Environment.NewLine);
                sbOutput.Append("background-image: url(<xsl:value-of select=\"$imgPath\"/><xsl:value-of select=\"background/itemImage\"/>);" + Environment.NewLine);
                sbOutput.Append("</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);

                // XPath 1.0 compares a string with true() by turning the string into a boolean.
                // Any non-blank itemEnabled therefore shows the section, and only an empty or
                // missing element hides it.
                sbOutput.Append("<xsl:if test=\"normalize-space(titlebar/itemEnabled)=true()\">" + Environment.NewLine);
                sbOutput.Append("<h2 class=\"TellaraInviteCtl_HeaderBar\">" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(titlebar/itemText)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:value-of select=\"titlebar/itemText\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(titlebar/itemImage)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<img alt=\"invite title image\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"src\"><xsl:value-of select=\"$imgPath\"/><xsl:value-of select=\"titlebar/itemImage\"/></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</img>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("</h2>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);

                sbOutput.Append("<div class=\"TellaraInviteCtl_body\">" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"normalize-space(info/itemEnabled)=true()\">" + Environment.NewLine);
                sbOutput.Append("<h3 class=\"TellaraInviteCtl_infoContainer\">" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(info/itemText)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:value-of select=\"info/itemText\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(info/itemImage)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<img alt=\"invite info image\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"src\"><xsl:value-of select=\"$imgPath\"/><xsl:value-of select=\"info/itemImage\"/></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</img>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("</h3>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);

                sbOutput.Append("<div class=\"TellaraInviteCtl_addressContainer\">" + Environment.NewLine);
                sbOutput.Append("<div class=\"TellaraInviteCtl_addressInfo\">" + Environment.NewLine);
                // The label's for attribute and the textarea's id share the ClientID prefix, so
                // each control on a page labels its own field.
                sbOutput.Append("<label class=\"TellaraInviteCtl_addressTitleContainer\"><xsl:attribute name=\"for\"><xsl:value-of select=\"$uniqueId\"/>_inviteEmailAddress</xsl:attribute>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl recipient email addresses") + "</label>" + Environment.NewLine);
                sbOutput.Append("<span class=\"TellaraInviteCtl_addressHelpLink\">" + Environment.NewLine);
                sbOutput.Append("<a href=\"#\" onclick=\"return false;\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("generic help") + Environment.NewLine);
                sbOutput.Append("</a>" + Environment.NewLine);
                sbOutput.Append("</span>" + Environment.NewLine);
                sbOutput.Append("<div class=\"TellaraInviteCtl_addressHelpContainer\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"id\"><xsl:value-of select=\"$uniqueId\" />_inviteEmailAddressHelp</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append(((CommonApi)Connection.api).EkMsgRef.GetMessage("seperate addresses using commas etc") + Environment.NewLine);
                sbOutput.Append("</div>" + Environment.NewLine);
                sbOutput.Append("</div>" + Environment.NewLine);
                // Focus runs InitInviteTextArea, which empties the field once. SendInviteMsg
                // refuses to send until that has happened, so an address list that was never
                // focused counts as not entered.
                sbOutput.Append("<textarea onfocus=\"InitInviteTextArea(this);\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"id\"><xsl:value-of select=\"$uniqueId\"/>_inviteEmailAddress</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"name\"><xsl:value-of select=\"$uniqueId\"/>_inviteEmailAddress</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"cols\"><xsl:value-of select=\"emails/columns\"/><xsl:if test=\"string-length(normalize-space(message/columns)) = '0'\">30</xsl:if></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"rows\"><xsl:value-of select=\"emails/rows\"/><xsl:if test=\"string-length(normalize-space(message/rows)) = '0'\">30</xsl:if></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:text></xsl:text>" + Environment.NewLine);
                sbOutput.Append("</textarea>" + Environment.NewLine);
                sbOutput.Append("</div>" + Environment.NewLine);

                sbOutput.Append("<xsl:if test=\"normalize-space(message/itemEnabled)=true()\">" + Environment.NewLine);
                sbOutput.Append("<div class=\"TellaraInviteCtl_messageContainer\">" + Environment.NewLine);
                sbOutput.Append("<label class=\"TellaraInviteCtl_messageTitleContainer\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"for\"><xsl:value-of select=\"$uniqueId\"/>_inviteMessage</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(message/itemText)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:value-of select=\"message/itemText\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(message/itemImage)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<img alt=\"invite message image\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"src\"><xsl:value-of select=\"$imgPath\"/><xsl:value-of select=\"message/itemImage\"/></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</img>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("</label>" + Environment.NewLine);
                // The message textarea is pre-filled with defaultOptionalMsg. Its name,
                // "<ClientID>_inviteMessage", is the form key that GetInviteXML reads as the
                // optional text.
                sbOutput.Append("<textarea>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"id\"><xsl:value-of select=\"$uniqueId\"/>_inviteMessage</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"name\"><xsl:value-of select=\"$uniqueId\"/>_inviteMessage</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"cols\"><xsl:value-of select=\"message/columns\"/><xsl:if test=\"string-length(normalize-space(message/columns)) = '0'\">30</xsl:if></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"rows\"><xsl:value-of select=\"message/rows\"/><xsl:if test=\"string-length(normalize-space(message/rows)) = '0'\">30</xsl:if></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:value-of select=\"$defaultOptionalMsg\"/>" + Environment.NewLine);
                sbOutput.Append("</textarea>" + Environment.NewLine);
                sbOutput.Append("</div>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);

                sbOutput.Append("<div class=\"TellaraInviteCtl_sendButtonContainer\">" + Environment.NewLine);
                // The id and name written here are replaced by the xsl:attribute lines, which add
                // the ClientID prefix. SendInviteMsg relies on that prefix. The type is "image"
                // when button/itemImage is set and "button" otherwise, so a plain button does not
                // submit the form by itself.
                sbOutput.Append("<input id=\"inviteSendBtn\" name=\"inviteSendBtn\" value=\"Send Invitations\" onclick=\"return(SendInviteMsg(this));\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"id\"><xsl:value-of select=\"$uniqueId\"/>_inviteSendBtn</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"name\"><xsl:value-of select=\"$uniqueId\"/>_inviteSendBtn</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:choose>" + Environment.NewLine);
                sbOutput.Append("<xsl:when test=\"string-length(normalize-space(button/itemImage)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"type\">image</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"src\"><xsl:value-of select=\"$imgPath\"/><xsl:value-of select=\"button/itemImage\"/></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</xsl:when>" + Environment.NewLine);
                sbOutput.Append("<xsl:otherwise>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"type\">button</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</xsl:otherwise>" + Environment.NewLine);
                sbOutput.Append("</xsl:choose>" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(button/itemText)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"value\"><xsl:value-of select=\"button/itemText\"/></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("</input>" + Environment.NewLine);
                sbOutput.Append("</div>" + Environment.NewLine);
                sbOutput.Append("</div>" + Environment.NewLine);

                // Hidden field that is rendered empty. Only SendInviteMsg fills it, and that marks
                // the next postback as this control's.
                sbOutput.Append("<input type=\"hidden\" value=\"\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"id\"><xsl:value-of select=\"$uniqueId\"/>_inviteHdn</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"name\"><xsl:value-of select=\"$uniqueId\"/>_inviteHdn</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</input>" + Environment.NewLine);

                sbOutput.Append("            <script language=\"javascript\" type=\"text/javascript\">" + Environment.NewLine);
                // disable-output-escaping, together with CDATA, writes the script raw, so
                // characters such as && and < reach the browser unescaped.
                sbOutput.Append("                <xsl:text disable-output-escaping=\"yes\">" + Environment.NewLine);
                sbOutput.Append("                    <![CDATA[" + Environment.NewLine);
                sbOutput.Append("                    <!--" + Environment.NewLine);
                // Takes the ClientID prefix from the button id; for example,
                // "ctl00_Invite1_inviteSendBtn" gives "ctl00_Invite1". It then cleans and
                // validates the addresses, requiring the cleaned list to be under 100 characters.
                // Next it sets the hidden field, writes the cleaned list back, adds invid=<prefix>
                // to the first form's action with '?' or '&', and submits. Each failed check shows
                // a localized alert and returns false.
                sbOutput.Append("                    function SendInviteMsg(btnObj){" + Environment.NewLine);
                sbOutput.Append("                    var uniqueId = btnObj.id.substr(0, btnObj.id.indexOf('_inviteSendBtn'));" + Environment.NewLine);
                sbOutput.Append("                    var emailObj = document.getElementById(uniqueId + '_inviteEmailAddress');" + Environment.NewLine);
                sbOutput.Append("                        if (emailObj.inviteInitialized && (emailObj.value.length > 0)){" + Environment.NewLine);
                sbOutput.Append("                            var email = InviteCleanEmails(emailObj.value);" + Environment.NewLine);
                sbOutput.Append("                            if (email.length < 100) {" + Environment.NewLine);
                sbOutput.Append("                                if (InviteValidateEmail(email)) {" + Environment.NewLine);
                sbOutput.Append("                                    var hdnObj = document.getElementById(uniqueId + '_inviteHdn');" + Environment.NewLine);
                sbOutput.Append("                                    hdnObj.value = '1'; // this validates action for server..." + Environment.NewLine);
                sbOutput.Append("                                     var act = document.forms[0].action;" + Environment.NewLine);
                // The form is submitted only when it has an action. In either case the function
                // returns true after validation passes.
                sbOutput.Append("                                     if (act){" + Environment.NewLine);
                sbOutput.Append("                                        if (act.indexOf('?') > 0){" + Environment.NewLine);
                sbOutput.Append("                                            act += '&invid=' + uniqueId;" + Environment.NewLine);
                sbOutput.Append("                                         }" + Environment.NewLine);
                sbOutput.Append("                                         else{" + Environment.NewLine);
                sbOutput.Append("                                            act += '?invid=' + uniqueId;" + Environment.NewLine);
                sbOutput.Append("                                         }" + Environment.NewLine);
                sbOutput.Append("                                        emailObj.value = email;" + Environment.NewLine);
                sbOutput.Append("                                         document.forms[0].action = act;" + Environment.NewLine);
                sbOutput.Append("                                         document.forms[0].submit();" + Environment.NewLine);
                sbOutput.Append("                                     }" + Environment.NewLine);
                sbOutput.Append("                                    return (true);" + Environment.NewLine);
                sbOutput.Append("                                }" + Environment.NewLine);
                sbOutput.Append("                                else{ " + Environment.NewLine);
                sbOutput.Append("                                    alert('" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("error: faulty email address") + "');" + Environment.NewLine);
                sbOutput.Append("                                    return (false);" + Environment.NewLine);
                sbOutput.Append("                                }" + Environment.NewLine);
                sbOutput.Append("                            }" + Environment.NewLine);
                sbOutput.Append("                            else{ " + Environment.NewLine);
                sbOutput.Append("                                alert('" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("error: email address long") + "');" + Environment.NewLine);
                sbOutput.Append("                                return (false);" + Environment.NewLine);
                sbOutput.Append("                            }" + Environment.NewLine);
                sbOutput.Append("                        }" + Environment.NewLine);
                sbOutput.Append("                        else {" + Environment.NewLine);
                sbOutput.Append("                            alert('" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("msg email req") + "');" + Environment.NewLine);
                sbOutput.Append("                            return (false);" + Environment.NewLine);
                sbOutput.Append("                        }" + Environment.NewLine);
                sbOutput.Append("                    }" + Environment.NewLine);
                sbOutput.Append("                    " + Environment.NewLine);
                // Clears the textarea on its first focus and sets the inviteInitialized property
                // on the element, so later focuses keep what the user typed.
                sbOutput.Append("                    function InitInviteTextArea(taObj){" + Environment.NewLine);
                sbOutput.Append("                        if (!taObj.inviteInitialized){" + Environment.NewLine);
                sbOutput.Append("                            taObj.inviteInitialized = true;" + Environment.NewLine);
                sbOutput.Append("                        taObj.value = '';" + Environment.NewLine);
                sbOutput.Append("                        }" + Environment.NewLine);
                sbOutput.Append("                }" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                sbOutput.Append("                function InviteCleanEmails(emails){" + Environment.NewLine);
                sbOutput.Append("                    var result = emails;" + Environment.NewLine);
                sbOutput.Append("                    var delim = ';';" + Environment.NewLine);
                sbOutput.Append("                    var idx = 0;" + Environment.NewLine);
                sbOutput.Append("                    var emailAdd;" + Environment.NewLine);
                // The doubled backslashes in the C# text reach the script as the JavaScript
                // escapes for newline and single quote.
                sbOutput.Append("                    result = InviteReplaceAll(result, '\\n', delim); // NewLine" + Environment.NewLine);
                sbOutput.Append("                    result = InviteReplaceAll(result, '\\'', delim);" + Environment.NewLine);
                sbOutput.Append("                    result = InviteReplaceAll(result, String.fromCharCode(13, 10), delim); // <CR>" + Environment.NewLine);
                sbOutput.Append("                    result = InviteReplaceAll(result, String.fromCharCode(13), delim); // <CR>" + Environment.NewLine);
                sbOutput.Append("                    result = InviteReplaceAll(result, String.fromCharCode(10), delim); // <LF>" + Environment.NewLine);
                sbOutput.Append("                    result = InviteReplaceAll(result, String.fromCharCode(9), delim); // <Tab>" + Environment.NewLine);
                sbOutput.Append("                    result = InviteReplaceAll(result, '|', delim);" + Environment.NewLine);
                sbOutput.Append("                    result = InviteReplaceAll(result, '\"', delim);" + Environment.NewLine);
                sbOutput.Append("                    result = InviteReplaceAll(result, ',', delim);" + Environment.NewLine);
                sbOutput.Append("                    result = InviteReplaceAll(result, ' ', delim);" + Environment.NewLine);
                sbOutput.Append("                    " + Environment.NewLine);
                sbOutput.Append("                    // Remove repeating-delimiters:" + Environment.NewLine);
                // InviteReplaceAll repeats the replacement, so a run such as ";;;" shrinks to ";;"
                // and then to ";".
                sbOutput.Append("                    result = InviteReplaceAll(result, delim + delim, delim);" + Environment.NewLine);
                sbOutput.Append("                    " + Environment.NewLine);
                sbOutput.Append("                    // Remove delimiter at the very beginning, if it exists:" + Environment.NewLine);
                sbOutput.Append("                    if ((result.length > 0) && (delim == result.substr(0, 1))){" + Environment.NewLine);
                sbOutput.Append("                        result = result.substr(1);" + Environment.NewLine);
                sbOutput.Append("                    }" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                sbOutput.Append("                    // Remove any trailing delimiter:" + Environment.NewLine);
                sbOutput.Append("                    if (result.length && (delim == result.substr(result.length - 1))){" + Environment.NewLine);
                sbOutput.Append("                        result = result.substr(0, result.length - 1);" + Environment.NewLine);
                sbOutput.Append("                    }" + Environment.NewLine);
                sbOutput.Append("                    " + Environment.NewLine);
                sbOutput.Append("                    // Remove duplicates:" + Environment.NewLine);
                sbOutput.Append("                    var emailArray = result.split(';');" + Environment.NewLine);
                sbOutput.Append("                    result = '';" + Environment.NewLine);
                sbOutput.Append("                    for (var idxOuter = 0; idxOuter < emailArray.length; idxOuter++){" + Environment.NewLine);
                sbOutput.Append("                        var dupeFound = false;" + Environment.NewLine);
                sbOutput.Append("                        for (var idxInner = idxOuter + 1; idxInner < emailArray.length; idxInner++){" + Environment.NewLine);
                sbOutput.Append("                            if (emailArray[idxOuter] == emailArray[idxInner]){" + Environment.NewLine);
                sbOutput.Append("                                dupeFound = true;" + Environment.NewLine);
                sbOutput.Append("                                break;" + Environment.NewLine);
                sbOutput.Append("                            }" + Environment.NewLine);
                sbOutput.Append("                        }" + Environment.NewLine);
                sbOutput.Append("                        if (!dupeFound){" + Environment.NewLine);
                sbOutput.Append("                            if (result.length){" + Environment.NewLine);
                sbOutput.Append("                                result += delim;" + Environment.NewLine);
                sbOutput.Append("                            }" + Environment.NewLine);
                sbOutput.Append("                            result += emailArray[idxOuter];" + Environment.NewLine);
                sbOutput.Append("                        }" + Environment.NewLine);
                sbOutput.Append("                    }" + Environment.NewLine);
                sbOutput.Append("                    " + Environment.NewLine);
                sbOutput.Append("                    return (result);" + Environment.NewLine);
                sbOutput.Append("                }" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                // String.replace with a string pattern replaces only the first match, so the loop
                // repeats until no match remains. An empty origVal skips the loop. Callers must
                // not pass a newVal that contains origVal, or the loop never ends.
                sbOutput.Append("                function InviteReplaceAll(text, origVal, newVal){" + Environment.NewLine);
                sbOutput.Append("                    var result = text;" + Environment.NewLine);
                sbOutput.Append("                    var flag = (origVal.length > 0);" + Environment.NewLine);
                sbOutput.Append("                    while (flag){" + Environment.NewLine);
                sbOutput.Append("                        result = result.replace(origVal, newVal);" + Environment.NewLine);
                sbOutput.Append("                        flag = (result.indexOf(origVal) >= 0);" + Environment.NewLine);
                sbOutput.Append("                    }" + Environment.NewLine);
                sbOutput.Append("                    return (result);" + Environment.NewLine);
                sbOutput.Append("                    }" + Environment.NewLine);
                sbOutput.Append("                    " + Environment.NewLine);
                // Returns true only when at least one non-empty entry exists and every non-empty
                // entry passes InviteIsEmail. An empty list returns false.
                sbOutput.Append("                function InviteValidateEmail(emails){" + Environment.NewLine);
                sbOutput.Append("                    var result = false;" + Environment.NewLine);
                sbOutput.Append("                    var idx = 0;" + Environment.NewLine);
                sbOutput.Append("                    var emailAdd;" + Environment.NewLine);
                sbOutput.Append("                    var emailArray = emails.split(';');" + Environment.NewLine);
                sbOutput.Append("                    for (idx=0; idx < emailArray.length; idx++){" + Environment.NewLine);
                sbOutput.Append("                        emailAdd = emailArray[idx].replace(' ', '').replace(';', '');" + Environment.NewLine);
                sbOutput.Append("                        if (emailAdd.length > 0){" + Environment.NewLine);
                sbOutput.Append("                            if (!InviteIsEmail(emailAdd)){" + Environment.NewLine);
                sbOutput.Append("                                result = false;" + Environment.NewLine);
                sbOutput.Append("                                break;" + Environment.NewLine);
                sbOutput.Append("                            }" + Environment.NewLine);
                sbOutput.Append("                            else {" + Environment.NewLine);
                sbOutput.Append("                                result = true;" + Environment.NewLine);
                sbOutput.Append("                            }" + Environment.NewLine);
                sbOutput.Append("                        }" + Environment.NewLine);
                sbOutput.Append("                    }" + Environment.NewLine);
                sbOutput.Append("                    return (result);" + Environment.NewLine);
                sbOutput.Append("                }" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                sbOutput.Append("                function InviteIsEmail(strData) {" + Environment.NewLine);
                sbOutput.Append("                    var    iCtr,jCtr,sLength,atPos,cs,cTemp;" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                sbOutput.Append("                    if (InviteIsEmpty(strData))" + Environment.NewLine);
                sbOutput.Append("                        if (isEmail.arguments.length == 1)" + Environment.NewLine);
                sbOutput.Append("                            return false;" + Environment.NewLine);
                sbOutput.Append("                        else" + Environment.NewLine);
                sbOutput.Append("                            return (isEmail.arguments[1] == true);" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                sbOutput.Append("                         " + Environment.NewLine);
                sbOutput.Append("                    if (InviteIsWhitespace(strData))" + Environment.NewLine);
                sbOutput.Append("                        return false;" + Environment.NewLine);
                sbOutput.Append("                         " + Environment.NewLine);
                sbOutput.Append("                    iCtr = 1;" + Environment.NewLine);
                sbOutput.Append("                    sLength = strData.length;" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                sbOutput.Append("                    iCtr = strData.indexOf('@');" + Environment.NewLine);
                sbOutput.Append("                    atPos = iCtr;" + Environment.NewLine);
                sbOutput.Append("                         " + Environment.NewLine);
                sbOutput.Append("                    if ( iCtr < 0 )" + Environment.NewLine);
                sbOutput.Append("                        return false;" + Environment.NewLine);
                sbOutput.Append("                    else " + Environment.NewLine);
                sbOutput.Append("                        iCtr+=2;" + Environment.NewLine);
                sbOutput.Append("                    " + Environment.NewLine);
                sbOutput.Append("                    iCtr = strData.lastIndexOf('.');" + Environment.NewLine);
                sbOutput.Append("                    if ( iCtr < 0 )" + Environment.NewLine);
                sbOutput.Append("                        return false;" + Environment.NewLine);
                sbOutput.Append("                    else " + Environment.NewLine);
                sbOutput.Append("                        iCtr++;            " + Environment.NewLine);
                sbOutput.Append("                             " + Environment.NewLine);
                sbOutput.Append("                    if (iCtr > sLength)" + Environment.NewLine);
                sbOutput.Append("                        return false;" + Environment.NewLine);
                sbOutput.Append("                            " + Environment.NewLine);
                sbOutput.Append("                    cTemp    = '';" + Environment.NewLine);
                sbOutput.Append("                    cs        = '';" + Environment.NewLine);
                sbOutput.Append("                    for(jCtr = atPos+1; jCtr < strData.length; jCtr++) {" + Environment.NewLine);
                sbOutput.Append("                        cTemp = strData.charAt(jCtr);" + Environment.NewLine);
                sbOutput.Append("                        if( (cTemp != '.') && (cTemp != '-') )" + Environment.NewLine);
                sbOutput.Append("                            cs += cTemp;" + Environment.NewLine);
                sbOutput.Append("                    }" + Environment.NewLine);
                sbOutput.Append("                            " + Environment.NewLine);
                sbOutput.Append("                    iCtr = strData.lastIndexOf( ' ' );" + Environment.NewLine);
                sbOutput.Append("                    if ( iCtr > 0 )" + Environment.NewLine);
                sbOutput.Append("                        return false;" + Environment.NewLine);
                sbOutput.Append("                    else " + Environment.NewLine);
                sbOutput.Append("                        iCtr++;    " + Environment.NewLine);
                sbOutput.Append("                    for(i=0;i<strData.length;i++)" + Environment.NewLine);
                sbOutput.Append("                    {" + Environment.NewLine);
                sbOutput.Append("                        cTemp = strData.charAt(i);" + Environment.NewLine);
                sbOutput.Append("                        if((cTemp=='?')||(cTemp=='(')||(cTemp==')')||(cTemp=='=')||(cTemp=='+')||(cTemp=='~')||(cTemp=='`')||(cTemp=='!')||(cTemp=='#')||(cTemp=='$')||(cTemp=='%')||(cTemp=='^')||(cTemp=='&')||(cTemp=='*'))" + Environment.NewLine);
                sbOutput.Append("                        {" + Environment.NewLine);
                sbOutput.Append("                            return false;" + Environment.NewLine);
                sbOutput.Append("                        }" + Environment.NewLine);
                sbOutput.Append("                    }" + Environment.NewLine);
                sbOutput.Append("                    return true;" + Environment.NewLine);
                sbOutput.Append("                }" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                // Empty means null or zero length. Both InviteIsEmail and InviteIsWhitespace check
                // this first.
                sbOutput.Append("                function InviteIsEmpty(strData) {" + Environment.NewLine);
                sbOutput.Append("                    return ((strData == null) || (strData.length == 0));" + Environment.NewLine);
                sbOutput.Append("                }" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                // Characters counted as blank: spaces, newline and carriage return.
                sbOutput.Append("                var InviteWhitespace = '     \\n\\r';" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                // Returns true for an empty value or one made only of InviteWhitespace characters.
                // It returns false at the first other character.
                sbOutput.Append("                function InviteIsWhitespace(strData) {" + Environment.NewLine);
                sbOutput.Append("                    var iCtr,cTemp;" + Environment.NewLine);
                sbOutput.Append("                    if (InviteIsEmpty(strData))" + Environment.NewLine);
                sbOutput.Append("                        return true;" + Environment.NewLine);
                sbOutput.Append("                    for (iCtr = 0; iCtr < strData.length; iCtr++) { " + Environment.NewLine);
                sbOutput.Append("                        var cTemp = strData.charAt(iCtr);" + Environment.NewLine);
                sbOutput.Append("                        if (InviteWhitespace.indexOf(cTemp) == -1)" + Environment.NewLine);
                sbOutput.Append("                            return false;" + Environment.NewLine);
                sbOutput.Append("                    }" + Environment.NewLine);
                sbOutput.Append("                    return true;" + Environment.NewLine);
                sbOutput.Append("                }" + Environment.NewLine);
                sbOutput.Append("                " + Environment.NewLine);
                sbOutput.Append("                    //-->" + Environment.NewLine);
                sbOutput.Append("                    ]]>" + Environment.NewLine);
                sbOutput.Append("                </xsl:text>" + Environment.NewLine);
                sbOutput.Append("" + Environment.NewLine);
                sbOutput.Append("            </script>" + Environment.NewLine);
                sbOutput.Append("</div>" + Environment.NewLine);
                sbOutput.Append("</xsl:template>" + Environment.NewLine);

                // Result view: the header, the info text that holds the send summary, and one list
                // entry for each invitation. apply-templates on items lets the built-in template
                // pass through to the items/item template below. Unlike baseUI, this view contains
                // no form or hidden field, so submitting the page again does not resend.
                sbOutput.Append("<xsl:template match=\"/result\" mode=\"responseUI\">" + Environment.NewLine);
                sbOutput.Append("<div class=\"TellaraInviteCtl\">" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(background/itemImage)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"style\">background-image: url(<xsl:value-of select=\"$imgPath\"/><xsl:value-of select=\"background/itemImage\"/>);</xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);

                sbOutput.Append("<xsl:if test=\"normalize-space(titlebar/itemEnabled)=true()\">" + Environment.NewLine);
                sbOutput.Append("<h2 class=\"TellaraInviteCtl_HeaderBar\">" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(titlebar/itemText)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:value-of select=\"titlebar/itemText\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(titlebar/itemImage)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<img alt=\"invite title image\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"src\"><xsl:value-of select=\"$imgPath\"/><xsl:value-of select=\"titlebar/itemImage\"/></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</img>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("</h2>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);

                sbOutput.Append("<div class=\"TellaraInviteCtl_body\">" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"normalize-space(info/itemEnabled)=true()\">" + Environment.NewLine);
                sbOutput.Append("<div class=\"TellaraInviteCtl_infoContainer\">" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(info/itemText)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<xsl:value-of select=\"info/itemText\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"string-length(normalize-space(info/itemImage)) &gt; '0'\">" + Environment.NewLine);
                sbOutput.Append("<img alt=\"invite info image\">" + Environment.NewLine);
                sbOutput.Append("<xsl:attribute name=\"src\"><xsl:value-of select=\"$imgPath\"/><xsl:value-of select=\"info/itemImage\"/></xsl:attribute>" + Environment.NewLine);
                sbOutput.Append("</img>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("</div>" + Environment.NewLine);
                sbOutput.Append("<ul>" + Environment.NewLine);
                sbOutput.Append("<xsl:apply-templates select=\"items\"/>" + Environment.NewLine);
                sbOutput.Append("</ul>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("</div>" + Environment.NewLine);
                sbOutput.Append("</div>" + Environment.NewLine);
                sbOutput.Append("</xsl:template>" + Environment.NewLine);

                // Shows the recipient email, then either the joined error text in an ekError span
                // or a status message. When isUser is 'true' the status is the already-a-user
                // message; otherwise it is the invitation-sent message. &#160; keeps a space
                // between the email and the status.
                sbOutput.Append("<xsl:template match=\"items/item\">" + Environment.NewLine);
                sbOutput.Append("<li>" + Environment.NewLine);
                sbOutput.Append("<xsl:if test=\"(email) and not(email='')\">" + Environment.NewLine);
                sbOutput.Append("<xsl:value-of select=\"email\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:if>" + Environment.NewLine);
                sbOutput.Append("<xsl:choose>" + Environment.NewLine);
                sbOutput.Append("<xsl:when test=\"(errorMsg) and not(errorMsg='')\">" + Environment.NewLine);
                sbOutput.Append("<span class=\"ekError\"><xsl:value-of select=\"errorMsg\"/></span>" + Environment.NewLine);
                sbOutput.Append("</xsl:when>" + Environment.NewLine);
                sbOutput.Append("<xsl:otherwise>" + Environment.NewLine);
                sbOutput.Append("<xsl:choose>" + Environment.NewLine);
                sbOutput.Append("<xsl:when test=\"'true'=isUser\">&#160;<xsl:value-of select=\"/result/config/alreadyUserMsg\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:when>" + Environment.NewLine);
                sbOutput.Append("<xsl:otherwise>&#160;<xsl:value-of select=\"/result/config/sentInvitationMsg\"/>" + Environment.NewLine);
                sbOutput.Append("</xsl:otherwise>" + Environment.NewLine);
                sbOutput.Append("</xsl:choose>" + Environment.NewLine);
                sbOutput.Append("</xsl:otherwise>" + Environment.NewLine);
                sbOutput.Append("</xsl:choose>" + Environment.NewLine);
                sbOutput.Append("</li>" + Environment.NewLine);
                sbOutput.Append("</xsl:template>" + Environment.NewLine);

                // Anonymous users see only this fixed English notice, not a localized message.
                sbOutput.Append("<xsl:template match=\"/result\" mode=\"notLoggedIn\">" + Environment.NewLine);
                sbOutput.Append("<b>You must be logged in to use this!</b>" + Environment.NewLine);
                sbOutput.Append("</xsl:template>" + Environment.NewLine);
                sbOutput.Append("</xsl:stylesheet>" + Environment.NewLine);
                sbOutput.Append("" + Environment.NewLine);
            }
            catch (Exception ex)
            {
                this._Error = ex.ToString();
            }
            finally
            {
                // Returns whatever text was built, even if an exception stopped the build partway.
                // The error itself is kept in _Error.
                sRetVal = sbOutput.ToString();
                sbOutput = null;
            }

            return sRetVal;
        }
        #endregion

        /// <summary>
        /// Looks up a message key. At run time it uses the API message reference, and at design
        /// time the connection's LocalizeString. If the API or its message reference is null, or
        /// the lookup throws, the key text itself is returned; for example, "default friend invite
        /// optional text" is returned unchanged.
        /// </summary>
        protected string GetLocalizedString(string msg)
        {
            string sResult = msg;

            try
            {
                if (!DesignTime)
                {
                    if (this.Connection.api != null)
                    {
                        if (((Jallavik.Cms.CommonApi)this.Connection.api).EkMsgRef != null)
                        {
                            sResult = ((Jallavik.Cms.CommonApi)this.Connection.api).EkMsgRef.GetMessage(msg);
                        }
                    }
                }
                else
                {
                    sResult = Connection.LocalizeString(msg);
                }
            }
            catch
            {
                sResult = msg;
            }

            return sResult;
        }
    }
}
