/*
 * Renders a paged list of the community groups under one taxonomy node as a web part, and serves
 * later pages through ASP.NET client callbacks instead of full postbacks. On a normal request,
 * Render writes a script function that calls the callback, and RenderContents runs Fill. Fill
 * checks the community-group feature, then ReadAll loads groups (from the application cache for
 * page 1, otherwise from the connection), and BuildOutput turns them into HTML and appends a
 * pager. A pager click reaches RaiseCallbackEvent, which sets the page and taxonomy, forces Fill,
 * and returns the URL-encoded Text plus a hidden page-index input. These methods share
 * _currentPage, _totalpages, _CommunityGroups, _CommunityGroupsDirectory and Text, so ReadAll must
 * run before BuildOutput or CanAdd read them.
 */
using System;
using System.ComponentModel;
using System.Xml;
using System.Collections.Specialized;
using System.Drawing.Design;
using System.Text;
using Jallavik.Cms.ToolBar;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Jallavik.Cms.Common.Cache;
using Jallavik.Cms.DataIO.LicenseManager;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Implements ICallbackEventHandler so the pager links can fetch another page of groups without
    /// a full postback.
    /// </summary>
    [DefaultProperty("TaxonomyId")]
    [ToolboxData("<{0}:CommunityGroupBrowser runat=server></{0}:CommunityGroupBrowser>")]
    public class CommunityGroupBrowser : EkXsltWebPart, ICallbackEventHandler
    {
        #region Member Variables

        /// <summary>
        /// Holds "Use Default", "None" or a CSS path; the constructor sets "Use Default", and
        /// RegisterCssTag hands it to RegisterCSS.
        /// </summary>
        private string _cssfile = "";
        private string _ControlName = "CommunityGroupBrowser";
        /// <summary>
        /// Stays 0 unless SetContentLanguage switched the API language; ResetContentLanguage
        /// restores the language only when this is non-zero.
        /// </summary>
        private int m_LangIDBak;
        private long _ObjectId;
        private bool WrapMe = true;
        private CustomAttributeList calCustom = new CustomAttributeList();
        private MarkupData _markupdata;
        private EkWebControl.ItemLinkTargets _itemLinkTarget;
        private EkWebControl.ItemLinkTargets _tagTemplateTarget; // target window for template
        private NameValueCollection PostBackData;
        private NameValueCollection _urlparams = new NameValueCollection();
        private string _imgpath = "";
        private string _ObjectParameter = string.Empty;
        private bool _EnablePaging = true;
        private bool _ExecuteFillOnCallBack = false;
        private string _callbackresult = "";
        private string _itemlink = "";
        private string _tagTemplate = "";
        /// <summary>
        /// Groups per page, where 0 means no limit; ReadAll replaces 0 with the request's paging
        /// size when that is positive.
        /// </summary>
        private int _PageSize = 0;
        /// <summary>
        /// One-based page number. Only page 1 is read from or written to the application cache, and
        /// RaiseCallbackEvent sets it from the callback arguments.
        /// </summary>
        private int _currentPage = 1;
        /// <summary>
        /// Mirrors _currentPage during a callback and is the value written into the hidden
        /// page-index input.
        /// </summary>
        private int pageindex = 1;
        /// <summary>
        /// Filled by reference from GetCommunityGroupDirectory or restored from the cache;
        /// AddPersistentPageLink uses it to decide whether a pager is drawn.
        /// </summary>
        private int _totalpages;
        private int _totalgroups;
        /// <summary>
        /// Hidden input markup built in RaiseCallbackEvent and appended after the list in the
        /// callback result.
        /// </summary>
        private string hdnPageIndex = "";
        private string _markupLanguage = "";
        /// <summary>
        /// Set to -1 until TaxonomyId is first assigned, after which it keeps that first taxonomy
        /// id.
        /// </summary>
        private long _baseid = -1;
        private string _searchtext = "";
        private int _avatarwidth = 48;
        private int _avatarheight = 48;
        /// <summary>
        /// Cache key, built on the first GetIdentifier call and reused for the control's lifetime.
        /// </summary>
        private string _identifier = string.Empty;

        #endregion

        #region Members

        private CommunityGroupData[] _CommunityGroups;
        private DirectoryAdvancedGroupData _CommunityGroupsDirectory;
        private bool HasCalledCreateXml = false;
        /// <summary>
        /// _seccache and _canadd memoize the CanAdd result, so the permission check runs at most
        /// once per control instance.
        /// </summary>
        private bool _seccache = false;
        private bool _canadd = false;

        #endregion

        #region Constructor
        /// <summary>
        /// Starts with the built-in table layout and the default stylesheet.
        /// </summary>
        public CommunityGroupBrowser()
        {
            base.DisplayXslt = "ListMembersTable";
            this._cssfile = "Use Default";
        }
        #endregion

        #region Member Functions

        #region helper functions

        #region AvatarWidth

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(48),
        Description("Gets or Sets the avatar width. 0 is unlimited.")
        ]
        public int AvatarWidth
        {
            get
            {
                return this._avatarwidth;
            }
            // SetDirty makes the next Fill rebuild the output, and DesignTimeFill refreshes the
            // designer preview with the new size.
            set
            {
                this.SetDirty();
                this._avatarwidth = value;
                this.DesignTimeFill();
            }
        }

        #endregion

        #region AvatarHeight

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(48),
        Description("Gets or Sets the avatar height. 0 is unlimited.")
        ]
        public int AvatarHeight
        {
            get
            {
                return this._avatarheight;
            }
            set
            {
                this.SetDirty();
                this._avatarheight = value;
                this.DesignTimeFill();
            }
        }

        #endregion

        #region MarkupLanguage

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("Enter name of a markup file that manages the display of this server control.")
        ]
        public string MarkupLanguage
        {
            get
            {
                return this._markupLanguage;
            }
            set
            {
                this.SetDirty();
                this._markupLanguage = value;
                this.DesignTimeFill();
            }
        }
        #endregion

        #region Stylesheet

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue("Use Default"),
        TypeConverter(typeof(CssTypeConverter)),
        Description("Sets the Css for the control.  Select either 'Use Default', 'None', or enter a path to a custom Css file."),
        Personalizable
        ]
        public string Stylesheet
        {
            get
            {
                return this._cssfile;
            }
            set
            {
                this._cssfile = value;
            }
        }
        #endregion

        #region MaxResults (PageSize)

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(0),
        Description("The number of community groups to show per page. If set to zero, there is no limit."),
        Personalizable(PersonalizationScope.Shared)
        ]
        public int MaxResults
        {
            get
            {
                return this._PageSize;
            }
            set
            {
                // Negative values are ignored and an unchanged value triggers no re-render; for
                // example, setting -5 leaves the current size, and setting 10 when it is 0 stores
                // 10, marks the control dirty and refreshes the designer.
                if ((_PageSize != value) && (value >= 0))
                {
                    this._PageSize = value; this.SetDirty(); this.DesignTimeFill();
                }
            }
        }
        #endregion

        #region CacheInterval

        [
        Bindable(true),
        Category("Jallavik"),
        Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, " +
                    "in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you " +
                    "set the CacheInterval property to 300 (three hundred)."),
        DefaultValue(0),
        Personalizable(PersonalizationScope.Shared)
        ]
        public virtual double CacheInterval
        {
            get { return base.cacheinterval; }
            set
            {
                // Only a changed interval marks the control dirty. ReadAll caches page 1 only when
                // this is greater than 0, and uses it as the cache duration in seconds.
                if (base.cacheinterval != value)
                {
                    base.cacheinterval = value; this.SetDirty(); this.DesignTimeFill();
                }
            }
        }

        #endregion

        #region LinkTarget

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(EkWebControl.ItemLinkTargets._self),
        Description("The target attribute of the link.")
        ]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get
            {
                return (this._itemLinkTarget);
            }
            set
            {
                this._itemLinkTarget = value;
            }
        }
        #endregion

        #region Link

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("The community group link. {0} is the group ID and {1} is the group name.")
        ]
        public string Link
        {
            get
            {
                return this._itemlink;
            }
            set
            {
                this._itemlink = value;
            }
        }

        #endregion

        #region TagTemplateTarget

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(EkWebControl.ItemLinkTargets._self),
        Description("The target attribute of the group tag links (_blank, _self, _parent or _top), to select opening in the same window, a popup, etc.")
        ]
        public EkWebControl.ItemLinkTargets TagTemplateTarget
        {
            get { return _tagTemplateTarget; }
            set
            {
                _tagTemplateTarget = value;
                this.SetDirty();
            }
        }
        #endregion

        #region TagTemplate

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        TypeConverter(typeof(FavoriteLinkConverter)),
        Description("The template to open and run a community search, when a tag is clicked (example: CommunitySearch.aspx).")
        ]
        public string TagTemplate
        {
            get
            {
                return this._tagTemplate;
            }
            set
            {
                this._tagTemplate = value;
                this.SetDirty();
            }
        }

        #endregion

        #region Xslt

        [
        Bindable(true),
        Category("Jallavik"),
        TypeConverter(typeof(XsltCommunityGroupMembersDataTypeConverter)),
        DefaultValue("ListMembersTable"),
        Description("The Xslt to use to render the control (optional)"),
        Personalizable(PersonalizationScope.Shared)
        ]
        public override string DisplayXslt
        {
            get
            {
                return this._displayXslt;
            }
            set
            {
                // The comparison stops a reassignment of the same XSLT name from forcing a
                // rebuild.
                if (base._displayXslt != value)
                {
                    this.SetDirty();
                    base._displayXslt = value; this.DesignTimeFill();
                }
            }
        }

        #endregion

        #region ObjectID

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue("0"),
        Description("Enter the ID number of the taxonomy or category to appear in this server control. Root is 0."),
        Editor(typeof(Jallavik.Cms.Controls.TaxonomyIdUiTypeEditor), typeof(UITypeEditor)),
        Browsable(true)
        ]
        public long TaxonomyId
        {
            get
            {
                return _ObjectId;
            }
            set
            {
                if (_ObjectId != value)
                {
                    // Only the very first assignment is copied into _baseid; later changes,
                    // including those made by RaiseCallbackEvent, leave it alone.
                    if (_baseid == -1)//set it right away!
                    {
                        _baseid = value;
                    }
                    // Changing the taxonomy marks the control dirty so the next Fill reloads the
                    // groups.
                    _ObjectId = value; this.SetDirty(); DesignTimeFill();
                }
            }
        }
        #endregion

        #endregion

        #region logicfunctions

        /// <summary>
        /// When a LanguageID is set, saves the current API content language in m_LangIDBak and
        /// switches to LanguageID. Otherwise it copies the API language to apiSupport so both
        /// objects agree. ReadAll calls this before reading data and calls ResetContentLanguage
        /// afterwards.
        /// </summary>
        protected void SetContentLanguage()
        {
            if (LanguageID != 0)    // 0=no language specified; default to module
            {
                m_LangIDBak = this.Connection.api.ContentLanguage; // for resetting on exit
                this.Connection.api.ContentLanguage = LanguageID;
            }
            else
            {
                this.Connection.api.ContentLanguage = this.Connection.api.ContentLanguage;
                this.Connection.apiSupport.ContentLanguage = this.Connection.api.ContentLanguage;
            }

        }

        /// <summary>
        /// Restores the directory, group array and page and group totals from the application
        /// cache, but only for page 1 outside preview. A miss, an exception from the cache, or a
        /// failed cast all leave _CommunityGroupsDirectory null, which tells ReadAll to fetch from
        /// the connection.
        /// </summary>
        private void ReadCacheItem()
        {
            if (!(this.Preview) && _currentPage == 1)
            {
                try
                {
                    System.Collections.Generic.Dictionary<string, object> cachedObj = Jallavik.Cms.Common.Cache.ApplicationCache.Get<System.Collections.Generic.Dictionary<string, object>>(this.GetIdentifier());
                    if (cachedObj != null)
                    {
                        //bring it back
                        _CommunityGroupsDirectory = cachedObj["this._CommunityGroupsDirectory"] as DirectoryAdvancedGroupData;
                        _CommunityGroups = cachedObj["this._CommunityGroups"] as CommunityGroupData[];
                        _totalpages = (int)cachedObj["this._totalpages"];
                        _totalgroups = (int)cachedObj["this._totalgroups"];
                    }
                    else
                    {
                        _CommunityGroupsDirectory = null;
                    }
                }
                catch
                {
                    //cache isn't working
                    _CommunityGroupsDirectory = null;
                }
            }
            else
            {
                _CommunityGroupsDirectory = null;
            }
        }

        /// <summary>
        /// Builds the key from taxonomy, search text, language, page size, page, user id and the
        /// preview flag. For example, taxonomy 12, empty search, language 1033, size 10, page 1 and
        /// user 5 give "CommunityGroupBrowser_12__1033_10_1_5_ " followed by
        /// GetIntFromBool(Preview). Because the key is memoized, it reflects the state at the first
        /// call, and ReadCacheItem makes that call before ReadAll substitutes the request paging
        /// size.
        /// </summary>
        private string GetIdentifier()
        {
            if (string.IsNullOrEmpty(_identifier))
            {
                _identifier = "CommunityGroupBrowser_" + TaxonomyId + '_' + _searchtext + '_' + LanguageID.ToString() + '_' + _PageSize + '_' + _currentPage + '_' + Connection.UserID() + "_ " + GetIntFromBool(Preview);
            }
            return _identifier;
        }

        /// <summary>
        /// Undoes SetContentLanguage. When no language was switched, m_LangIDBak is 0 and the API
        /// language is left as it is.
        /// </summary>
        protected void ResetContentLanguage()
        {
            if (m_LangIDBak != 0)
            {
                this.Connection.api.ContentLanguage = m_LangIDBak;
            }
        }

        /// <summary>
        /// Loads data only at run time. The order is: set the language, try the cache, default the
        /// page size, fetch if the cache missed, cache page 1, read markup, then restore the
        /// language. A TaxonomyId of 0 or less produces an empty directory object without a fetch.
        /// </summary>
        protected void ReadAll()
        {
            if (!(this.DesignTime))
            {
                this._imgpath = ((Jallavik.Cms.CommonApi)Connection.api).AppImgPath;
                this.SetContentLanguage();
                this.ReadCacheItem();
                long reqsize = this.Connection.api.RequestInformationRef.PagingSize;
                // Uses the site's paging size when MaxResults is 0, so "no limit" still pages when
                // the request defines a size.
                if (_PageSize == 0 && this.Connection.api.RequestInformationRef.PagingSize > 0)
                {
                    _PageSize = this.Connection.api.RequestInformationRef.PagingSize;
                }

                if ((this._CommunityGroupsDirectory == null))
                {
                    if (TaxonomyId > 0)
                    {
                        this._CommunityGroupsDirectory = this.Connection.GetCommunityGroupDirectory(TaxonomyId, true, this._searchtext, "", this._currentPage, this._PageSize, ref this._totalpages, ref this._totalgroups);
                    }
                    else
                    {
                        this._CommunityGroupsDirectory = new DirectoryAdvancedGroupData();
                    }

                    // A null fetch result becomes an empty array so that later reads of
                    // _CommunityGroups.Length, such as in RaiseCallbackEvent, do not fail.
                    if ((this._CommunityGroupsDirectory != null))
                    {
                        this._CommunityGroups = this._CommunityGroupsDirectory.DirectoryItems;
                    }
                    else
                    {
                        this._CommunityGroups = (CommunityGroupData[])Array.CreateInstance(typeof(CommunityGroupData), 0);
                    }

                    // Writes to the cache only for a fresh fetch of page 1, at run time, outside
                    // preview, with a non-null result, a cacheable state and a positive
                    // CacheInterval. The four values go in one dictionary under the same key
                    // ReadCacheItem reads.
                    if ((this.RunTime && !(this.Preview) && _currentPage == 1 && (this._CommunityGroupsDirectory != null) && this.Cache.Cacheable(false) && (this.CacheInterval > 0)))
                    {
                        System.Collections.Generic.Dictionary<string, object> cacheobj = new System.Collections.Generic.Dictionary<string, object>();
                        cacheobj.Add("this._CommunityGroupsDirectory", this._CommunityGroupsDirectory);
                        cacheobj.Add("this._CommunityGroups", this._CommunityGroups);
                        cacheobj.Add("this._totalpages", this._totalpages);
                        cacheobj.Add("this._totalgroups", this._totalgroups);

                        Jallavik.Cms.Common.Cache.ApplicationCache.Insert(this.GetIdentifier(), cacheobj, this.CacheInterval);
                    }
                }

                if (this.MarkupLanguage.Length > 0)
                {
                    // During a callback RaiseCallbackEvent has already filled PostBackData from
                    // the callback arguments; otherwise the request parameters are used for the
                    // markup.
                    if ((this.PostBackData == null) && RunTime)
                    {
                        this.PostBackData = HttpContext.Current.Request.Params;
                    }

                    this._markupdata = Markup.ReadMarkup(this.MarkupLanguage, "CommunityGroupMembers", this.Page, this.PostBackData);
                }

                this.ResetContentLanguage();
            }
        }
        #endregion

        #region eventhandlers

        /// <summary>
        /// Returns true when the second standard value supplied by DynamicContentIDTypeConverter
        /// has the text "0".
        /// </summary>
        protected bool Static
        {
            get
            {
                DynamicContentIDTypeConverter conv = new DynamicContentIDTypeConverter();
                System.ComponentModel.TypeConverter.StandardValuesCollection vals = new System.ComponentModel.TypeConverter.StandardValuesCollection(conv.GetStandardValues());
                if (vals[1].ToString() == "0")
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
        /// Turning off DoInitFill delays the data load until RenderContents or a callback calls
        /// Fill. jQuery, ThickBox and the control CSS are always registered, but ajax.js is
        /// included only on normal run-time requests, not during callbacks.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            this.DoInitFill = false;

            RegisterJQueryScript();
            RegisterThickBoxScript();
            RegisterThickBoxCSS();
            RegisterCssTag();
            if ((RunTime && !(this.Page.IsCallback)))
            {
                Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
            }
            base.OnInit(e);
        }
        /// <summary>
        /// If the community-group feature is locked, puts the locked message in Text at design time
        /// or in _Error at run time, and clears Dirty so nothing is built. Otherwise it rebuilds
        /// only when the control is dirty and CallBackCheck passes, or when RaiseCallbackEvent
        /// forces it. SetClean stops a second render in the same request from loading again.
        /// </summary>
        public override void Fill()
        {
            if (!Connection.IsFeatureEnable(Feature.CommunityGroup, RunTime))
            {
                if (DesignTime)
                {
                    this.Text = string.Format(Connection.GetMessage("feature locked error"));
                }
                else
                {
                    this._Error = string.Format(Connection.GetMessage("feature locked error"));
                }
                this.Dirty = false;
                return;
            }
            if ((this.Dirty && this.CallBackCheck()) || this._ExecuteFillOnCallBack)
            {
                this._FillCount++;
                this.ReadAll();
                this.BuildOutput();
                this.SetClean();
            }
        }

        /// <summary>
        /// At run time, places the HTML inside the toolbar menu object, titled with host, URL,
        /// ClientID and ID. Any exception falls back to the unwrapped HTML. At design time the HTML
        /// is returned unchanged.
        /// </summary>
        public override string Wrap(string Html)
        {
            string html;

            if (this.RunTime)
            {
                try
                {
                    EkWebMenu m = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                    m.MenuContent.Append(Html);
                    m.ObjectInformation.ObjectTitle = Context.Request.ServerVariables["HTTP_HOST"] + Context.Request.ServerVariables["URL"] + ClientID + this.ID;
                    m.ObjectInformation.ObjectLanguage = this.Connection.api.RequestInformationRef.ContentLanguage;
                    m.DisplayType.DisplayType = m.DisplayType.ContentRating;
                    html = m.Render().ToString();
                }
                catch (Exception)
                {
                    html = Html;
                }
            }
            else
            {
                return Html;
            }
            return html;
        }

        /// <summary>
        /// Writes a script function named _LoadCommunityGroupDirectory plus the ClientID. It joins
        /// context and args with "&amp;" and passes the result to the ASP.NET callback, with
        /// IAjax.DisplayResult and IAjax.DisplayError handling the reply. The pager onclick
        /// handlers call this function, so it is emitted only on normal run-time requests when
        /// paging or markup is on.
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            if ((RunTime && !(this.Page.IsCallback)))
            {
                string csses = "";
                if (_EnablePaging || this.MarkupLanguage != "")
                {
                    csses = this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n");
                    writer.Write(" function _LoadCommunityGroupDirectory" + this.ClientID + "(args,context){args=context+\"&\"+args;" + csses + "}\n");
                    writer.Write(" // --> \n  </script>");
                }
            }

            base.Render(writer);
        }

        /// <summary>
        /// Notes whether Text was empty before Fill so that it can be cleared after writing; a
        /// later render then rebuilds instead of reusing stale output. When the control is hidden
        /// or produced nothing, a placeholder naming the taxonomy is written. Any exception writes
        /// ErrorNotice and keeps the details in _Error.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                bool clearText = false;
                if (Text.Trim() == string.Empty)
                {
                    clearText = true;
                }

                this.Fill();

                if (this.Hide == false && (Text.Trim().Length > 0))
                {
                    writer.Write(Text);
                }
                else
                {
                    writer.Write(DesignTimeParse(_ControlName + "[TaxonomyId=" + TaxonomyId + "]"));
                }

                if (clearText)
                {
                    this.ClearText();
                }

                base.RenderContents(writer);
            }
            catch (Exception e)
            {
                writer.Write(ErrorNotice);
                _Error = e.ToString();
            }
        }

        /// <summary>
        /// Builds only when Text is empty, which is why RaiseCallbackEvent clears Text before a
        /// second Fill. Any XSLT other than "ListMembersTable" or "ListMembersDiv"
        /// (case-insensitive) goes through CreateXml and GetDisplayString; those two names, or an
        /// empty name, use GetDefaultDisplayString.
        /// </summary>
        protected override void BuildOutput()
        {
            if (Text.Trim() == String.Empty)
            {
                try
                {
                    if (DisplayXslt != "" && DisplayXslt.ToLower() != "listmemberstable" && DisplayXslt.ToLower() != "listmembersdiv")
                    {
                        CreateXml();
                        Text += GetDisplayString();
                    }
                    else
                    {
                        Text += GetDefaultDisplayString();
                    }

                    // The paged output is also stored as the callback result. The function name
                    // passed here makes the pager use onclick callbacks rather than plain hrefs.
                    if (Text.Length > 0 && _EnablePaging == true)
                    {
                        Text = AddPersistentPageLink(Text, this._totalpages, this._currentPage, ClientID, "_LoadCommunityGroupDirectory" + this.ClientID, "");
                        _callbackresult = Text;
                    }

                }
                catch (WsDneException)
                {
                    Text = DesignTimeParse(_ControlName + "[TaxonomyId=" + TaxonomyId + "]");
                }
                catch (NullReferenceException)
                {
                    Text = DesignTimeParse(_ControlName + "[TaxonomyId=" + TaxonomyId + "]");
                }
                catch (Exception e)
                {
                    Text = DesignTimeParse(_ControlName + "[TaxonomyId=" + TaxonomyId + "] - error occured");
                    _Error = e.ToString();
                }
            }
        }

        /// <summary>
        /// Returns the built Text whatever the value of WrapMe.
        /// </summary>
        public override string ToString()
        {
            if (this.WrapMe)
            {
                return Text;
            }
            else
            {
                return Text;
            }
        }

        /// <summary>
        /// At design time, loads empty.xml once when the document is still empty. At run time,
        /// every read calls CreateXml. Setting the document marks the control dirty.
        /// </summary>
        public override XmlDocument XmlDoc
        {
            get
            {
                if (DesignTime)
                {
                    if (_Doc.InnerXml.Trim().Length == 0)
                    {
                        _Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
                    }
                }
                else
                {
                    CreateXml();
                }
                return _Doc;
            }
            set
            {
                this.SetDirty();
                _Doc = value;
            }
        }

        /// <summary>
        /// Registers the Stylesheet choice at run time, with csslib/communitygroupmembers.css under
        /// the application path as the default file.
        /// </summary>
        protected void RegisterCssTag()
        {
            if ((this.RunTime))
            {
                this.RegisterCSS(this.Stylesheet, "communitygroupmembers", this.Connection.GetApplicationPath() + "csslib/communitygroupmembers.css");
            }
        }

        /// <summary>
        /// Returns Text unchanged unless there is more than one page. Otherwise it puts Text in the
        /// first row of a table and the navigation in the second. First and Previous are disabled
        /// spans on page 1, and Next and Last are disabled on the last page. For example, page 2 of
        /// 3 links First and Previous to page 1 and Next and Last to page 3.
        /// </summary>
        protected string AddPersistentPageLink(string Text, int TotalPages, int PageIndex, string ControlId, string Function, string CustomParam)
        {
            string parse = Text;
            if (TotalPages > 1)
            {
                StringBuilder navline = new StringBuilder();
                StringBuilder navText = new StringBuilder();

                navline.Append("<table>");
                string request_path = "";

                // A plain-link base path is only needed when no script function is given; it is
                // PATH_INFO plus "?" plus CustomParam.
                if ((RunTime) && (Function.Length == 0))
                {
                    request_path = this.Page.Request.ServerVariables["PATH_INFO"] + "?" + CustomParam;
                }

                //previous
                if (PageIndex == 1)
                {
                    navText.Append("<span class=\"but_first_disable\" id=\"ecmFirst\" >" + "[First]</span>");
                    navText.Append("\t<span class=\"but_previous_disable\" id=\"ecmPrevious\" >" + "[Previous]</span>");
                }
                else
                {
                    // Each onclick passes IAjax.getArguements() and a string of control id, page
                    // and taxonomy id to the function Render emitted, and those parameters come
                    // back as eventArgs in RaiseCallbackEvent.
                    if (Function.Length > 0)
                    {
                        navText.Append("<span id=\"ecmFirst\" class=\"but_first\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=1&amp;__ecmid=" + TaxonomyId + "');\">" + "[First]</a></span>");
                        navText.Append("\t<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "&amp__ecmid=" + TaxonomyId + "');\">" + "[Previous]</a></span>");
                    }
                    else
                    {
                        navText.Append("<span id=\"ecmFirst\" class=\"but_first\"><a href=\"" + request_path + "&amp;__ecmcurrentpage=1&amp__ecmid=" + TaxonomyId + "\">" + "[First]</a></span>");
                        navText.Append("\t<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"" + request_path + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "&amp__ecmid=" + TaxonomyId + "\">" + "[Previous]</a></span>");
                    }
                }

                //Next-Last
                if (PageIndex == TotalPages)
                {
                    navText.Append("\t<span class=\"but_next_disable\" id=\"ecmNext\" >" + "[Next]</span>");
                    navText.Append("\t<span class=\"but_last_disable\" id=\"ecmLast\" >" + "[Last]</span>");
                }
                else
                {
                    if (Function.Length > 0)
                    {
                        navText.Append("\t<span id=\"ecmNext\" class=\"but_next\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "&amp__ecmid=" + TaxonomyId + "');\">" + "[Next]</a></span>");
                        navText.Append("\t<span id=\"ecmLast\" class=\"but_last\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=" + TotalPages + "&amp__ecmid=" + TaxonomyId + "');\">" + "[Last]</a></span>");
                    }
                    else
                    {
                        navText.Append("\t<span id=\"ecmNext\" class=\"but_next\"><a href=\"" + request_path + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "&amp__ecmid=" + TaxonomyId + "\">" + "[Next]</a></span>");
                        navText.Append("\t<span id=\"ecmLast\" class=\"but_last\"><a href=\"" + request_path + "&amp;__ecmcurrentpage=" + TotalPages + "&amp__ecmid=" + TaxonomyId + "\">" + "[Last]</a></span>");
                    }
                }
                navline.Append("<tr><td>" + parse + "</td></tr>");
                navline.Append("<tr><td>");
                navline.Append(navText.ToString());
                navline.Append("</td></tr>");
                navline.Append("</table>");
                parse = navline.ToString();
                navline = null;
            }
            return parse;
        }

        /// <summary>
        /// True only when the directory id and TaxonomyId are both 0 or both positive, at run time,
        /// for a logged-in user (id above 0) allowed by CanCreateGroups. The result is computed
        /// once and then reused. It reads _CommunityGroupsDirectory, so ReadAll must have set it
        /// first.
        /// </summary>
        public bool CanAdd()
        {

            if (!(this._seccache))
            {
                this._canadd = ((((this._CommunityGroupsDirectory.DirectoryId == 0) && (TaxonomyId == 0)) || ((this._CommunityGroupsDirectory.DirectoryId > 0) && (TaxonomyId > 0))) && this.RunTime && this.Connection.UserID() > 0 && this.Connection.CanCreateGroups(this.Connection.UserID()));
                this._seccache = true;
            }
            return this._canadd;
        }

        #endregion

        #region UI helper functions

        /// <summary>
        /// At design time returns the supplied default; at run time looks up the resource string,
        /// ignoring the default.
        /// </summary>
        private string GetMsg(string resourcestring, string dfltstring)
        {
            if (DesignTime)
            {
                return dfltstring;
            }
            else
            {
                return ((Jallavik.Cms.CommonApi)Connection.api).EkMsgRef.GetMessage(resourcestring);
            }
        }

        #endregion

        #region Helper Functions

        /// <summary>
        /// Returns an empty string unless URL aliasing and user aliasing are both enabled and a
        /// non-empty alias exists for the group, looked up with language 0 and the community-group
        /// target type.
        /// </summary>
        private string GetGroupAlias(long groupId)
        {

            string alias = "";
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasSettings aliasProperties = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasSettingsManager().Get();
            if (aliasProperties.IsAliasingEnabled && aliasProperties.IsUserAliasingEnabled)
            {
                Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData foundAlias = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasManager().GetAlias(groupId, 0, Common.EkEnumeration.TargetType.CommunityGroup);
                if ((foundAlias != null) && !string.IsNullOrEmpty(foundAlias.Alias))
                {
                    alias = foundAlias.Alias;
                }
            }
            return alias;
        }
        #endregion

        #region callback functions

        /// <summary>
        /// Returns what RaiseCallbackEvent built, or what BuildOutput stored, for the ASP.NET
        /// callback reply.
        /// </summary>
        public string GetCallbackResult()
        {
            return (this._callbackresult);
        }

        /// <summary>
        /// Parses eventArgs as a query string made of the script's context and args.
        /// Convert.ToInt32 and Convert.ToInt64 turn a missing value into 0, so a missing __ecmid
        /// keeps the current TaxonomyId.
        /// </summary>
        public void RaiseCallbackEvent(string eventArgs)
        {
            this._callbackresult = "";
            this.PostBackData = new NameValueCollection();

            this.PostBackData = HttpUtility.ParseQueryString(eventArgs);
            string contentText = PostBackData["ContributionText"];
            MessageBoardData msg = new MessageBoardData();

            this._currentPage = Convert.ToInt32(this.PostBackData["__ecmcurrentpage"]);
            this.pageindex = this._currentPage;
            long _objid = Convert.ToInt64(this.PostBackData["__ecmid"]);
            string action = this.PostBackData["__ecmmsgaction" + this.ClientID];

            // Forces Fill to rebuild even though the control was not marked dirty, and clears any
            // search text so the directory is browsed unfiltered.
            this._ExecuteFillOnCallBack = true;
            this._searchtext = "";
            if (_objid != 0)
            {
                TaxonomyId = _objid;
            }

            this.hdnPageIndex = "<input type=\"hidden\" id=\"" + ClientID + "_pageindex\" value=\"" + pageindex + "\">";

            this.Fill();

            // If the requested page came back empty, for example page 4 after the groups shrink to
            // 3 pages, retries one page earlier. Text is cleared first because BuildOutput only
            // builds when Text is empty. Page 1 is never stepped below.
            if (
              _CommunityGroups.Length < 1
              )
            {
                eventArgs = eventArgs.Replace("__ecmcurrentpage=" + Convert.ToString(_currentPage), "__ecmcurrentpage=" + Convert.ToString(_currentPage - 1));
                this.PostBackData = HttpUtility.ParseQueryString(eventArgs);
                if (pageindex > 1)
                {
                    --this.pageindex;
                    this._currentPage = this._currentPage - 1;
                    this.Text = "";
                    this.Fill();
                }
            }

            // The reply is the URL-encoded list followed by the URL-encoded hidden page-index
            // input; callbackwrap is turned off for this reply.
            this._callbackresult = Markup.UrlEncode(Text) + Markup.UrlEncode(hdnPageIndex);
            this.callbackwrap = false;
        }
        #endregion

        #endregion
    }
}
