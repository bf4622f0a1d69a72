/*
 * Base web part that the CMS display controls derive from. It holds a lazily created CmsConnection
 * and uses it to resolve the content language, localize resource keys, check login state and read
 * request settings. It also registers the shared scripts and style sheets, builds item links and
 * DMS menu markup, handles login redirects, filters logging by LogLevel, and exposes cache and
 * query-string helpers. At run time OnInit registers the page-level resources and reads the
 * preview flag, then calls Fill when DoInitFill is true. Language and Hide changes call SetDirty,
 * and at design time they also call DesignTimeFill to refresh. Rendering picks the wrapper element
 * from WrapTag and can leave that element out entirely.
 */
namespace Jallavik.Cms.Controls
{
    #region Using

    using System;
    using System.Collections.Specialized;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Diagnostics;
    using System.Drawing.Design;
    using System.IO;
    using System.Reflection;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.Design;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Xml;
    using CmsApi = Jallavik.Cms.CommonApi;
    using CommonData = Jallavik.Cms.Common;
    using ConfigurationManager = System.Configuration.ConfigurationManager;
    using Jallavik.Cms;
    using Jallavik.Cms.Analytics;
    using Jallavik.Cms.API;
    using ManagedStyleSheet = Jallavik.Cms.API.Css.ManagedStyleSheet;
    using BrowserTarget = Jallavik.Cms.API.Css.BrowserTarget;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.UI.CommonUI;
    using Jallavik.Cms.User;
    using TelerikWeb = Jallavik.Telerik.WebControls;
    using Enum = System.Enum;

    #endregion

    #region attributes

    // Markup the designer inserts when the control is dropped from the toolbox; the {0}
    // placeholder is replaced with the registered tag prefix.
    [ToolboxData("<{0}:EkWebControl runat=server></{0}:EkWebControl>")]
    #endregion
    public abstract partial class EkWebControl : WebPart
    {
        #region WebPart members to be added to all WebPart.

        public enum DisplayStyle
        {
            NotSet,
            Tree
        }

        public enum DisplayFormat
        {
            Horizontal,
            Vertical
        }

        /// <summary>
        /// Member names match the HTML link target keywords, so ToString() of a value can be
        /// written straight into a target attribute; "none" is an extra choice alongside them.
        /// </summary>
        public enum ItemLinkTargets
        {
            _self,
            _top,
            _blank,
            _parent,
            none
        }

        public enum Level
        {
            Low,
            Medium,
            High
        }

        public enum TaxonomyItemSortOrder
        {
            taxonomy_item_display_order,
            content_title,
            date_created,
            last_edit_date,
            go_live,
            content_view_count,
            content_rating_average
        }

        /// <summary>
        /// LocalizeString only looks up strings that start with this prefix. Every RES_ key below
        /// is built by prepending it, so each one qualifies for lookup.
        /// </summary>
        private const string RES_LOCALIZE_PREFIX = "res_";
        public const string RES_LOCALIZE_EMPTY = "";
        public const string RES_SEARCH_BTN = RES_LOCALIZE_PREFIX + "srch_btn";
        public const string RES_SEARCH_NOHITS = RES_LOCALIZE_PREFIX + "srch_nohits";
        public const string RES_LANGSEL_LBL = RES_LOCALIZE_PREFIX + "lngsel_lbl";
        public const string RES_ISRCH_BTN = RES_LOCALIZE_PREFIX + "isrch_btn";
        public const string RES_ISRCH_NOHITS = RES_LOCALIZE_PREFIX + "isrch_nohits";
        public const string RES_ISRCH_AFTER = RES_LOCALIZE_PREFIX + "isrch_after";
        public const string RES_ISRCH_BFORE = RES_LOCALIZE_PREFIX + "isrch_bfore";
        public const string RES_ISRCH_BTWEEN = RES_LOCALIZE_PREFIX + "isrch_btween";
        public const string RES_ISRCH_CONTS = RES_LOCALIZE_PREFIX + "isrch_conts";
        public const string RES_ISRCH_DBTWEEN = RES_LOCALIZE_PREFIX + "isrch_dbtween";
        public const string RES_ISRCH_EQUAL = RES_LOCALIZE_PREFIX + "isrch_eqaul";
        public const string RES_ISRCH_EQUALS = RES_LOCALIZE_PREFIX + "isrch_eqauls";
        public const string RES_ISRCH_XACT = RES_LOCALIZE_PREFIX + "isrch_xact";
        public const string RES_ISRCH_IPUTDT = RES_LOCALIZE_PREFIX + "isrch_iputdt";
        public const string RES_ISRCH_IPUTNUM = RES_LOCALIZE_PREFIX + "isrch_iputnum";
        public const string RES_ISRCH_LESS = RES_LOCALIZE_PREFIX + "isrch_less";
        public const string RES_ISRCH_LESS_EQUALS = RES_LOCALIZE_PREFIX + "isrch_less_equals";
        public const string RES_ISRCH_GRTER = RES_LOCALIZE_PREFIX + "isrch_grter";
        public const string RES_ISRCH_GRTER_EQUALS = RES_LOCALIZE_PREFIX + "isrch_grter_equals";
        public const string RES_ISRCH_SELECT = RES_LOCALIZE_PREFIX + "isrch_slct";
        public const string RES_ISRCH_UNSELECTED = RES_LOCALIZE_PREFIX + "isrch_unslct";
        public const string RES_ISRCH_ON = RES_LOCALIZE_PREFIX + "isrch_on";
        public const string RES_MEMBR_REGBTN = RES_LOCALIZE_PREFIX + "mem_reg";
        public const string RES_MEMBR_SAVBTN = RES_LOCALIZE_PREFIX + "mem_sav";
        public const string RES_MEMBR_RESTBTN = RES_LOCALIZE_PREFIX + "mem_reset";
        public const string RES_MEMBR_EXISTS = RES_LOCALIZE_PREFIX + "mem_xists";
        public const string RES_MEMBR_PASSWORD_RESET = RES_LOCALIZE_PREFIX + "membr_password_reset";
        public const string RES_MEMBR_SUCCEED = RES_LOCALIZE_PREFIX + "mem_add";
        public const string RES_MEMBR_UPDATE = RES_LOCALIZE_PREFIX + "mem_update";
        public const string RES_MEMBR_UNSBBTN = RES_LOCALIZE_PREFIX + "mem_unsub";
        public const string RES_MEMBR_ACTBTN = RES_LOCALIZE_PREFIX + "mem_act";
        public const string RES_MEMBR_UNSFAIL = RES_LOCALIZE_PREFIX + "mem_unsub_fail";
        public const string RES_MEMBR_UNSSUC = RES_LOCALIZE_PREFIX + "mem_unsub_succ";
        public const string RES_MEMBR_ACTFAIL = RES_LOCALIZE_PREFIX + "mem_act_fail";
        public const string RES_MEMBR_ACTSUC = RES_LOCALIZE_PREFIX + "mem_act_succ";
        public const string RES_MEMBR_RESPWDBTN = RES_LOCALIZE_PREFIX + "mem_rest_pwd";
        public const string RES_CNTRATE_FEED = RES_LOCALIZE_PREFIX + "ctrt_feed";
        public const string RES_CNTRATE_CMNT = RES_LOCALIZE_PREFIX + "ctrt_cmnt";
        public const string RES_CNTRATE_VALID = RES_LOCALIZE_PREFIX + "ctrt_vld";
        public const string RES_CNTRATE_THANK = RES_LOCALIZE_PREFIX + "ctrt_thnk";
        public const string RES_CNTRATE_GOOD = RES_LOCALIZE_PREFIX + "ctrt_good";
        public const string RES_CNTRATE_BAD = RES_LOCALIZE_PREFIX + "ctrt_bad";
        public const string RES_CNTRATE_RATED = RES_LOCALIZE_PREFIX + "ctrt_rated";
        public const string RES_CNTRATE_COOK = RES_LOCALIZE_PREFIX + "ctrt_cook";
        public const string RES_CNTRATE_CHARS = RES_LOCALIZE_PREFIX + "ctrt_chars";
        public const string RES_CNTRATE_LEVEL = RES_LOCALIZE_PREFIX + "ctrt_lvl";
        public const string RES_CNTRATE_TOTAL = RES_LOCALIZE_PREFIX + "ctrt_ttl";
        public const string RES_PMC_HEADER = RES_LOCALIZE_PREFIX + "pcm_header";
        public const string RES_PMC_RESET = RES_LOCALIZE_PREFIX + "pcm_resetstate";
        public const string RES_PMC_RESET_ALT = RES_LOCALIZE_PREFIX + "pcm_reset_alt";
        public const string RES_PMC_USRSCOPE = RES_LOCALIZE_PREFIX + "pcm_usrscope";
        public const string RES_PMC_SHRSCOPE = RES_LOCALIZE_PREFIX + "pcm_shrscope";
        public const string RES_PMC_SCPTXT = RES_LOCALIZE_PREFIX + "pcm_scptxt";
        public const string RES_PMC_ADD = RES_LOCALIZE_PREFIX + "pcm_add";
        public const string RES_PMC_START = RES_LOCALIZE_PREFIX + "pcm_start";
        public const string RES_PMC_EXIT = RES_LOCALIZE_PREFIX + "pcm_exit";
        public const string RES_PMC_ADDEXIT = RES_LOCALIZE_PREFIX + "pcm_addexit";
        /// <summary>
        /// This value does not start with the localization prefix, so LocalizeString returns it
        /// unchanged.
        /// </summary>
        public const string RES_JALLAVIK_CALLBACK_PACKET_START = "JALLAVIK_PACKET_START|";

        /// <summary>
        /// Backing store for the Connection property, which creates it on first read; the property
        /// setter can replace it.
        /// </summary>
        protected CmsConnection _connection;
        /// <summary>
        /// Zero means no language has been chosen. At run time LanguageID then falls back to the
        /// connection's content or default language, and the Connection getter copies this value
        /// onto a new connection only when it is neither 0 nor 1.
        /// </summary>
        protected int _LanguageID = 0;
        /// <summary>
        /// Incremented on each RenderContents call.
        /// </summary>
        private int _RenderCount = 0;
        protected int _FillCount = 0;
        /// <summary>
        /// Set in OnInit from the API's CmsPreview flag; it is false at design time and whenever
        /// reading that flag throws.
        /// </summary>
        protected bool Preview = false;
        protected readonly string ErrorNotice = "An error has occurred. Please verify that your web.config is correct and that you have granted sufficient database permissions. Below is the captured exception: <br />";
        /// <summary>
        /// Holds the text of the last captured failure and is read through the Error property. It
        /// is set by the script-registration catch blocks and by CheckForSpecialChars.
        /// </summary>
        protected string _Error = string.Empty;
        private string _Text = string.Empty;
        /// <summary>
        /// Starts true. SetDirty sets it back to true and clears Text; SetClean, which the base
        /// Fill calls, sets it false.
        /// </summary>
        protected bool Dirty = true;
        /// <summary>
        /// Kept in step with Visible by the Hide setter, always as its inverse.
        /// </summary>
        private bool _Hide = false;
        protected double _cacheInterval;
        private bool _SuppressWrapperTags;
        /// <summary>
        /// At design time, once Language or LanguageID has been assigned, this stops their getters
        /// from reloading the language from the ek_DefaultContentLanguage app setting.
        /// </summary>
        private bool _languageChanged;
        public EkWebControl()
        {
        }

        #endregion
        
        #region Control Methods

        #region Public Control Methods

        /// <summary>
        /// The base version only marks the control clean; derived controls override it to load
        /// their data. OnInit calls it when DoInitFill is true, and DesignTimeFill calls it in the
        /// designer.
        /// </summary>
        public virtual void Fill()
        {
            SetClean();
        }

        /// <summary>
        /// Returns the markup unchanged; ToString passes Text through this hook, so derived
        /// controls can override it to add surrounding markup.
        /// </summary>
        public virtual string Wrap (string Html)
        {
            return Html;
        }

        /// <summary>
        /// Only input that starts with the localization prefix is looked up. At run time the lookup
        /// goes through the API's message helper for the current content language, and only when
        /// both the API and the helper exist; at design time it goes through the connection. Any
        /// exception, including one from null input, returns the input unchanged. For example,
        /// "res_srch_btn" at run time with no message helper comes back as "res_srch_btn".
        /// </summary>
        public string LocalizeString(string strInputText)
        {
            string localized = strInputText;
            try
            {
                if (strInputText.StartsWith(RES_LOCALIZE_PREFIX))
                {
                    if (!DesignTime)
                    {
                        if (Connection.api != null && ((CmsApi)Connection.api).EkMsgRef != null)
                        {
                            localized = ((CmsApi)Connection.api).EkMsgRef.GetMessageForLanguage(strInputText, Connection.api.ContentLanguage);
                        }
                    }
                    else
                    {
                        localized = Connection.LocalizeString(strInputText);
                    }
                }
            }
            catch
            {
                localized = strInputText;
            }
            return localized;
        }

        public string GetMessage(string resourceString)
        {
            return GetMessage(resourceString, "");
        }

        /// <summary>
        /// When there is no usable message helper (design time, no API, or no helper), this returns
        /// the default if it is non-empty and otherwise the key itself. For example,
        /// GetMessage("lbl view", "View") in the designer returns "View". At run time the key is
        /// looked up without a language argument, unlike LocalizeString.
        /// </summary>
        public string GetMessage(string resourceString, string defaultString)
        {
            if (DesignTime || Connection.api == null || ((CmsApi)Connection.api).EkMsgRef == null)
            {
                if (defaultString.Length > 0)
                {
                    return defaultString;
                }
                return resourceString;
            }
            return ((CmsApi)Connection.api).EkMsgRef.GetMessage(resourceString);
        }

        /// <summary>
        /// Runs Fill only in the designer and swallows any exception, so a property change made in
        /// the property grid cannot fail because loading data failed.
        /// </summary>
        protected virtual void DesignTimeFill() 
        {
            try {
                if(DesignTime){
                    Fill();
		        }
            
            } catch  {}
        }

        protected void ClearText() 
        {
            Text = "";
        }

        /// <summary>
        /// Returns the DescriptionAttribute text on the enum field, or the member name if there is
        /// none. RegisterStylesheet uses it to turn a ManagedStyleSheet value into a relative path.
        /// Unlike GetEnumDescription it catches nothing, so a value with no matching field makes
        /// GetField return null and the call throws.
        /// </summary>
        protected string GetEnumDesc (Enum e)
        {
            DescriptionAttribute[] attributes = (DescriptionAttribute[])e.GetType().GetField(e.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            if (attributes.Length > 0)
                return attributes[0].Description;

            return e.ToString();
        }

        /// <summary>
        /// Appends the current raw URL, encoded, under the configured return key, so the login page
        /// can send the user back. Nothing is added when the key is unset or already appears in the
        /// base URL. The separator is "&amp;" when the base URL already has a query and "?"
        /// otherwise. For example, with base "/login.aspx" and key "ret", the result is
        /// "/login.aspx?ret=" followed by the encoded raw URL of the current request.
        /// </summary>
        protected string AddReturnCode(string baseURL)
        {
            string retUrl = baseURL;
            string q = "?";
            string redirectFromLoginKeyName = ((Jallavik.Cms.CommonApiBase)this.Connection.api).RequestInformationRef.RedirectFromLoginKeyName;

            if ((redirectFromLoginKeyName != null) && (0 < redirectFromLoginKeyName.Length) && (!retUrl.Contains(redirectFromLoginKeyName)))
            {
                if (retUrl.Contains("?"))
                {
                    q = "&";
                }
                // When the current page's URL already names the key, the return code is added only
                // if the key has a value there.
                if (!Page.Request.RawUrl.Contains(redirectFromLoginKeyName) || !string.IsNullOrEmpty(Page.Request.QueryString[redirectFromLoginKeyName]))
                {
                    retUrl = retUrl + q + redirectFromLoginKeyName + "=" + CommonData.EkFunctions.UrlEncode(Page.Request.RawUrl);
                }
            }

            return retUrl;
        }

        /// <summary>
        /// Each registration method returns early in the designer, where there is no request or
        /// page header to register resources on.
        /// </summary>
        public void RegisterJQueryScript()
        {
            if (DesignTime)
            {
                return;
            }

            JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJS);
            JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJQueryUIJS);
        }

        /// <summary>
        /// Besides the two includes, this registers a one-line script block, once per page, that
        /// gives the client a loading image path under the API's AppImgPath. The
        /// IsClientScriptBlockRegistered check stops several controls from registering the same
        /// key. An ApplicationException thrown while reading the path is stored in _Error instead
        /// of being thrown.
        /// </summary>
        public void RegisterThickBoxScript()
        {
            if (DesignTime)
            {
                return;
            }

            JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJS);
            JS.RegisterJSInclude(this, JS.ManagedScript.JallavikThickBoxJS);
            if (!Page.ClientScript.IsClientScriptBlockRegistered("JallavikLoadingImagePath"))
            {
                try
                {
                    Page.ClientScript.RegisterClientScriptBlock(GetType(), "JallavikLoadingImagePath", "ektb_pathToImage = '" + Connection.api.AppImgPath + "loading_small.gif';", true);
                }
                catch (ApplicationException e)
                {
                    _Error = e.ToString();
                }
            }
        }

        /// <summary>
        /// Registers two scripts and two style sheets; the tab style sheet is limited to the
        /// IE7-or-greater browser target.
        /// </summary>
        public void RegisterMembershipTabScript()
        {
            if (DesignTime)
            {
                return;
            }

            JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJS);
            JS.RegisterJSInclude(this, JS.ManagedScript.ZenteToCoreJS);
            JS.RegisterJSInclude(this, JS.ManagedScript.ZenteToTabsJS);
            Css.RegisterCss(this, ManagedStyleSheet.ZenteToCss);
            Css.RegisterCss(this, ManagedStyleSheet.UiTabs, BrowserTarget.IE7OrGreater);
        }

        public void RegisterDmsMenuScript()
        {
            if (DesignTime)
            {
                return;
            }

            JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJS);
            JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJQueryJS);
            JS.RegisterJSInclude(this, JS.ManagedScript.JallavikDMSMenuJS);
        }

        public void RegisterThickBoxCSS()
        {
            if (DesignTime)
            {
                return;
            }

            Css.RegisterCss(this, ManagedStyleSheet.JallavikThickBoxCss);
        }

        /// <summary>
        /// The second style sheet is registered only for the IE7-or-less browser target, alongside
        /// the general one.
        /// </summary>
        public void RegisterDmsMenuCSS()
        {
            if (DesignTime)
            {
                return;
            }

            Css.RegisterCss(this, ManagedStyleSheet.JallavikDmsMenuCss);
            Css.RegisterCss(this, ManagedStyleSheet.JallavikDmsMenuCssOldIE, BrowserTarget.IE7OrLess);
        }

        /// <summary>
        /// The menu script is registered for every visitor, but the remaining scripts, the two
        /// configuration blocks and the CSS are registered only for logged-in users. Each
        /// configuration block binds a handler once to the client menu-ready event, and that
        /// handler sets this control's client id, the application path and a localized warning
        /// message on the client menu object.
        /// </summary>
        public void RegisterAllDmsMenuCssAndScripts()
        {
            //Just in case.
            RegisterDmsMenuScript();

            if (Connection.IsLoggedIn())
            {
                RegisterJQueryScript();
                JS.RegisterJSInclude(this, JS.ManagedScript.ZenteToCompositeJS);

                // GetCurrent returns null when the page has no ScriptManager. In that case the
                // ClientScript branch below is used.
                ScriptManager scriptManager = ScriptManager.GetCurrent(Page);
                if (scriptManager != null && scriptManager.IsInAsyncPostBack)
                {
                    // During an asynchronous postback, blocks registered through ClientScript do
                    // not reach the partial update, so they are sent as startup scripts through
                    // ScriptManager instead.
                    ScriptManager.RegisterStartupScript(
                        this,
                        this.GetType(),
                        "dmsTellaraControlID",
                        "$jallavik(document).one(\"JallavikDMSMenuReady\", function(){Jallavik.DMSMenu.jallavikControlId = '" + this.ClientID + "';});",
                        true);

                    try
                    {
                        // The warning text goes through JS.Escape before it is placed inside the
                        // single-quoted script string.
                        ScriptManager.RegisterStartupScript(
                            this,
                            this.GetType(),
                            "dmsMenuAppPath",
                            "$jallavik(document).one(\"JallavikDMSMenuReady\", function(){Jallavik.DMSMenu.menuAppPath = '" + Connection.api.ApplicationPath + "';Jallavik.DMSMenu.andSymbolFilename = '" + Jallavik.Cms.API.JS.Escape(GetMessage("dmsmenu and symbol in filename warning")) + "';});",
                            true);
                    }
                    catch (ApplicationException e)
                    {
                        _Error = e.ToString();
                    }
                }
                else
                {
                    // In a full page request each block is keyed and checked first, so several
                    // controls on one page register each block only once.
                    if (!this.Page.ClientScript.IsClientScriptBlockRegistered("dmsTellaraControlID"))
                    {
                        this.Page.ClientScript.RegisterClientScriptBlock(GetType(), "dmsTellaraControlID", "$jallavik(document).one(\"JallavikDMSMenuReady\", function(){Jallavik.DMSMenu.jallavikControlId = '" + this.ClientID + "';});", true);
                    }

                    if (!this.Page.ClientScript.IsClientScriptBlockRegistered("dmsMenuAppPath"))
                    {
                        try
                        {
                            this.Page.ClientScript.RegisterClientScriptBlock(GetType(), "dmsMenuAppPath", "$jallavik(document).one(\"JallavikDMSMenuReady\", function(){Jallavik.DMSMenu.menuAppPath = '" + Connection.api.ApplicationPath + "';Jallavik.DMSMenu.andSymbolFilename = '" + Jallavik.Cms.API.JS.Escape(GetMessage("dmsmenu and symbol in filename warning")) + "';});", true);
                        }
                        catch (ApplicationException e)
                        {
                            _Error = e.ToString();
                        }
                    }
                }

                // The menu style sheets are added only on the logged-in path, after all the
                // scripts.
                RegisterDmsMenuCSS();
            }
        }

		public bool RedirectFromLoginPage() 
		{
            if (this.DesignTime || (0 >= this.loggedInUserID))
            {
				return false;
			}
				
			string redirectName = Connection.api.RequestInformationRef.RedirectFromLoginKeyName;
	
			if (string.IsNullOrEmpty(redirectName))
            {
				return false;
			}
	
			string redirectFromLoginURL = Page.Request.QueryString[redirectName];
				
			if (string.IsNullOrEmpty(redirectFromLoginURL))
            {
				return false;
			}
	
			Uri redirectLocation;
				
			if (!Uri.TryCreate(Page.Request.Url, redirectFromLoginURL, out redirectLocation)
				|| (redirectLocation.Scheme != Uri.UriSchemeHttp && redirectLocation.Scheme != Uri.UriSchemeHttps)
				|| !string.Equals(redirectLocation.Host, Page.Request.Url.Host, StringComparison.OrdinalIgnoreCase))
            {
				return false;
			}

			Page.Response.Redirect(redirectLocation.AbsoluteUri, false);
			return true;
		}
        
		/// <summary>
		/// True only when neither the login URL nor the return key name equals the empty string.
		/// </summary>
		public bool RedirectAvailable()
		{
			return ((this.Connection.api.RequestInformationRef.RedirectToLoginURL != "") && (this.Connection.api.RequestInformationRef.RedirectFromLoginKeyName != ""));
		}

        /// <summary>
        /// Works only for an anonymous user (a user id of 0 or less) at run time. It redirects to
        /// the configured login URL with the return code from AddReturnCode added, and as above the
        /// response is not ended.
        /// </summary>
        public bool RedirectToLoginPage()
        {
            if (this.DesignTime || (0 < this.loggedInUserID))
            {
                return false;
            }

            // Establish the URL to redirect to.
            string loginURL = Connection.api.RequestInformationRef.RedirectToLoginURL;

            if (string.IsNullOrEmpty(loginURL))
            {
                return false;
            }

            Page.Response.Redirect(AddReturnCode(loginURL), false);
            return true;
        }

        /// <summary>
        /// Static counterpart of GetEnumDesc: it reads the description or the member name in the
        /// same way, but any exception returns an empty string.
        /// </summary>
        public static string GetEnumDescription(Enum value)
        {
            try
            {
                DescriptionAttribute[] attributes = (DescriptionAttribute[])value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
                if (attributes.Length > 0)
                    return attributes[0].Description;

                return value.ToString();
            }
            catch
            {
            }
            return string.Empty;
        }

        /// <summary>
        /// Keeps the text after the last "/", then after the last "\" in what remains. For example,
        /// "docs/files/report.pdf" gives "report.pdf" and "C:\x\y.doc" gives "y.doc". A leading "/"
        /// that is the only slash ("/a.txt"), or a trailing "/" ("dir/"), leaves the result empty,
        /// because neither branch assigns. Null or empty input returns an empty string.
        /// </summary>
        public static string GetFilenameFromPath(string path)
        {
            string fileName = string.Empty;
            try
            {
                if (!string.IsNullOrEmpty(path))
                {
                    int separatorIndex = path.LastIndexOf("/");
                    if (separatorIndex > 0 && path.Length > separatorIndex + 1)
                    {
                        fileName = path.Substring(separatorIndex + 1);
                    }
                    else if (separatorIndex == -1)
                    {
                        fileName = path;
                    }
                    separatorIndex = fileName.LastIndexOf("\\");
                    if (separatorIndex > 0 && fileName.Length > separatorIndex + 1)
                    {
                        fileName = fileName.Substring(separatorIndex + 1);
                    }
                }
            }
            catch
            {
                fileName = string.Empty;
            }
            return fileName;
        }
        #endregion

        #region Protected Control Methods

        /// <summary>
        /// The connection is created once per control and keeps the language set before its first
        /// use; languages 0 and 1 are not copied, so the connection keeps its own default. On every
        /// read, the site path held by CmsConnection is re-synchronized with CmsSitePath, whose
        /// getter can itself load the path from the "WSPath" app setting the first time.
        /// </summary>
        protected CmsConnection Connection
        {
            get
            {
                if (null == this._connection)
                {
                    this._connection = new CmsConnection();

                    if ((0 != _LanguageID) && (1 != _LanguageID) && (null != this._connection))
                    {
                        this._connection.LanguageID = _LanguageID;
                    }
                }
                if (CmsConnection.GetSitePath() != CmsSitePath)
                {
                    CmsConnection.SetSitePath(CmsSitePath);
                }
                return this._connection;
            }
            // set is used only for testing
            set
            {
                this._connection = value;
            }
        }

        /// <summary>
        /// True whenever there is no current HTTP context, which is the case in the designer. Every
        /// DesignTime and RunTime branch in this class rests on this test.
        /// </summary>
        protected bool DesignTime
        {
            get
            {
                return (null == HttpContext.Current);
            }
        }
        protected string ScriptsPath
        {
            get
            {
                if (DesignTime)
                {
                    string[] concavePath = CmsSitePath.Replace("http://", "").Split(char.Parse("/"));
                    StringBuilder correctPath = new StringBuilder();
                    correctPath.Append("http://");
                    for (int i = 0; i < concavePath.Length -1; i++)
                    {
                        correctPath.Append(concavePath[i] + "/");
                    }
                    return correctPath.ToString();
                }
                return Page.Request.Url.Scheme + "://" + Page.Request.ServerVariables["HTTP_HOST"] + ConfigurationManager.AppSettings["ek_sitePath"] + ConfigurationManager.AppSettings["ek_appPath"];
            }
        }

        /// <summary>
        /// Returns true without registering anything in the designer or when css is "none",
        /// compared case-insensitively. "use default" registers defaultcss under the key the caller
        /// passed. Any other value is resolved to an app-relative URL, and the key is built from it
        /// by turning "/", "\", ":" and "?" into "_" and removing dots. For example,
        /// "/app/css/site.css" gives "_app_css_sitecss". Either key then receives a fixed prefix
        /// before registration.
        /// </summary>
        protected bool RegisterCSS(string css, string key, string defaultcss)
        {
            if (!(RunTime && css.ToLower() != "none"))
            {
                return true;
            }

            if (css.ToLower() != "use default")
            {
                css = ResolveUrl(css);
                key = css.Replace("/", "_").Replace("\\", "_").Replace(":", "_").Replace("?", "_").Replace(".", "");
            }
            else
            {
                css = defaultcss;
            }
            
            key = "JallavikCss" + key;
            
            return Jallavik.Cms.API.Css.RegisterCss(this, css, key);
        }

        /// <summary>
        /// Builds the path from the API's AppPath plus the enum's description, creating an
        /// ApplicationAPI first if the connection has none, and registers it for all browsers under
        /// the enum member name. In the designer it returns true without doing anything.
        /// </summary>
        protected bool RegisterStylesheet(ManagedStyleSheet managedStyleSheets)
        {
            if (this.DesignTime)
            {
                return (true);
            }
                        
            string id = managedStyleSheets.ToString();
            string path = "";

            try
            {
                if (null == Connection.api)
                {
                    Connection.api = new ApplicationAPI();
                }
                path = Connection.api.AppPath + this.GetEnumDesc(managedStyleSheets);
            }
            catch (ApplicationException e)
            {
                throw (e);
            }

            return (this.RegisterStylesheet(path, id, BrowserTarget.All));
        }

        /// <summary>
        /// Same path and id rules as the overload above, limited to the given browser target.
        /// </summary>
        protected bool RegisterStylesheet(ManagedStyleSheet managedStyleSheets, BrowserTarget browserTarget)
        {
            string id = managedStyleSheets.ToString();
            string path = "";

            try
            {
                if (null == Connection.api)
                {
                    Connection.api = new ApplicationAPI();
                }
                path = Connection.api.AppPath + this.GetEnumDesc(managedStyleSheets);
            }
            catch (ApplicationException e)
            {
                throw (e);
            }

            return (this.RegisterStylesheet(path, id, browserTarget));
        }

        protected bool RegisterStylesheet(string path, string id)
        {
            return (this.RegisterStylesheet(path, id, BrowserTarget.All));
        }

        /// <summary>
        /// Every RegisterStylesheet overload ends here, passing the path, id and target to
        /// Css.RegisterCss.
        /// </summary>
        protected bool RegisterStylesheet(string path, string id, BrowserTarget browserTarget)
        {
            return (Css.RegisterCss(this, path, id, browserTarget));
        }

        protected bool RunTime
        {
            get
            {
                return !DesignTime;
            }
        }

		/// <summary>
		/// Only "&amp;" is rejected. The message "&lt;property&gt; value contains invalid
		/// character(s)" is stored in _Error and also thrown as an ArgumentException.
		/// </summary>
		protected void CheckForSpecialChars( string property, string value )
		{
			if (value.IndexOf("&") != -1)
			{
				_Error = property + " value contains invalid character(s)";
				throw new ArgumentException(_Error);
			}
		}

        /// <summary>
        /// A comma-separated list is tried in order, and the first name present in the query string
        /// wins. For example, "id,ekfrm" with "?ekfrm=12" returns 12. A present value that is not
        /// numeric throws, is caught, and returns 0 without trying later names. For a single name,
        /// a missing key converts null to 0. No match also gives 0.
        /// </summary>
        protected long GetContentParameter(string dynamicParameter)
        {
            try
            {
                if (dynamicParameter.IndexOf(",") != -1)
                {
                    string[] strParam = dynamicParameter.Split(new char[] { ',' });
                    if (strParam.Length > 0)
                    {
                        foreach (string strReq in strParam)
                        {
                            if (Page.Request.QueryString[strReq] != null)
                            {
                                return Convert.ToInt64(Page.Request.QueryString[strReq]);
                            }
                        }
                    }
                }
                else
                {
                    return Convert.ToInt64(Page.Request.QueryString[dynamicParameter]);
                }
            }
            catch
            {
                return 0;
            }
            return 0;
        }

		/// <summary>
		/// True only for content type 101 when the request's browser name is "ie", compared
		/// case-insensitively.
		/// </summary>
		protected bool OpenWithOfficeSupported(int ContentType)
		{
			return (ContentType == 101 && Page != null && Page.Request != null && Page.Request.Browser.Browser.ToLowerInvariant() == "ie");
		}

		/// <summary>
		/// Passes a group id of 0, so the generated JSON carries no communityGroupid field.
		/// </summary>
		protected string WrapDmsMenu(CommonData.ContentBase item, string linkTarget, bool IncludeIcon, bool memberMenuActive)
        {
            return this.WrapDmsMenu(item, linkTarget, IncludeIcon, memberMenuActive, 0);
        }

		/// <summary>
		/// Returns a plain link when the visitor is not logged in, the page is a CMS preview, the
		/// content type is 1111 or 7, or the visitor is a membership user and memberMenuActive is
		/// false. Otherwise it returns the wrapper markup that the client DMS menu script attaches
		/// to.
		/// </summary>
		protected string WrapDmsMenu(CommonData.ContentBase item, string linkTarget, bool IncludeIcon, bool memberMenuActive, long CommunityDocumentsGroupId)
        {
            if (!Connection.IsLoggedIn()
                || ((CmsApi)Connection.api).CmsPreview       /* an edit/view page */
                || Convert.ToInt64(item.ContentType) == 1111
                || Convert.ToInt64(item.ContentType) == 7
                || (1 == Connection.api.RequestInformationRef.IsMembershipUser     /* member? */
                    && !memberMenuActive))
            {
                string display = "";
								
				// The icon is optional. PDF assets get a fixed icon under the API's AppPath; every
				// other item gets the icon that the connection picks for its content type.
				if (item.AssetInfo != null && System.IO.Path.GetExtension(item.AssetInfo.FileName) == ".pdf")
                {
                    display = IncludeIcon ? "<img alt=\"Icon\" class=\"" + ImageIconCss + "\" src=\"" + Connection.api.AppPath + "images/ui/icons/filetypes/acrobat.png\" /> " : "";
                }
                else
                {
                    display = IncludeIcon ? "<img alt=\"Icon\" class=\"" + ImageIconCss + "\" src=\"" + GetContentImageUrl(item) + "\" /> " : "";
                }
                
			    // Asset types other than 104 that have asset info are linked without a target
			    // attribute. For non-image assets of type 101 or 102, or PDF assets, the quicklink
			    // is used unless it already points to the download page or equals the file name;
			    // in those cases the link goes to DownloadAsset.aspx with the item id. Non-asset
			    // content is linked with the target attribute set to linkTarget.
			    if (EkConstants.IsAssetContentType(Convert.ToInt64(item.ContentType), true) && Convert.ToInt64(item.ContentType) != 104 && item.AssetInfo!=null)
                {
                    if (EkFunctions.IsImage(System.IO.Path.GetExtension(item.AssetInfo.FileName)) == false )
                    {
                        if((Convert.ToInt64(item.ContentType) == 102) || (Convert.ToInt64(item.ContentType) == 101) || System.IO.Path.GetExtension(item.AssetInfo.FileName) == ".pdf")
                        {
					        if(item.QuickLink.ToLowerInvariant().IndexOf("downloadasset.aspx?id") == -1 && item.QuickLink.ToLower() != item.AssetInfo.FileName.ToLower()) 
                            {
						        display = display + "<a href=\"" + item.QuickLink + "\" title=\"" + item.Title + "\"";
					        }
					        else 
                            {
						        display = display + "<a href=\"" + Connection.api.ApplicationPath + "DownloadAsset.aspx?id=" + item.Id + "\" title=\"" + item.Title + "\"";
					        }
                        }
                        else
                        {
                            display = display + "<a href=\"" + item.QuickLink + "\" title=\"" + item.Title + "\"";
                        }
                    }
                    else
                    {
                        display = display + "<a href=\"" + item.QuickLink + "\" title=\"" + item.Title + "\"";
                    }
                }
                else
                {
                    display = display + "<a target=\"" + linkTarget + "\" href=\"" + item.QuickLink + "\" title=\"" + item.Title + "\"";
                }
                display = display + ">" + item.Title + "</a>";
                return display;
            }

            // The message helper comes from a new ContentAPI instance, not from the connection,
            // and supplies the localized "view menu" title.
            EkMessageHelper EkMsg = ((ContentAPI)(new ContentAPI()) as CmsApi).EkMsgRef;
            string _tmpBuildMenu = "\"" + EkMsg.GetMessage("lbl view menu") + "\"";

            // A fresh GUID makes every element id unique, even when the same item is rendered
            // twice on one page. The key is the id, the language and the GUID run together; for
            // example, id 42 and language 1033 give "421033" followed by the GUID.
            string guid = Guid.NewGuid().ToString();
            string _infoKey = item.Id + item.Language + guid;

            //markup
            StringBuilder sb = new StringBuilder();
            
			sb.Append("<div class=\"jallavik dmsWrapper\"");
            sb.Append(" id=\"dmsWrapper" + _infoKey + "\">");
            sb.Append("<input type=\"hidden\" value=\"" + this.ClientID + "\" class=\"dmsItemClientId\" name=\"dmsItemClientId" + _infoKey + "\"/>");

            sb.Append("<p class=\"dmsItemWrapper\"");
            sb.Append(" id=\"dmsItemWrapper" + _infoKey + "\"");
            sb.Append(" title=" + _tmpBuildMenu + ">");
               
            //Array conversions for javascript
            sb.Append("<input type=\"hidden\" value='{\"id\":" + item.Id + ",");
            sb.Append("\"parentId\":" + item.FolderId + ",");
            sb.Append("\"languageId\":" + item.Language + ",");
            sb.Append("\"status\":\"" + item.ContentStatus + "\",");
            sb.Append("\"guid\":\"" + guid + "\",");
            sb.Append("\"communityDocumentsMenu\":\"taxonomy\",");
            // communityGroupid is written only for a positive group id.
            if (CommunityDocumentsGroupId > 0)
                sb.Append("\"communityGroupid\":" + CommunityDocumentsGroupId + ",");
            sb.Append("\"contentType\":" + Convert.ToInt64(item.ContentType) + ",");
            sb.Append("\"dmsSubtype\":\"\"}' ");
            sb.Append("id=\"dmsContentInfo" + _infoKey + "\" />");
            sb.Append("<a");
            sb.Append(" id=\"dmsViewItemAnchor" + _infoKey + "\"");

            // For assets other than type 104, a browser that passes OpenWithOfficeSupported gets a
            // ViewMSOfficeFile call in the click handler. Non-image files of type 101 or 102 and
            // PDFs do not return false, so the browser also follows the href; the other cases
            // return false and cancel the navigation. Every handler sets cancelBubble, which keeps
            // the click from reaching enclosing elements.
            if (EkConstants.IsAssetContentType(Convert.ToInt64(item.ContentType), true) && Convert.ToInt64(item.ContentType) != 104)
            {
                sb.Append(" onclick=\"");
			    if (OpenWithOfficeSupported((int)item.ContentType))
                {
                    if (item.AssetInfo != null && EkFunctions.IsImage(System.IO.Path.GetExtension(item.AssetInfo.FileName)) == false)
                    {
                        if((Convert.ToInt64(item.ContentType) == 102) || (Convert.ToInt64(item.ContentType) == 101) || System.IO.Path.GetExtension(item.AssetInfo.FileName) == ".pdf")
                        {
					        sb.Append("Jallavik.DMSMenu.ViewMSOfficeFile(this.href);event.cancelBubble=true;\"");
                        }
                        else
                        {
                            sb.Append("Jallavik.DMSMenu.ViewMSOfficeFile(this.href);event.cancelBubble=true;return false;\"");
                        }
                    }
                    else
                    {
                        sb.Append("Jallavik.DMSMenu.ViewMSOfficeFile(this.href);event.cancelBubble=true;return false;\"");
                    }
			    }
			    else 
                {
                    sb.Append("event.cancelBubble=true;\"");
                }
                
                sb.Append(" class=\"dmsViewItemAnchor\"");
			    // The href is chosen by the same quicklink or download-page rule as the plain link
			    // above.
			    if(item.AssetInfo != null && EkFunctions.IsImage(System.IO.Path.GetExtension(item.AssetInfo.FileName)) == false)
                {
				    if((Convert.ToInt64(item.ContentType) == 101) || (Convert.ToInt64(item.ContentType) == 102) || System.IO.Path.GetExtension(item.AssetInfo.FileName) == ".pdf")
                    {
					    if (item.QuickLink.ToLowerInvariant().IndexOf("downloadasset.aspx?id") == -1 && item.QuickLink.ToLower() != item.AssetInfo.FileName.ToLower())
                        {
						    sb.Append(" href=\"" + item.QuickLink + "\"");
					    }
					    else 
                        {
						    sb.Append(" href=\"" + Connection.api.ApplicationPath + "DownloadAsset.aspx?id=" + item.Id + "\"");
					    }
                    }
                    else
                    {
                        sb.Append(" href=\"" + item.QuickLink + "\"");
                    }
                }
                else
                {
                    sb.Append(" href=\"" + item.QuickLink + "\"");
                }
            }
            else
            {
                sb.Append(" onclick=\"event.cancelBubble=true;\"");
                sb.Append(" class=\"dmsViewItemAnchor\"");
                sb.Append(" href=\"" + item.QuickLink + "\"");
            }
            
            // The anchor title is the localized "lbl view" text followed by a space and the item
            // title.
            _tmpBuildMenu = "\"" + EkMsg.GetMessage("lbl view");
            sb.Append(" title=" + _tmpBuildMenu + " " + item.Title + "\"");
            // In this branch linkTarget is written as raw attribute text, whereas the plain-link
            // branch puts it inside target="...". Callers therefore pass either an empty string or
            // a complete attribute here.
            sb.Append(" " + linkTarget + " ");
            sb.Append(">");

			// The PDF icon here comes from the request's AppImgPath and uses a different file from
			// the plain-link branch.
			if (item.AssetInfo != null && System.IO.Path.GetExtension(item.AssetInfo.FileName) == ".pdf")
            {
                sb.Append(IncludeIcon ? " <img alt=\"Icon\" class=\"" + ImageIconCss + "\" src=\"" + Connection.api.RequestInformationRef.AppImgPath + "adobe-pdf.gif\" />  " : ""); 
            }
            else
            {
                sb.Append(IncludeIcon ? " <img alt=\"Icon\"  class=\"" + ImageIconCss + "\" src=\"" + GetContentImageUrl(item) + "\" />  " : "");
            }

            sb.Append(item.Title);
            sb.Append(" </a>");
            sb.Append("</p>");
            sb.Append("</div>");

            return sb.ToString();
        }

        protected string GetContentImageUrl(CommonData.ContentBase content)
        {
            return Connection.GetImageForContent(content);
        }

        /// <summary>
        /// Icons for search results sit under images/ui/icons/. The folder comes from the request's
        /// application path at run time and from the web service in the designer. Content gets
        /// contentHtml.png and every other type, Forms included, gets contentForm.png. Any
        /// exception gives an empty string.
        /// </summary>
        protected string GetContentImageUrl(Jallavik.Cms.WebSearch.SearchData.SearchResponseData content)
        {
            string appPath = "";
            try
            {
                if (RunTime)
                {
                    appPath = this.Connection.api.RequestInformationRef.ApplicationPath + "images/ui/icons/";
                }
                else
                {
                    appPath = this.Connection.ws.GetApplicationPath() + "images/ui/icons/";
                }

                switch ((EkEnumeration.CMSContentType)content.ContentType)
                {
                    case EkEnumeration.CMSContentType.Content:
                        appPath += "contentHtml.png";
                        break;
                    case EkEnumeration.CMSContentType.Forms:
                        appPath += "contentForm.png";
                        break;
                    default:
                        appPath += "contentForm.png";
                        break;
                }
            }
            catch
            {
                appPath = string.Empty;
            }

            return appPath;
        }

        /// <summary>
        /// Looks for the server form starting from the parent control. It returns an empty string
        /// in the designer or when no form is found.
        /// </summary>
        protected string GetFormClientID()
        {
            if (!DesignTime)
            {
                HtmlForm ServerForm = EkFunctions.FindForm(Parent);
                if (ServerForm != null)
                {
                    return ServerForm.ClientID;
                }
            }
            return string.Empty;
        }

        protected void CheckForm()
        {
            GetFormClientID();
        }

        protected string GetFolderPath(long Id)
        {
            string rValue;
            ContentAPI capi = new ContentAPI();
            SiteAPI sapi = new SiteAPI();

            //Setting display language -- Default
            int language_id = sapi.DefaultContentLanguage;

            //If a diff lang has been set, it overrides the default
            if (sapi.ContentLanguage > 0)
            {
                language_id = sapi.ContentLanguage;
            }

            rValue = "ekdavroot";

            // Slashes are trimmed from both ends before joining with "/", so a site path such as
            // "/cms/" does not produce doubled separators.
            string _sitepath = sapi.SitePath.ToString().TrimEnd('/').TrimStart('/');
            rValue = rValue.TrimEnd('/').TrimStart('/');
            rValue = HttpContext.Current.Request.Url.Scheme + Uri.SchemeDelimiter + HttpContext.Current.Request.Url.Authority + "/" + _sitepath + "/" + rValue + 
                "_" +
                sapi.UserId + "_" +
                sapi.UniqueId + "_" +
                language_id.ToString () + "/";
			
			string path = capi.EkContentRef.GetFolderPath(Id);
			// Backslashes from the folder path become "/", and the leading slash is removed so the
			// path joins cleanly onto the root, which already ends in "/".
			path = path.Replace("\\", "/");
			path = path.TrimStart('/');
			path = path.Replace("\\\\", "/");
			if (path.Length > 0)
			{
				rValue = rValue + path + "/";
			}
            return rValue;
        }

        private string GetEkWSPath()
        {
            return CmsConnection.GetSitePath();
        }

        private void SetEkWSPath(string path) 
        {
            CmsConnection.SetSitePath(path);
        }

        protected string GetCleanUniqueID()
        {
            return this.ClientID;
        }

		/// <summary>
		/// Checked only at run time. A missing Page is reported through EkException.ThrowException
		/// with instructions on setting it.
		/// </summary>
		protected void CheckForNullPage()
		{
			if ( !DesignTime && Page == null )
				EkException.ThrowException(new System.Exception("You must set this object's *.Page property in order to continue. This is accomplished in VB by calling 'myObj.Page = Page' or in C# by 'myObj.Page = Page;"));
		}

        private string _CallbackData = string.Empty;
        /// <summary>
        /// Set by derived controls during a callback; CallBackCheck reads it to decide whether to
        /// continue.
        /// </summary>
        protected string CallbackData
        {
            get
            {
                return _CallbackData;
            }
            set
            {
                _CallbackData = value;
            }
        }

        /// <summary>
        /// In the designer it returns true. At run time it first requires a Page, then returns
        /// false only when the request is a callback and no callback data has been set.
        /// </summary>
        protected bool CallBackCheck()
        {
            if (!DesignTime)
            {
                CheckForNullPage();
                return DesignTime || !Page.IsCallback || !string.IsNullOrEmpty(_CallbackData);
            }
            return true;
        }

        /// <summary>
        /// Clears the rendered Text and marks the control for reloading; the Language and Hide
        /// setters call it when their value changes.
        /// </summary>
        protected internal void SetDirty()
        {
            Text = string.Empty;
            Dirty = true;
        }

        protected void SetClean()
        {
            Dirty = false;
        }


        /// <summary>
        /// Zero counts as valid; only negative ids return false.
        /// </summary>
        protected bool IsValid(long ID)
        {
            if (ID >= 0)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Passes the text through only in the designer; at run time it returns an empty string.
        /// </summary>
        protected string DesignTimeParse(string Parse)
        {
            if (DesignTime)
            {
                return Parse;
            }
            return string.Empty;
        }

        protected virtual void BuildOutput()
        {
        }

        /// <summary>
        /// Optionally translates the message through GetMessage. Errors and warnings are recorded
        /// in LastPublishedError or LastPublishedWarning, which drive PublishEventFlag; other entry
        /// types are only logged. Non-empty details are appended after " Details: ".
        /// </summary>
        protected void PublishEvent(string friendlyMessage, bool translateFlag, string eventDetails, EventLogEntryType eventType)
        {
            string message = translateFlag ? GetMessage(friendlyMessage) : friendlyMessage;
            switch (eventType)
            {
                case EventLogEntryType.Error:
                    LastPublishedError = message;
                    break;
                case EventLogEntryType.Warning:
                    LastPublishedWarning = message;
                    break;
            }
            LogEvent(message + (eventDetails.Length > 0 ? " Details: " + eventDetails : ""), eventType);
        }

        /// <summary>
        /// Records the friendly message the same way, but the log receives the exception itself
        /// rather than the message.
        /// </summary>
        protected void PublishEvent(string friendlyMessage, bool translateFlag, Exception ex, EventLogEntryType eventType)
        {
            string message = translateFlag ? GetMessage(friendlyMessage) : friendlyMessage;
            switch (eventType)
            {
                case EventLogEntryType.Error:
                    LastPublishedError = message;
                    break;
                case EventLogEntryType.Warning:
                    LastPublishedWarning = message;
                    break;
            }
            LogException(ex, eventType);
        }

        /// <summary>
        /// Both logging methods swallow any failure, so a logging problem cannot break page
        /// processing.
        /// </summary>
        protected void LogEvent(string entry, EventLogEntryType eventType)
        {
            try
            {
                if (ShouldLog(eventType))
                {
                    EkException.WriteToEventLog(entry, eventType);
                }
            }
            catch
            {
            }
        }

        protected void LogException(Exception ex)
        {
            LogException(ex, EventLogEntryType.Error);
        }

        protected void LogException(Exception ex, EventLogEntryType eventType)
        {
            try
            {
                if (ShouldLog(eventType))
                {
                    EkException.LogException(ex, eventType);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Compares the event type's numeric value with the trace level: Error is 1, Warning 2 and
        /// Information 4 against Off 0, Error 1, Warning 2, Info 3 and Verbose 4. With the default
        /// level Error only errors are written; at Warning errors and warnings pass; Information
        /// passes only at Verbose; audit types (8 and 16) never pass.
        /// </summary>
        protected bool ShouldLog(EventLogEntryType eventType)
        {
            return ((int)eventType <= (int)LogLevel) && (LogLevel != TraceLevel.Off);
        }

        #endregion

        #endregion

        #region Server Properties

        /// <summary>
        /// When true, RenderBeginTag and RenderEndTag both skip the wrapper element and only the
        /// contents are written.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(false)]
        [Description("Suppresses the output of span/div tags around the control.")]
        public virtual bool SuppressWrapperTags
        {
            get
            {
                return _SuppressWrapperTags;
            }
            set
            {
                _SuppressWrapperTags = value;
            }
        }

        [Bindable(true)]
        [DefaultValue("")]
        [Description("An exception caught in the rendering of this Server Control.")]
        public string Error
        {
            get
            {
                return _Error;
            }
        }

        protected static string _Authenticated = "false";
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(false)]
        [Editor(typeof(LoginUITypeEditor), typeof(UITypeEditor))]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Description("DESIGN TIME ONLY: Used to indicate to a user that they are logged in, and permits them to login through a login dialog in VisualStudio.NET.")]

        public string Authenticated
        {
            get
            {
                return LoginDialog.Authenticated.ToString();
            }
        }

        /// <summary>
        /// Read and written through CmsConnection's static site-path accessors rather than stored
        /// on this instance. The getter fills an empty path from the "WSPath" app setting.
        /// </summary>
        [Browsable(false)]
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Editor(typeof(SelectWSUITypeEditor), typeof(UITypeEditor))]
        [Description("DESIGN TIME ONLY: Used to find the web service required to access the CMS in Design Time.")]
        public string CmsSitePath
        {
            get
            {
                if (CmsConnection.GetSitePath() == null || CmsConnection.GetSitePath().Equals(string.Empty))
                {
                    CmsConnection.SetSitePath(GetAppSetting("WSPath"));
                }
                return CmsConnection.GetSitePath();
            }
            set
            {
                CmsConnection.SetSitePath(value);
            }
        }

        /// <summary>
        /// In the designer the project's web.config is opened through IWebApplication; the literal
        /// strings "CONFIG NULL" or "APP NULL" come back when it can't be reached, and a setting
        /// missing from that file throws. At run time ConfigurationManager is used, which gives
        /// null for a missing key. Callers such as LanguageID pass the result to Convert.ToInt32,
        /// so a marker string throws there.
        /// </summary>
        protected string GetAppSetting(string name)
        {
            if (this.Page != null && this.Page.Site != null && this.Page.Site.DesignMode)
            {
                IWebApplication wapp = (IWebApplication)this.Page.Site.GetService(typeof(IWebApplication));
                if (wapp != null)
                {
                    System.Configuration.Configuration cfg = wapp.OpenWebConfiguration(true);
                    if (cfg != null)
                    {
                        return cfg.AppSettings.Settings[name].Value;
                    }
                    else
                    {
                        return ("CONFIG NULL");
                    }
                }
                else
                {
                    return ("APP NULL");
                }
            }
            else
            {
                return ConfigurationManager.AppSettings[name];
            }
        }

        /// <summary>
        /// Any path that contains "http" anywhere, ignoring case, is returned as is. In the
        /// designer the path is built from the web.config folder plus ek_apppath (when that is
        /// longer than one character) plus the path, so "C:\site\web.config", "/wa/" and "x.xslt"
        /// give "C:\site\/wa/x.xslt". At run time Server.MapPath maps it.
        /// </summary>
        protected string ValidateXsltPath(string path)
        {
            string validPath = "";
            if (path.ToLower().IndexOf("http") != -1)
            {
                validPath = path;
            }
            else
            {
                if (this.Page != null && this.Page.Site != null && this.Page.Site.DesignMode)
                {
                    IWebApplication wapp = (IWebApplication)this.Page.Site.GetService(typeof(IWebApplication));
                    if (wapp != null)
                    {
                        System.Configuration.Configuration cfg = wapp.OpenWebConfiguration(true);
                        if (cfg != null)
                        {
                            validPath = cfg.FilePath.Substring(0, cfg.FilePath.ToLower().IndexOf("web.config"));
                            if (cfg.AppSettings.Settings["ek_apppath"].Value.Length > 1)
                            {
                                validPath += cfg.AppSettings.Settings["ek_apppath"].Value;
                            }
                            validPath += path;
                        }
                    }
                }
                else
                {
                    validPath = HttpContext.Current.Server.MapPath(path);
                }
             }
            return (validPath);
        }


        /// <summary>
        /// In the designer the value is reloaded from ek_DefaultContentLanguage until a language is
        /// assigned. At run time a stored 0 resolves to the API's content language when that is
        /// positive and to its default language otherwise; for example, 0 with content language 0
        /// and default 1033 gives 1033.
        /// </summary>
        [Browsable(false)]
        public int LanguageID
        {
            get
            {
                if (DesignTime)
                {
                    if (!_languageChanged)
                    {
                        _LanguageID = Convert.ToInt32(GetAppSetting("ek_DefaultContentLanguage"));
                    }
                    return _LanguageID;
                }
                else
                {
                    if (_LanguageID == 0)
                    {
                        if (Connection.api.ContentLanguage > 0)
                        {
                            return Connection.api.ContentLanguage;
                        }
                        else
                        {
                            return Connection.api.DefaultContentLanguage;
                        }
                    }
                    else
                    {
                        return _LanguageID;
                    }
                }
            }
            set
            {
                // Unlike Language, this setter neither marks the control dirty nor triggers a
                // design-time refill.
                if (value != _LanguageID)
                {
                    _LanguageID = value;
                    if (DesignTime)
                    {
                        _languageChanged = true;
                    }
                }
            }
        }

        public bool IsLoggedIn
        {
            get
            {
                return (Connection.IsLoggedIn());
            }
        }

        public string loggedInUserName
        {
            get
            {
                return (Connection.UserName());
            }
        }

        /// <summary>
        /// Returns 0 in the designer or when the connection has no API; RedirectToLoginPage and
        /// RedirectFromLoginPage use a positive value to mean logged in.
        /// </summary>
        public long loggedInUserID
        {
            get
            {
                if (DesignTime)
                {
                    return 0;
                }
                else if (Connection != null && Connection.api != null)
                {
                    return (Connection.UserID());
                }
                else
                {
                    return (0);
                }
            }
        }

        /// <summary>
        /// At run time the getter returns the stored value as is, which can be 0, while LanguageID
        /// resolves 0 to a real language. A changed value marks the control dirty and refills it in
        /// the designer.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(1033)]
        [Description("Set a language for viewing content blocks, collections, etc. in different languages. The language property shows results in design-time (in Visual Studio) and at run-time (in a browser).")]
        [Editor(typeof(SelectLanguageIDTypeEditor), typeof(UITypeEditor))]
        public int Language
        {
            get
            {
                if (DesignTime)
                {
                    if (!_languageChanged)
                    {
                        _LanguageID = Convert.ToInt32(GetAppSetting("ek_DefaultContentLanguage"));
                    }
                    return _LanguageID;
                }
                else
                {
                    return _LanguageID;
                }
            }
            set
            {
                if (_LanguageID != value)
                {
                    SetDirty();
                    _LanguageID = value;
                    if (DesignTime)
                    {
                        _languageChanged = true;
                    }
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// A null value is stored as an empty string, so ToString and Wrap never receive null from
        /// this property.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("Allows a developer to treat the server control as a Label, taking information  from the Control and painting it on top of the Control for display. Leave blank for default display.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual string Text
        {
            get
            {
                return _Text;
            }
            set
            {
                if (value == null)
                {
                    value = string.Empty;
                }
                _Text = value;
            }
        }

        /// <summary>
        /// Read by TagKey and RenderBeginTag to choose the wrapper element. The type converter
        /// offers the standard choices, and a value that is not an HtmlTextWriterTag name is
        /// written as a raw tag.
        /// </summary>
        [Browsable(true)]
        [Category("Jallavik")]
        [DefaultValue("span")]
        [TypeConverter(typeof(WrapTagTypeConverter))]
        [Description("Allows a developer to specify control's tag. Default is assumed '<span>'.")]
        public virtual string WrapTag
        {
            get
            {
                return this._wrapTag;
            }
            set
            {
                if (this._wrapTag != value)
                {
                    this._wrapTag = value;
                }
            }
        }

        protected string _wrapTag = "span";
        protected string _navigationCssClass = "ecmNavigation";
        /// <summary>
        /// CSS class put on every icon image that WrapDmsMenu writes.
        /// </summary>
        protected string ImageIconCss = "jallavikContentIcon";

        /// <summary>
        /// Threshold that ShouldLog compares event types against; it defaults to Error.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Category("Jallavik")]
        [TypeConverter(typeof(System.Diagnostics.TraceLevel))]
        [Description("Allows control-level filtering of the logged events, from verbose to none")]
        [DefaultValue("Error")]
        public TraceLevel LogLevel
        {
            get
            {
                return _logLevel;
            }
            set
            {
                _logLevel = value;
            }
        }
        private TraceLevel _logLevel = TraceLevel.Error;

        string _lastPublishedError = string.Empty;
        /// <summary>
        /// Set only by PublishEvent in this class; PublishEventFlag reads it together with the
        /// warning below.
        /// </summary>
        protected string LastPublishedError
        {
            get
            {
                return _lastPublishedError;
            }
            set
            {
                _lastPublishedError = value;
            }
        }


        string _lastPublishedWarning = string.Empty;
        protected string LastPublishedWarning
        {
            get
            {
                return _lastPublishedWarning;
            }
            set
            {
                _lastPublishedWarning = value;
            }
        }
        /// <summary>
        /// True once either the last published error or the last published warning is non-empty.
        /// </summary>
        protected bool PublishEventFlag
        {
            get
            {
                bool _state = (LastPublishedError.Length > 0) || (LastPublishedWarning.Length > 0);
                return _state;
            }
        }

        private IAnalytics _analyticsRef;
        /// <summary>
        /// Created through ObjectFactory on first read and reused for the rest of the control's
        /// life.
        /// </summary>
        protected IAnalytics AnalyticsRef
        {
            get
            {
                return _analyticsRef ?? (_analyticsRef = ObjectFactory.GetAnalytics());
            }
        }
        #endregion

        #region Version Info

        /// <summary>
        /// Returns the wrapped Text rather than the type name, so string use of the control yields
        /// its output.
        /// </summary>
        public override string ToString()
        {
            return (Wrap(Text));
        }


        #endregion


        #region Default Behaviors

        /// <summary>
        /// OnInit calls Fill only when this is true, so it must be set before Init, for example in
        /// markup, to take effect.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(true)]
        [Description("This property allows disabling the default bahavior of doing a fill on the init event")]
        public bool DoInitFill
        {
            get
            {
                return _DoInitFill;
            }
            set
            {
                _DoInitFill = value;
            }
        }
        private bool _DoInitFill = true;


        #endregion


        #region Toolbar JS & CSS

        /// <summary>
        /// For logged-in users it registers the toolbar scripts, and the toolbar CSS with its
        /// companion script only when AddToolbarCSS allows them. The UI style sheet at the end is
        /// registered for every visitor.
        /// </summary>
        protected void LoadToolbarStylesheet()
        {
            if (Connection.IsLoggedIn())
            {
                JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJS);
                if (AddToolbarCSS())
                {
                    Css.RegisterCss(this, ManagedStyleSheet.JallavikToolbarCss);
                    JS.RegisterJSInclude(this, JS.ManagedScript.JallavikWorkareaTbDivJS);
                }
                JS.RegisterJSInclude(this, JS.ManagedScript.JallavikCoreJS);
                JS.RegisterJSInclude(this, JS.ManagedScript.JallavikToolBarRollJS);
                JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJFunctJS);
            }
            Css.RegisterCss(this, ManagedStyleSheet.JallavikJQueryUICss);

        }

        #endregion
        #region Overlay JS & CSS

        protected void LoadOverlayResources()
        {
        }

        /// <summary>
        /// Returns the "mode" subkey of the overlay cookie, or null when the cookie or the subkey
        /// is absent.
        /// </summary>
        private string GetOverlayCookie()
        {
            string OverlayCookieName = "jallavik_analytics_overlay";
            HttpCookie OverlayCookie = new HttpCookie(OverlayCookieName);
            if (this.Context.Request.Cookies[OverlayCookieName] != null && this.Context.Request.Cookies[OverlayCookieName]["mode"] != null)
                return this.Context.Request.Cookies[OverlayCookieName]["mode"];
            return null;
        }

        /// <summary>
        /// The cookie is site-wide (path "/") and expires 365 days after it is written.
        /// </summary>
        private void SetOverlayCookie(string mode)
        {
            HttpCookie OverlayCookie = new HttpCookie("jallavik_analytics_overlay");
            OverlayCookie.Values.Add("mode", mode);
            OverlayCookie.Path = "/";
            OverlayCookie.Expires = DateTime.UtcNow.AddDays(365);
            this.Context.Response.Cookies.Add(OverlayCookie);
        }

        private bool IsPageTrackingAllowed()
        {
            return false;
        }

        /// <summary>
        /// Registers the four tracking scripts only when IsPageTrackingAllowed returns true.
        /// </summary>
        private void AnalyticsTrackingBeacon()
        {
            if (this.IsPageTrackingAllowed())
            {
                JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJS);
                JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJQueryJS);
                JS.RegisterJSInclude(this, JS.ManagedScript.JallavikTrackingBeaconJS);
                JS.RegisterJSInclude(this, JS.ManagedScript.JallavikTrackingLibrariesJS);
            }
        }

        #endregion


        #region Runtime Behaviors

        /// <summary>
        /// At run time this registers the analytics code, then adds the header-based resources only
        /// when a header exists and its controls can still be changed. It reads the preview flag
        /// and, when the time zone cookie is missing, registers a script that sets it. Any failure
        /// in that block only resets Preview, and Fill still runs afterwards. base.OnInit sits in
        /// finally, so it runs even when Fill throws, though the exception still propagates.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            try
            {
                if (RunTime)
                {
                    try
                    {
                        AnalyticsTrackingCode.Register(Page);

                        if (Page.Header != null && !this.Page.Header.Controls.IsReadOnly)
                        {
                            LoadOverlayResources();
                            LoadToolbarStylesheet();
                            AnalyticsTrackingBeacon();
                        }

                        Preview = ((CmsApi)Connection.api).CmsPreview;
                        if (HttpContext.Current.Request.Cookies[EkFunctions.EkTimeZoneCookieName] == null)
                        {
                            // The cookie receives the browser's getTimezoneOffset value in
                            // minutes; a UTC+2 visitor, for example, stores -120.
                            JS.RegisterJSBlock(this, string.Format("document.cookie ='{0}=' + new Date().getTimezoneOffset();", EkFunctions.EkTimeZoneCookieName), "InitTimezoneOffset");
                        }
                    }
                    catch
                    {
                        Preview = false;
                    }
                }
                else
                {
                    Preview = false;
                }

                if (DoInitFill)
                {
                    Fill();
                }
            }
            finally
            {
                base.OnInit(e);
            }
        }

        /// <summary>
        /// Adds a hidden ContentBlock child with the id ClientID plus "_ContentBlock" and keeps it
        /// in the block field for derived controls.
        /// </summary>
        protected void AddContentBlock()
        {
            block = new ContentBlock();
            block.ID = this.ClientID + "_ContentBlock";
            block.Visible = false;
            this.Controls.Add(block);
        }

        protected ContentBlock block;

        protected override void RenderContents(HtmlTextWriter writer)
        {
            this._RenderCount += 1;
            base.RenderContents(writer);
        }

        /// <summary>
        /// Skipped together with the begin tag when wrapper tags are suppressed, so the two always
        /// stay paired.
        /// </summary>
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            if (!this.SuppressWrapperTags)
            {
                base.RenderEndTag(writer);
            }
        }

        /// <summary>
        /// Copies any inline style onto the wrapper. At run time an empty WrapTag or "(custom)" is
        /// replaced with the first standard value and stays changed. The name is then capitalized
        /// and parsed as an HtmlTextWriterTag ("div" becomes "Div"): a known tag goes through the
        /// base renderer, while anything else, such as "x-box", is written as raw tag text followed
        /// by an id attribute holding UniqueID.
        /// </summary>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            if (this.Attributes["style"] != null)
            {
                writer.AddAttribute("style", this.Attributes["style"]);
            }

            #region Heal Strange Tags
            if (!DesignTime)
            {
                WrapTagTypeConverter WTTC = new WrapTagTypeConverter();
                System.ComponentModel.TypeConverter.StandardValuesCollection VALS = new System.ComponentModel.TypeConverter.StandardValuesCollection(WTTC.GetStandardValues());

                if (WrapTag != VALS[0].ToString() || WrapTag != VALS[1].ToString())
                {
                    if (WrapTag == string.Empty || WrapTag.ToLower() == "(custom)")
                    {
                        WrapTag = VALS[0].ToString();
                    }
                }
            }
            #endregion

            try
            {
                System.Enum.Parse(typeof(HtmlTextWriterTag), WrapTag[0].ToString().ToUpper() + WrapTag.Substring(1).ToLower());

                if (!SuppressWrapperTags)
                {
                    base.RenderBeginTag(writer);
                }
            }
            catch
            {
                if (!SuppressWrapperTags)
                {
                    writer.RenderBeginTag(WrapTag + " id=\"" + this.UniqueID + "\"");
                }
            }
        }

        /// <summary>
        /// Uses the same capitalized parse as RenderBeginTag; an unknown or empty WrapTag falls
        /// back to the base tag.
        /// </summary>
        protected override HtmlTextWriterTag TagKey
        {
            get
            {
                try
                {
                    Type _taggetType = System.Web.UI.HtmlTextWriterTag.A.GetType();
                    char _wt = WrapTag[0];
                    return (HtmlTextWriterTag)Enum.Parse(_taggetType, _wt.ToString().ToUpper() + WrapTag.Substring(1).ToLower());
                }
                catch
                {
                    return (base.TagKey);
                }
                  
            }
        }

        #endregion

        #region Trial Version
        #endregion

        #region CheckIn/CheckOut
        #endregion

        #region Hide (Display) Property
        /// <summary>
        /// Changing the value inverts Visible, marks the control dirty and refills it in the
        /// designer; assigning the current value does nothing.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Alias for the 'Visible' property. Visible is set to mirror this value. This property is used to hide output, whereas Visible does not hide output in design time.")]
        public bool Hide
        {
            get
            {
                return _Hide;
            }
            set
            {
                if (_Hide != value)
                {
                    this._Hide = value;
                    this.Visible = !value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }
        #endregion

        #region Formatting Helper Functions

        /// <summary>
        /// Normalizes items that may have XML characters that we did not encode.
        /// </summary>
        public string NormalizeXml( string input )
        {
            // Escapes each bare "&" as "&amp;" but leaves the six listed entities alone, then
            // replaces <, >, " and ' with entities. For example, "A & B <x>" becomes "A &amp; B
            // &lt;x&gt;", while "&nbsp;" becomes "&amp;nbsp;". Null input throws, and the callers
            // below catch it.
            for (int x=0; x<input.Length; x++)
            {
                if (input[x] == char.Parse("&"))
                {
                    /* This means that the char has been encoded.
                     * In the event that THIS, specifically, is a char,
                     * we will want to put an amp right after it so
                     * browsers are not confused.
                     */

                    // We will want to skip over the exceptions that we KNOW are good.
                    // Don't encode them if they are in the string!

                    string sixChars = ""; // Used to hold &quot; and &apos;
                    string fiveChars = ""; // Used to hold &amp; and &#39;
                    string fourChars = ""; // Used to hold &lt; and &gt;

                    // Each window is taken only when enough characters remain, so Substring cannot
                    // run past the end; a window that is too short stays empty and matches
                    // nothing.
                    if (x + 6 <= input.Length)
                    {
                        sixChars = input.Substring(x, 6);
                    }
                    if (x + 5 <= input.Length)
                    {
                        fiveChars = input.Substring(x, 5);
                    }
                    if (x + 4 <= input.Length)
                    {
                        fourChars = input.Substring(x, 4);
                    }

                    if (!(fiveChars == "&amp;" || sixChars == "&quot;" || sixChars == "&apos;" || fourChars == "&lt;" || fourChars == "&gt;" || fiveChars == "&#39;"))
                    {
                        // They aren't exceptions - turn them into amps.
                        input = input.Insert(x + 1, "amp;");
                        x = x + 4; // we want to add 4, instead of 5, because the loop will automatically move the index to the next member of the array.
                    }
                }
            }

            input = input.Replace("<", "&lt;");
            input = input.Replace(">", "&gt;");
            input = input.Replace("\"", "&quot;");
            input = input.Replace("'", "&#39;");
            return input;
        }


        /// <summary>
        /// Given a ContentBase item, sets the .Title, .Comment, .Quicklink, and .HyperLink object values.
        /// </summary>
        protected void NormalizeBase(ref CommonData.ContentBase item)
        {
            try
            {
                item.Title = NormalizeXml(item.Title);
                item.Comment = NormalizeXml(item.Comment);
                item.QuickLink = NormalizeXml(item.QuickLink);

                item.HyperLink = "<a href=\"" + item.QuickLink + "\">" + item.Title + "</a>";
            }
            catch
            {
            }
        }

        /// <summary>
        /// Given an array of ContentBase items, sets the .Title, .Comment, .Quicklink, and .HyperLink object values for each one.
        /// </summary>
        protected void NormalizeBaseArray(ref CommonData.ContentBase[] items)
        {
            try
            {
                if (null != items)
                {
                    for (int i = 0; i < items.Length; i++)
                    {
                        NormalizeBase(ref items[i]);
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// A null array throws at Length and is swallowed by the catch, so the call returns without
        /// effect.
        /// </summary>
        protected void NormalizeBaseArray(ref BlogPostData[] items)
        {
            try
            {
                for (int i = 0; i < items.Length; i++)
                {
                    NormalizeBase(ref items[i]);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Same as the ContentBase version, but the blog post's Message is normalized as well.
        /// </summary>
        protected void NormalizeBase(ref BlogPostData item)
        {
            try
            {
                item.Title = NormalizeXml(item.Title);
                item.Message = NormalizeXml(item.Message);
                item.Comment = NormalizeXml(item.Comment);
                item.QuickLink = NormalizeXml(item.QuickLink);

                item.HyperLink = "<a href=\"" + item.QuickLink + "\">" + item.Title + "</a>";
            }
            catch
            {
            }
        }

        /// <summary>
        /// Shows the menu only to a logged-in user with write permission who either owns the item
        /// (UserID equals the current user) or has archive read permission. Preview pages, types
        /// 1111 and 7, and membership users without memberMenuActive get the plain link, which
        /// never carries a target attribute here. The menu path looks up the folder id and status
        /// through ContentAPI for each item, and its titles are fixed English text.
        /// </summary>
        protected string WrapDmsMenu(DirectoryContentData item, string linkTarget, bool IncludeIcon, bool memberMenuActive, long UserID)
        {
            if (!((Connection.UserID() > 0) &&                                          /* logged in and */
                    Connection.IsAllowed(0, 0, PermissionedAction.Write, PermissionedType.Implicit) &&     /* have write access and */
                        ((UserID == Connection.UserID()) ||                             /* is the owner or */
                         Connection.IsAllowed(0, 0, PermissionedAction.ArchiveRead, PermissionedType.Implicit))) || /* have read access to archive */
                Connection.api.CmsPreview ||                                         /* an edit/view page */
                item.Type == 1111 ||
                item.Type == 7 ||
                ((1 == Connection.api.RequestInformationRef.IsMembershipUser) &&             /* member? */
                  (!memberMenuActive)))
            {
                string display = string.Empty;

                if (EkConstants.IsAssetContentType((long)item.Type, true) && Convert.ToInt64(item.Type) != 104 && item.AssetData != null)
                {
                    if (EkFunctions.IsImage(System.IO.Path.GetExtension(item.AssetData.FileName)) == false)
                    {
                        if ((Convert.ToInt64(item.Type) == 102) ||
                                (Convert.ToInt64(item.Type) == 101) ||
                                (System.IO.Path.GetExtension(item.AssetData.FileName) == ".pdf"))
                        {
                            if (item.Quicklink.ToLower().IndexOf("downloadasset.aspx?id") == -1 && item.Quicklink.ToLower() != item.AssetData.FileName.ToLower())
                            {
                                display = display + "<a href=\"" + item.Quicklink + "\" title=\"" + item.Title + "\"";
                            }
                            else
                            {
                                display = display + "<a href=\"" + Connection.api.ApplicationPath + "DownloadAsset.aspx?id=" + item.Id + "\" title=\"" + item.Title + "\"";
                            }
                        }
                        else
                        {
                            display = display + "<a href=\"" + item.Quicklink + "\" title=\"" + item.Title + "\"";
                        }
                    }
                    else
                    {
                        display = display + "<a href=\"" + item.Quicklink + "\" title=\"" + item.Title + "\"";
                    }
                }
                else
                {
                    display = display + "<a href=\"" + item.Quicklink + "\" title=\"" + item.Title + "\"";
                }
                
                display = display + ">" + item.Title + "</a>";

                return display;
            }

            //markup
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            
            string guid = Guid.NewGuid().ToString();
            ContentAPI contAPI = new ContentAPI();

            string _infoKey = item.Id + item.LanguageId + guid;
            long content_folder_id = 0;
            content_folder_id = contAPI.GetFolderIdForContentId(item.Id);
            string content_status = contAPI.GetContentStatusById(item.Id);
            sb.Append("<div class=\"jallavik dmsWrapper\"");
            sb.Append(" id=\"dmsWrapper" + _infoKey + "\">");
            sb.Append("<input type=\"hidden\" value=\"" + this.ClientID + "\" class=\"dmsItemClientId\" name=\"dmsItemClientId" + _infoKey + "\"/>");
            sb.Append("<p class=\"dmsItemWrapper\"");
            sb.Append(" id=\"dmsItemWrapper" + _infoKey + "\"");
            sb.Append(" title=\"View Menu\">");
            //Array conversions for javascript
            sb.Append("<input type=\"hidden\" value='{\"id\":" + item.Id + ",");
            sb.Append("\"parentId\":" + content_folder_id + ",");
            sb.Append("\"languageId\":" + item.LanguageId + ",");
            sb.Append("\"guid\":\"" + guid + "\",");
            sb.Append("\"communityDocumentsMenu\":\"favorites\",");
            sb.Append("\"contentType\":" + Convert.ToInt64(item.Type) + ",");
            sb.Append("\"status\":\"" + content_status + "\",");
            sb.Append("\"dmsSubtype\":\"\"}' ");
            sb.Append("id=\"dmsContentInfo" + _infoKey + "\" />");
            sb.Append("<a");
            sb.Append(" id=\"dmsViewItemAnchor" + _infoKey + "\"");
            if (EkConstants.IsAssetContentType((long)item.Type, true) && Convert.ToInt64(item.Type) != 104)
            {
                sb.Append(" onclick=\"");
                if (OpenWithOfficeSupported(item.Type))
                {
                    if( item.AssetData != null && EkFunctions.IsImage(System.IO.Path.GetExtension(item.AssetData.FileName)) == false)
                    {
                        if ((Convert.ToInt64(item.Type) == 102) ||
                                (Convert.ToInt64(item.Type) == 101) ||
                                (System.IO.Path.GetExtension(item.AssetData.FileName) == ".pdf"))
                        {
                            sb.Append("Jallavik.DMSMenu.ViewMSOfficeFile(this.href);event.cancelBubble=true;\"");
                        }
                        else
                        {
                            sb.Append("Jallavik.DMSMenu.ViewMSOfficeFile(this.href);event.cancelBubble=true;return false;\"");
                        }
                    }
                    else
                    {
                        sb.Append("Jallavik.DMSMenu.ViewMSOfficeFile(this.href);event.cancelBubble=true;return false;\"");
                    }
                }
                else
                {
                    sb.Append("event.cancelBubble=true;\"");
                }
                sb.Append(" class=\"dmsViewItemAnchor\"");
                if(item.AssetData != null && EkFunctions.IsImage(System.IO.Path.GetExtension(item.AssetData.FileName)) == false)
                {
                    if ((Convert.ToInt64(item.Type) == 101) ||
                            (Convert.ToInt64(item.Type) == 102) ||
                            (System.IO.Path.GetExtension(item.AssetData.FileName) == ".pdf"))
                    {
                        if (item.Quicklink.ToLower().IndexOf("downloadasset.aspx?id") == -1 && item.Quicklink.ToLower() != item.AssetData.FileName.ToLower())
                        {
                            sb.Append(" href=\"" + item.Quicklink + "\"");
                        }
                        else
                        {
                            sb.Append(" href=\"" + Connection.api.ApplicationPath + "DownloadAsset.aspx?id=" + item.Id + "\"");
                        }
                    }
                    else
                    {
                        sb.Append(" href=\"" + item.Quicklink + "\"");
                    }
                }
                else
                {
                    sb.Append(" href=\"" + item.Quicklink + "\"");
                }
            }
            else
            {
                sb.Append(" onclick=\"event.cancelBubble=true;\"");
                sb.Append(" class=\"dmsViewItemAnchor\"");
                sb.Append(" href=\"" + item.Quicklink + "\"");
            }
            sb.Append(" title=\"View " + item.Title + "\"");
            sb.Append(" " + linkTarget + " ");
            sb.Append(">");
            sb.Append(item.Title);
            sb.Append(" </a>");
            sb.Append("</p>");
            sb.Append("</div>");

            return sb.ToString();

        }

        /// <summary>
        /// Builds a string containing the markup for the searchable tree menu for an xml document.
        /// </summary>
        /// <returns>a string containing the markup for displaying the tree menu</returns>
        protected string MakeTreeViewMarkUp(string xml, string searchHandler, bool postbackSearch)
        {
            //build the xml document and read the element of interest
            string markup = "";
            try
            {
                XmlDocument xDoc = new XmlDocument();
                xDoc.XmlResolver = null;
                xDoc.LoadXml(xml);

                if (xDoc != null)
                {
                    XmlElement root = xDoc.DocumentElement;
                    if (root != null)
                    {
                        markup = "<ul id=\"taxonomyFilter\">";
                        TraverseAllNodes(root, searchHandler, postbackSearch, ref markup);
                        markup += "</ul>";
                    }
                }
            }
            catch
            {
                //return an empty string so as to reset the dynamic list
                markup = "";
            }

            return (markup);
        }

        /// <summary>
        /// A node produces an li only when both its text and path attributes are non-empty. Nodes
        /// without them are passed through, so their qualifying children appear at the same level.
        /// A qualifying node with children opens a nested ul, which is closed after the recursion.
        /// The code expects element-only content, because other node types have no attribute
        /// collection and make the caller return an empty string.
        /// </summary>
        private void TraverseAllNodes(XmlNode node, string searchHandler, bool postbackSearch, ref string markup)
        {
            if (node != null)
            {
                bool hasChildNodes = false;
                // does the node have a text or path attribute?
                if ((node.Attributes["text"] != null) && (node.Attributes["text"].Value.ToString().Length > 0) && (node.Attributes["path"] != null) && (node.Attributes["path"].Value.ToString().Length > 0))
                {
                    if (node.HasChildNodes)
                    {
                        markup += "<li>";
                        if (postbackSearch)
                        {
                            // For postback search, "\" becomes "#eksep#" and an apostrophe becomes
                            // "#eksepquote#" in the path and text; otherwise "\" is doubled and
                            // the text is left raw. For example, "Top\Sub" becomes "Top#eksep#Sub"
                            // or "Top\\Sub".
                            markup += "<input class=\"searchTaxonomyPath\" type=\"checkbox\" onclick=\"" + searchHandler + "\" value=\"" + node.Attributes["path"].Value.ToString().Replace("\\", "#eksep#").Replace("'", "#eksepquote#") + "\" " + IsChecked(node.Attributes["checked"]) + "/>";
                            markup += "<span class=\"folder\">" + node.Attributes["text"].Value.ToString().Replace("'", "#eksepquote#") + "</span>";
                        }
                        else
                        {
                            markup += "<input class=\"searchTaxonomyPath\" type=\"checkbox\" onclick=\"" + searchHandler + "\" value=\"" + node.Attributes["path"].Value.ToString().Replace("\\", "\\\\") + "\" " + IsChecked(node.Attributes["checked"]) + "/>";
                            markup += "<span class=\"folder\">" + node.Attributes["text"].Value.ToString() + "</span>";
                        }
                        markup += "<ul>";
                        hasChildNodes = true;
                    }
                    else
                    {
                        markup += "<li>";
                        if (postbackSearch)
                        {
                            markup += "<input class=\"searchTaxonomyPath\" type=\"checkbox\" onclick=\"" + searchHandler + "\" value=\"" + node.Attributes["path"].Value.ToString().Replace("\\", "#eksep#").Replace("'", "#eksepquote#") + "\" " + IsChecked(node.Attributes["checked"]) + "/>";
                            markup += "<span class=\"file\">" + node.Attributes["text"].Value.ToString().Replace("'", "#eksepquote#") + "</span>";
                        }
                        else
                        {
                            markup += "<input class=\"searchTaxonomyPath\" type=\"checkbox\" onclick=\"" + searchHandler + "\" value=\"" + node.Attributes["path"].Value.ToString().Replace("\\", "\\\\") + "\" " + IsChecked(node.Attributes["checked"]) + "/>";
                            markup += "<span class=\"file\">" + node.Attributes["text"].Value.ToString() + "</span>";
                        }                        
                    }
                }

                foreach (XmlNode childNode in node.ChildNodes)
                {
                    TraverseAllNodes(childNode, searchHandler, postbackSearch, ref markup);
                }

                if ((node.Attributes["text"] != null) && (node.Attributes["text"].Value.ToString().Length > 0) && (node.Attributes["path"] != null) && (node.Attributes["path"].Value.ToString().Length > 0))
                {
                    if (hasChildNodes == true)
                    {
                        markup += "</ul>";
                    }
                    markup += "</li>";
                }
            }
        }

        /// <summary>
        /// Returns of string indicating that a checkbox is checked
        /// </summary>
        /// <param name="attrChecked">the xml attribute that tells us to check or not</param>
        /// <returns></returns>
        private string IsChecked(XmlAttribute attrChecked)
        {
            string result = "";
            if ((attrChecked != null) && (attrChecked.Value.ToLower() == "true"))
            {
                result = "checked=\"checked\"";
            }

            return (result);
        }
        #endregion
        #region Caching Methods

        /// <summary>
        /// Virtual method to check for a cached item.
        /// 
        /// Can be overridden if needing to test criteria 
        /// on whether we have a cached version.
        /// </summary>
        /// <returns>
        /// True ~ Can use cached version (item found)
        /// False ~ Must get fresh version (no item found)
        /// </returns>
        protected virtual bool IsCached()
        {
            return false;
        }

        /// <summary>
        /// Virtual method to wrap calls to check cache readiness for read operations.
        /// 
        /// Can be overriden and suppressed if the local control should not be permitted 
        /// to read a cached version, or override and replicate the logic differently
        /// </summary>
        /// <returns>
        /// True ~ We can use a cached version of the real object.
        /// False ~ We should not or cannot used a cached item, so retrieve the real/fresh object.
        /// </returns>
        protected virtual bool Cacheable()
        {
            return Cache.Cacheable();
        }

        /// <summary>
        /// Virtual method to wrap calls to get the cached version of the real object.
        /// 
        /// It further provides for post-processing, should one need to manipulate 
        /// the cached object further.
        ///	
        /// Can be overriden for specialized functionality.
        /// </summary>
        /// <param name="identifier">
        /// <returns>
        /// Cached object.
        /// Null if no cached object exists (should never see this).
        protected virtual object GetCache(string identifier)
        {
            return Cache.GetCache(identifier);
        }

        /// <summary>
        /// Virtual method to wrap calls to put a object into the cache
        /// 
        /// It further provides for pre-processing, should one need to 
        /// manipulate the cached object prior to pre-insertion -> don't 
        /// want to screw up the original object
        ///	
        /// Can be overriden for specialized functionality.
        /// </summary>
        /// <param name="identifier">
        /// <param name="cacheitem">Object to cache
        /// <returns>
        /// void
        /// 
        protected virtual void PutCache(string identifier, object cacheitem)
        {
            Cache.PutCache(identifier, cacheitem);
        }

        /// <summary>
        /// Virtual method to wrap calls to put a object into the cache
        /// 
        /// It further provides for pre-processing, should one need to 
        /// manipulate the cached object prior to pre-insertion -> don't 
        /// want to screw up the original object
        ///	
        /// Can be overriden for specialized functionality.
        /// </summary>
        /// <param name="identifier">
        /// <param name="cacheitem">Object to cache
        /// <param name="seconds">Time until expiration
        /// <returns>
        /// void
        /// 
        /// <remarks>
        /// The expiration provided in this overload should be <b>absolute</b>, not sliding
        /// </remarks>
        protected virtual void PutCache(string identifier, object cacheitem, double seconds)
        {
            Cache.PutCache(identifier, cacheitem, seconds);
        }
        #endregion
        #region Helper Methods
        /// <summary>
        /// Maps true to 1 and false to 0.
        /// </summary>
        protected int GetIntFromBool(bool value)
        {
            return value ? 1 : 0;
        }

        #endregion


        /// <summary>
        /// When ek_UserMenuType is "2", the toolbar CSS is added for members and non-members alike.
        /// When it is "3", the CSS is added only for devices not reported as HTML5. Any other
        /// value, or a missing setting, adds none.
        /// </summary>
        private bool AddToolbarCSS()
        {
            string menuType = ConfigurationManager.AppSettings["ek_UserMenuType"];
            if(menuType == "2"){
                if(Connection.api.RequestInformationRef.IsMembershipUser == 1){
                    try
                    {
                        return true;
                    }
                    catch
                    {
                        return false;
                    }

                }else return true;
            }
            else if (menuType == "3")
            {
                // don't add css in mobile browsers and old versions.
                Jallavik.Cms.IRequestInformationManager request = Jallavik.Cms.ObjectFactory.Get<Jallavik.Cms.IRequestInformationManager>();
                if (!request.GetRequestInformation().IsDeviceHTML5)
                    return true;
                else
                    return false;
            }
            return false;
        }
        #region Helper functions

        /// <summary>
        /// Copies urlparams with URL-encoded keys and raw values. For each name, a case-insensitive
        /// match is removed, and the name is re-added at the end when its value is non-empty; an
        /// empty value just removes it. For example, {id=5, page=2} with names ["page","sort"] and
        /// values ["","asc"] gives "?id=5&amp;sort=asc". An exception returns an empty string.
        /// </summary>
        internal string geturlstring(string[] names, string[] values, NameValueCollection urlparams)
        {
            string rValue = "";
            NameValueCollection params_location = new NameValueCollection();
            try
            {
                if (params_location != null)
                {
                    for (int i = 0; i < urlparams.Count; i++)
                    {
                        params_location.Add(HttpUtility.UrlEncode(urlparams.Keys[i]), urlparams[i]);
                    }
                }
                if (names != null && names.Length > 0)
                {
                    for (int i = 0; i < names.Length; i++)
                    {
                        int foundindex = -1;
                        for (int j = 0; j < params_location.Count; j++)
                        {
                            if (names[i].ToLower() == params_location.Keys[j].ToLower())
                            {
                                foundindex = j;
                                break;
                            }
                        }
                        if (foundindex > -1)
                        {
                            params_location.Remove(params_location.Keys[foundindex]);
                            // A name with no value at its index, or an empty value, only removes
                            // the existing parameter.
                            if (values.Length > i && values[i].Length > 0)
                            {
                                params_location.Add(names[i], values[i]);
                            }
                        }
                        else if (values.Length > i && values[i].Length > 0)
                        {
                            params_location.Add(names[i], values[i]);
                        }
                    }
                }
                for (int i = 0; i < params_location.Count; i++)
                {
                    rValue = rValue + params_location.Keys[i] + "=" + params_location[i];
                    if (i < params_location.Count - 1)
                    {
                        rValue += "&";
                    }
                }
                if (rValue.Length > 0)
                {
                    rValue = "?" + rValue;
                }
            }
            catch
            {
            }
            finally
            {
                urlparams = null;
            }
            return rValue;
        }

        /// <summary>
        /// Follows the same merge rules as geturlstring, but each value is passed through
        /// EkFunctions.UrlEncode and pairs are joined with "&amp;amp;" so the result can be placed
        /// in HTML markup.
        /// </summary>
        internal string getencodedurlstring(string[] names, string[] values, NameValueCollection urlparams)
        {
            string rValue = "";
            NameValueCollection params_location = new NameValueCollection();
            try
            {
                if (params_location != null)
                {
                    for (int i = 0; i < urlparams.Count; i++)
                    {
                        params_location.Add(HttpUtility.UrlEncode(urlparams.Keys[i]), urlparams[i]);
                    }
                }
                if (names != null && names.Length > 0)
                {
                    for (int i = 0; i < names.Length; i++)
                    {
                        int foundindex = -1;
                        for (int j = 0; j < params_location.Count; j++)
                        {
                            if (names[i].ToLower() == params_location.Keys[j].ToLower())
                            {
                                foundindex = j;
                                break;
                            }
                        }
                        if (foundindex > -1)
                        {
                            params_location.Remove(params_location.Keys[foundindex]);
                            if (values.Length > i && values[i].Length > 0)
                            {
                                params_location.Add(names[i], values[i]);
                            }
                        }
                        else if (values.Length > i && values[i].Length > 0)
                        {
                            params_location.Add(names[i], values[i]);
                        }
                    }
                }
                for (int i = 0; i < params_location.Count; i++)
                {
                    rValue = rValue + params_location.Keys[i] + "=" + EkFunctions.UrlEncode(params_location[i]);
                    if (i < params_location.Count - 1)
                    {
                        rValue += "&amp;";
                    }
                }
                if (rValue.Length > 0)
                {
                    rValue = "?" + rValue;
                }
            }
            catch
            {
            }
            finally
            {
                urlparams = null;
            }
            return rValue;
        }
        #endregion

        /// <summary>
        /// Keeping both Word styles and classes strips nothing. Keeping only styles strips classes,
        /// keeping only classes strips styles, and keeping neither applies the full MSWord filter.
        /// </summary>
        protected TelerikWeb.EditorStripFormattingOptions MSWordFilterOptions(SettingsData settings_data)
        {
            TelerikWeb.EditorStripFormattingOptions stripFormattingOptions = TelerikWeb.EditorStripFormattingOptions.MSWord;
            if (settings_data.PreserveWordStyles && settings_data.PreserveWordClasses)
            {
                stripFormattingOptions = TelerikWeb.EditorStripFormattingOptions.None;
            }
            else if (settings_data.PreserveWordStyles)
            {
                stripFormattingOptions = TelerikWeb.EditorStripFormattingOptions.MSWordNonCssRemoveClasses;
            }
            else if (settings_data.PreserveWordClasses)
            {
                stripFormattingOptions = TelerikWeb.EditorStripFormattingOptions.MSWordNonCssRemoveStyles;
            }
            return stripFormattingOptions;
        }
    }
}
