/*
 * Renders a tag cloud web control. It reads tags either for a single object named in the query
 * string or for a whole cloud built from the configured order, type, language and size, then turns
 * each tag's count into one of seven CSS size classes. Fill is the hub: it checks the community
 * feature, calls ReadAll to load tags and their weight statistics, then calls BuildOutput to
 * produce Text, either as a built-in HTML list or as XML passed through an XSLT. RenderContents
 * calls Fill and writes Text, while RaiseCallbackEvent forces a fill from client callback
 * arguments and packs the result for GetCallbackResult. The small converter classes at the end
 * supply fixed designer choices for three string properties.
 */
namespace Jallavik.Cms.Controls
{
    using Jallavik.Cms;
    using Jallavik.Cms.API;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.DataIO.LicenseManager;
    using System;
    using System.Collections;
    using System.Collections.Specialized;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Data;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Xml;
    using System.Linq;

    [DefaultProperty(""), ToolboxData("<{0}:TagCloud runat=server></{0}:TagCloud>")]
    public class TagCloud : Jallavik.Cms.Controls.EkXsltWebPart, ICallbackEventHandler
    {
        /// <summary>
        /// Backs DisplayXslt. "Builtin", in any case, selects the HTML list from
        /// GetDefaultDisplayString, and any other non-empty value is treated as an XSLT path.
        /// </summary>
        private string _XsltPath = string.Empty;
        #region Member Variables - Properties

        private string _cssfile = "";
        private string _ControlName = "TagCloud";
        private bool WrapMe = true;
        private string _applpath = "";
        private string _imgpath = "";
        /// <summary>
        /// Content language saved by SetContentLanguage so that ResetContentLanguage can put it
        /// back. It stays 0 when the control has no LanguageID, and 0 means there is nothing to
        /// restore.
        /// </summary>
        private int m_LangIDBak;
        
        /// <summary>
        /// Payload returned by GetCallbackResult. RaiseCallbackEvent rebuilds it on each callback,
        /// and BuildOutput also sets it when paging is on.
        /// </summary>
        private string _callbackresult = "";
        private int _currentPage = 1;
        private string _itemlink = "";
        private int pageindex = 1;
        private string hdnPageIndex = "";
        private string _markupLanguage = "";
        private MarkupData _markupdata;
        private EkWebControl.ItemLinkTargets _itemLinkTarget;
        /// <summary>
        /// Name-value input for markup reading. At run time it is the current request's parameters,
        /// and during a callback it is the parsed callback argument string.
        /// </summary>
        private NameValueCollection PostBackData;
        /// <summary>
        /// Set by RaiseCallbackEvent so that Fill reads and builds even when the control is not
        /// dirty.
        /// </summary>
        private bool _ExecuteFillOnCallBack;
        private bool _EnablePaging;
        /// <summary>
        /// Set once CreateXml has run, so CreateXml triggers Fill at most once when tag data is
        /// missing.
        /// </summary>
        private bool HasCalledCreateXml;
        private Jallavik.Cms.Community.TagCloud _tagCloud;
        /// <summary>
        /// Receives the total from GetTagCloud by reference. The single-object path in ReadAll
        /// leaves it unchanged.
        /// </summary>
        private int _iTotal;
        private double _mean;
        private double _stdDev;
        /// <summary>
        /// Tag counts as doubles, in the same order as _tagCloud.Tags. ReadAll derives _mean and
        /// _stdDev from them, and both are fed to NormalizeWeight.
        /// </summary>
        private double[] _ItemWeights = (double[])Array.CreateInstance(typeof(double), 0);
        private string m_orderby;
        private string m_TagOrderByDirection;
        private string m_TagType;
        private int m_maxTags;
        /// <summary>
        /// Seven size classes from smallest to largest, indexed by NormalizeWeight minus one. That
        /// call must therefore return 1 through 7; a result of 0 or 8 would throw
        /// IndexOutOfRangeException.
        /// </summary>
        private string[] _cssclasses = new string[] { "ektagcloudxxsmall", "ektagcloudxsmall", "ektagcloudsmall", "ektagcloudmedium", "ektagcloudlarge", "ektagcloudxlarge", "ektagcloudxxlarge" };
        protected string _dynamicParameter = string.Empty;

        #endregion

        #region Class Factory

        public TagCloud()
        {
            // These defaults mirror the DefaultValue attributes for the XSLT, stylesheet, order,
            // direction, tag type and query parameter.
            this._XsltPath = "Builtin";
            _cssfile = "Use Default";

            OrderBy = "Text";
            OrderByDirection = "Ascending";
            TagType = "User";
            DynamicParameter = "id";
        }

        #endregion

        #region Properties

        [Bindable(true), Category("Jallavik"), DefaultValue("Text"), TypeConverter(typeof(TagOrderByTypeConverter)),
        Description("The criteria by which the tags are ordered. Choices are TaggedCount and Text")]
        public string OrderBy
        {
            get
            {
                return m_orderby;
            }
            set
            {
                // The value is stored after the control is marked dirty and before DesignTimeFill
                // runs, so any fill it triggers sees the new order.
                SetDirty();
                m_orderby = value;
                DesignTimeFill();
            }
        }

        [Bindable(true), Category("Jallavik"), TypeConverter(typeof(OrderByDirectionTypeConverter)), DefaultValue("Ascending"),
        Description("Select the direction of the TagOrderBy property. Choose Ascending or Descending.")]
        public string OrderByDirection
        {
            get
            {
                return m_TagOrderByDirection;
            }
            set
            {
                // This setter does not mark the control dirty. ReadAll maps exactly "Ascending" to
                // ascending and every other value, including "ascending", to descending.
                m_TagOrderByDirection = value;
            }
        }

        [Bindable(true), Category("Jallavik"), TypeConverter(typeof(TagTypeTypeConverter)), DefaultValue("User"),
        Description("Select whether the control displays tags for a user, community group, content, or library item. Choices are User, CommunityGroup, Content, and Library.")]
        public string TagType
        {
            get
            {
                return m_TagType;
            }
            set
            {
                // ReadAll parses this value case-insensitively into CMSObjectTypes, but Fill and
                // GetDefaultDisplayString compare it with exact-case strings.
                m_TagType = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(""),
        Description("Identify the template markup file that controls the display of the server control.")]
        public string MarkupLanguage
        {
            get
            {
                return _markupLanguage;
            }
            set
            {
                SetDirty();
                _markupLanguage = value;
                DesignTimeFill();
            }
        }

        [Bindable(true), Category("Jallavik"),  DefaultValue("Use Default"), TypeConverter(typeof(CssTypeConverter)),
        Description("Specify the path to a style sheet for use with the sever control. The location can be relative or absolute. Leave blank to use the default style sheet."), Personalizable()]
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

        [Bindable(true), Category("Jallavik"), DefaultValue(0),
        Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."), Personalizable()]
        public virtual double CacheInterval
        {
            get
            {
                return base._IntervalSeconds;
            }
            set
            {
                // Only a real change marks the control dirty, so assigning the same interval again
                // does not force a reread.
                if (base._IntervalSeconds != value)
                {
                    base._IntervalSeconds = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(EkWebControl.ItemLinkTargets._self),
        Description("Determines the type of window that appears on this Web form when a user clicks an item in the TagCloud control. The default is _self.")]
        public EkWebControl.ItemLinkTargets TagTemplateTarget
        {
            get
            {
                return this._itemLinkTarget;
            }
            set
            {
                this._itemLinkTarget = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(""),
        Description("Add a path to another Web form to create links for the tag text. This path can be relative or absolute. There are five parameters that are automatically added to the link’s QueryString that allow you to pass information about tag. They are searchtag or searchgrptag depending whether the control is set to user or group and TagId, TagLanguage, TagCount and TagType.")]
        public string TagTemplate
        {
            get
            {
                return _itemlink;
            }
            set
            {
                // GetDefaultDisplayString uses this as the link base. An empty value renders plain
                // spans instead of links.
                _itemlink = value;
            }
        }

        [Bindable(true), Category("Jallavik"), Personalizable(), TypeConverter(typeof(XsltFavoriteTypeConverter)), DefaultValue("Builtin"),
        Description("Determines how information is displayed on the page. Enter the path to the XSL file. It can be relative or absolute. (optional)")]
        public override string DisplayXslt
        {
            get
            {
                return this._XsltPath;
            }
            set
            {
                if (this._XsltPath != value)
                {
                    SetDirty();
                    this._XsltPath = value;
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue("50"),
        Description("The maximum number of tags to display. Set to 0 (zero) for unlimited. The tags that are displayed are always the top tags based on usage. For example, if the number is ten, the ten most used tags are displayed. When using the OrderBy property in conjunction with this property, it gets the given number of tags and then sorts them alphabetically.")]
        public int MaxTagsDisplayed
        {
            get
            {
                return this.m_maxTags;
            }
            set
            {
                // Passed as PageSize in the criteria for the full cloud. The single-object path in
                // ReadAll does not use it.
                this.m_maxTags = value;
            }
        }

        [Category("Jallavik"), TypeConverter(typeof(string)), Description(""), DefaultValue("id")]
        public string DynamicParameter
        {
            get
            {
                return _dynamicParameter;
            }
            set
            {
                // The query-string key is passed to CheckForSpecialChars before it is stored.
                CheckForSpecialChars("DynamicParameter", value);
                _dynamicParameter = value;
            }
        }

        #endregion

        protected void SetContentLanguage()
        {
            // A nonzero LanguageID temporarily overrides the API language, and the old language is
            // saved for ResetContentLanguage.
            if (this.LanguageID != 0)
            {
                m_LangIDBak = Connection.api.ContentLanguage;
                Connection.api.ContentLanguage = this.LanguageID;
            }
            else
            {
                // With no LanguageID, the current API language is kept and copied to apiSupport so
                // that both use the same language.
                Connection.api.ContentLanguage = Connection.api.ContentLanguage;
                Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
            }
        }

        protected void ResetContentLanguage()
        {
            // Restores only when SetContentLanguage saved a value. A saved language of 0 cannot be
            // told apart from nothing saved.
            if (m_LangIDBak != 0)
            {
                Connection.api.ContentLanguage = m_LangIDBak;
            }
        }

        #region Get/Read/Fill functions
        private long GetDynamicObjectId()
        {
            long dynObjId = 0;
            try
            {
                // Reads the query-string value named by DynamicParameter. With the default "id",
                // "?id=42" gives 42, while a missing value or a non-numeric one such as "?id=abc"
                // gives 0, which ReadAll treats as no object.
                if (Page.Request.QueryString[DynamicParameter] != null)
                {
                    dynObjId = System.Convert.ToInt64(Page.Request.QueryString[DynamicParameter]);
                }
            }
            catch
            {
                dynObjId = 0;
            }
            return dynObjId;
        }

        protected void ReadAll()
        {
            // The language switch is skipped in design time, matching the reset at the end of the
            // method.
            if (!DesignTime)
            {
                SetContentLanguage();
            }

            // For the full cloud, OrderBy and TagType must name members of TagOrderBy and
            // CMSObjectTypes (matched case-insensitively). Otherwise Enum.Parse throws
            // ArgumentException before any data is read.
            TagCloudRequestData criteria = new TagCloudRequestData();

            //Set up the search criteria based on the user's interface settings
            criteria.OrderBy = (TagOrderBy)Enum.Parse(typeof(TagOrderBy), this.OrderBy, true);
            if (this.OrderByDirection == "Ascending")
            {
                criteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
            }
            else
            {
                criteria.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
            }
            criteria.ObjectType = (EkEnumeration.CMSObjectTypes)Enum.Parse(typeof(EkEnumeration.CMSObjectTypes), this.TagType, true);
            criteria.LanguageId = this.LanguageID;
            criteria.PageSize = this.MaxTagsDisplayed;

            // A positive id from the query string switches to the tags of that single object.
            // Otherwise the full cloud is fetched with the criteria.
            long DynObjId = GetDynamicObjectId();
            if (DynObjId > 0)
            {
                _tagCloud = new Jallavik.Cms.Community.TagCloud();

                TagData[] arrTags = Connection.GetTagsForObject(DynObjId, criteria.ObjectType);

                // A null result leaves the new cloud with no tags added.
                if (arrTags != null)
                {
                    for (int i = 0; i < arrTags.Length; i++)
                    {
                        TagCloudItem tagcloudTag = new TagCloudItem();
                        // Each tag of a single object gets count 1, so every tag passes the same
                        // weight input to NormalizeWeight. TotalUsedCount still carries the tag's
                        // overall usage for the link query string.
                        tagcloudTag.Count = 1;
                        tagcloudTag.Tag  = new TagData();
                        tagcloudTag.Tag.Text = arrTags[i].Text;
                        tagcloudTag.Tag.Id = arrTags[i].Id;
                        tagcloudTag.Tag.LanguageId = arrTags[i].LanguageId;
                        tagcloudTag.Tag.TotalUsedCount = arrTags[i].TotalUsedCount;
                        tagcloudTag.Tag.Type = arrTags[i].Type;
                        _tagCloud.Tags.Add(tagcloudTag);
                    }
                }
            }
            else
            {
                _tagCloud = Connection.GetTagCloud(criteria, ref _iTotal);
            }

            // Counts are collected in tag order so that _ItemWeights lines up with _tagCloud.Tags.
            System.Collections.ArrayList weights = new System.Collections.ArrayList();

            foreach (TagCloudItem item in _tagCloud.Tags)
            {
                weights.Add(System.Convert.ToDouble(item.Count));
            }

            // After conversion, EkFunctions.StdDev returns the deviation and writes the mean
            // through its ref argument. Both values drive every later NormalizeWeight call.
            _ItemWeights = (double[])weights.ToArray(typeof(double));
            weights = null;

            //Set up the weights
            _stdDev = EkFunctions.StdDev(_ItemWeights, ref _mean);

            // Markup is read only when a template is set. At run time without callback data, the
            // request's own parameters serve as the input.
            if (MarkupLanguage.Length > 0)
            {
                if ((PostBackData == null) && RunTime)
                {
                    PostBackData = System.Web.HttpContext.Current.Request.Params;
                }
                _markupdata = Markup.ReadMarkup(MarkupLanguage, "Favorites", Page, PostBackData);
            }

            if (!DesignTime)
            {
                ResetContentLanguage();
            }
        }

        #endregion

        #region Render

        protected override void OnInit(EventArgs e)
        {
            // Data is not loaded during init. Fill is reached later from RenderContents, from
            // CreateXml through XmlDoc, or from a callback.
            DoInitFill = false;
            RegisterCssTag();

            // The Ajax script include is added only on ordinary run-time requests, not during
            // callbacks.
            if (RunTime && !Page.IsCallback)
            {
                JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
            }
            base.OnInit(e);
        }


        /// <summary>
        /// Reads the tag data and builds the output.
        /// </summary>
        public override void Fill()
        {
            // User and group tags need the Community feature. When it is locked, the message goes
            // to Text in the designer or to _Error at run time, and Dirty is cleared so no read
            // happens.
            if ((TagType == "CommunityGroup") || (TagType == "User"))
            {
                if (!Connection.IsFeatureEnable(Feature.Community, RunTime))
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
            }

            // Reading and building run only for a dirty control that passes CallBackCheck, or
            // whenever a callback has forced it. _FillCount counts these runs.
            if ((this.Dirty && this.CallBackCheck()) || this._ExecuteFillOnCallBack)
            {
                this._FillCount++;
                ReadAll();
                BuildOutput();
                this.SetClean();
            }
        }

        /// <summary>
        /// Returns the markup unchanged, so no extra wrapper is added around the cloud.
        /// </summary>
        public override string Wrap(string Html)
        {
            return Html;
        }

        protected override void Render(HtmlTextWriter writer)
        {
            if (RunTime && !Page.IsCallback)
            {
                // The callback reference is requested only when paging or a markup template is in
                // use. Its returned script string is discarded; the call is made for the client
                // callback script registration it causes on the page.
                if ((_EnablePaging) || (MarkupLanguage != ""))
                {
                    Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                }
            }
            base.Render(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                bool ClearOnEnd = false;

                // If Text is empty before Fill, it is built during this render and cleared
                // afterwards so the next render rebuilds it. Text set beforehand is left in place.
                if (Text.Trim() == string.Empty)
                {
                    ClearOnEnd = true;
                }

                Fill();
                if (!Hide && Text.Trim().Length > 0)
                {
                    writer.Write(Text);
                }
                else
                {
                    // When the output is hidden or empty, the designer placeholder for the control
                    // name is written instead.
                    writer.Write(DesignTimeParse(_ControlName));
                }

                if (ClearOnEnd)
                {
                    ClearText();
                }

                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                // Any failure while filling or writing shows ErrorNotice and keeps the full
                // exception text in _Error.
                writer.Write(ErrorNotice);
                _Error = ex.ToString();
            }
        }

        protected override void BuildOutput()
        {
            // Output is built only into an empty Text, so prebuilt Text is never overwritten.
            if (Text.Trim() == string.Empty)
            {
                try
                {
                    // A non-empty value other than builtin (compared case-insensitively) is
                    // treated as an XSLT: the XML is built first and GetDisplayString renders it.
                    // An empty DisplayXslt matches neither branch and leaves Text empty.
                    if (this.DisplayXslt != "" && (this.DisplayXslt.ToLower() != "builtin".ToLower()))
                    {
                        CreateXml();
                        Text += GetDisplayString();
                    }
                    else if ((this.DisplayXslt.ToLower() == "builtin".ToLower()))
                    {
                        Text += GetDefaultDisplayString();
                    }

                    // With paging on, the built markup is also kept as the callback result.
                    if (Text.Length > 0 && _EnablePaging)
                    {
                        this._callbackresult = this.Text;
                    }

                    this.Text = this.Text.Replace(this.ClientID ?? "", this.ClientID);

                    // Application and image path tokens in the output are replaced with the stored
                    // paths.
                    Text = Text.Replace("[[ekapppath]]", _applpath);
                    Text = Text.Replace("[[ekimgpath]]", _imgpath);
                }
                catch (WsDneException)
                {
                    // WsDneException and null references fall back to the plain placeholder. Any
                    // other exception adds an error suffix and records the exception in _Error.
                    Text = DesignTimeParse(_ControlName);
                }
                catch (System.NullReferenceException)
                {
                    Text = DesignTimeParse(_ControlName);
                }
                catch (Exception exp)
                {
                    Text = DesignTimeParse(_ControlName + " - error occured");
                    _Error = System.Convert.ToString(exp);
                }
            }
        }

        #endregion

        /// <summary>
        /// Returns Text as it stands, without calling Fill.
        /// </summary>
        public override string ToString()
        {
            bool dummy = WrapMe;
            return Text;
        }

        protected override void CreateXml()
        {
            // At run time, a first call without tag data runs Fill to load it, and the flag stops
            // this from repeating. If Fill does not load data, the later _tagCloud access throws
            // and the message lands in _Error.
            if (!DesignTime && _tagCloud == null && !HasCalledCreateXml)
            {
                Fill();
            }
            try
            {
                // An already populated document is kept as is. The XML is therefore built once per
                // document, and a document assigned through XmlDoc is not replaced.
                if (_Doc.InnerXml != "")
                {
                    return;
                }

                StringBuilder sb = new StringBuilder();

                sb.Append("<tagclouddata>");
                // The layout is one objecttype element, then a tagclouditem per tag holding count,
                // id, language, text, usage count, type and CSS size class. Only the tag text goes
                // through SecurityElement.Escape.
                sb.Append("<objecttype>" + _tagCloud.ObjectType + "</objecttype>");

                foreach (TagCloudItem item in _tagCloud.Tags)
                {
                    // This uses the same weight rule as the HTML list, so XSLT output and built-in
                    // output assign matching size classes.
                    int itemWeight = EkFunctions.NormalizeWeight(System.Convert.ToDouble(item.Count), _mean, _stdDev);

                    sb.Append("<tagclouditem>");
                    sb.Append("    <count>" + item.Count + "</count>");
                    sb.Append("    <tag>");
                    sb.Append("        <Id>" + item.Tag.Id + "</Id>");
                    sb.Append("        <LanguageId>" + item.Tag.LanguageId + "</LanguageId>");
                    sb.Append("        <Text>" + System.Security.SecurityElement.Escape(item.Tag.Text) + "</Text>");
                    sb.Append("        <TotalUsedCount>" + item.Tag.TotalUsedCount + "</TotalUsedCount>");
                    sb.Append("        <Type>" + item.Tag.Type + "</Type>");
                    sb.Append("        <CSSClass>" + _cssclasses[itemWeight - 1] + "</CSSClass>");
                    sb.Append("    </tag>");
                    sb.Append("</tagclouditem>");

                }

                sb.Append("</tagclouddata>");

                _Doc.InnerXml = sb.ToString();
            }
            catch (Exception ex)
            {
                _Error = ex.Message;
            }
            finally
            {
                // Set even on failure, so a failed build does not trigger Fill again.
                HasCalledCreateXml = true;
            }
        }

        public override XmlDocument XmlDoc
        {
            get
            {
                // Reading the property builds the document lazily on first access.
                CreateXml();
                return _Doc;
            }
            set
            {
                // Assigning a document marks the control dirty.
                base.SetDirty();
                base._Doc = value;
            }
        }

        protected void RegisterCssTag()
        {
            if (RunTime)
            {
                // The Stylesheet value and the default csslib/tagcloud.css under the application
                // path are handed to RegisterCSS, only at run time.
                RegisterCSS(Stylesheet, "tagcloud", Connection.GetApplicationPath() + "csslib/tagcloud.css");
            }
        }
        private string GetDefaultDisplayString()
        {
            StringBuilder retVal = new StringBuilder();
            // No tag data, or an empty list, yields an empty string, so BuildOutput leaves Text
            // empty.
            if (_tagCloud != null && _tagCloud.Tags != null && _tagCloud.Tags.Count > 0)
            {

                retVal.Append(Environment.NewLine);
                retVal.Append("<ul class=\"JallavikTagCloud\">");
                // With TagTemplate set, each tag becomes a link. Otherwise each tag becomes a
                // plain span with the same size class.
                if (_itemlink != "")
                {
                    foreach (TagCloudItem item in _tagCloud.Tags)
                    {
                        int itemWeight = EkFunctions.NormalizeWeight(System.Convert.ToDouble(item.Count), _mean, _stdDev);

                        string strHref = _itemlink;

                        // Parameters are appended with "&" when the template already has a query
                        // and with "?" otherwise. For example, "tags.aspx?x=1" gives
                        // "tags.aspx?x=1&searchtag=...", while "tags.aspx" gives
                        // "tags.aspx?searchtag=...".
                        if (strHref.IndexOf("?") > 0)
                        {
                            strHref += "&";
                        }
                        else
                        {
                            strHref += "?";
                        }


                        string tagparache = "";
                        // Group clouds use the searchgrptag key, and every other tag type uses
                        // searchtag.
                        if (TagType == EkEnumeration.CMSObjectTypes.CommunityGroup.ToString())
                        {
                            tagparache = "searchgrptag";
                        }
                        else
                        {
                            tagparache = "searchtag";
                        }

                        // The tag text is URL-encoded in the link, attribute-encoded in the title
                        // and HTML-encoded as visible text, each suited to its own context.
                        strHref = strHref + tagparache + "=" + EkFunctions.UrlEncode(item.Tag.Text) + "&TagId=" + item.Tag.Id.ToString() + "&TagLanguageId=" + item.Tag.LanguageId.ToString() + "&TagCount=" + item.Tag.TotalUsedCount.ToString() + "&TagType=" + TagType;

                        retVal.Append(Environment.NewLine);
                        retVal.Append("<li");
                        // The list item's class is the tag's type, while the size class goes on
                        // the anchor or span inside it.
                        retVal.Append(" class=\"" + item.Tag.Type + "\">");
                        retVal.Append(Environment.NewLine);
                        retVal.Append("<a");
                        retVal.Append(" href=\"" + strHref + "\"");
                        retVal.Append(" class=\"" + _cssclasses[itemWeight - 1] + "\"");
                        retVal.Append(" title=\"" + HttpUtility.HtmlAttributeEncode(item.Tag.Text) + "\">");
                        retVal.Append(HttpUtility.HtmlEncode(item.Tag.Text));
                        retVal.Append("</a> ");
                        retVal.Append(Environment.NewLine);
                        retVal.Append("</li>");

                    }
                }
                else
                {
                    foreach (TagCloudItem item in _tagCloud.Tags)
                    {
                        int itemWeight = EkFunctions.NormalizeWeight(System.Convert.ToDouble(item.Count), _mean, _stdDev);

                        retVal.Append(Environment.NewLine);
                        retVal.Append("<li");
                        retVal.Append(" class=\"" + item.Tag.Type + "\">");
                        retVal.Append("<span");
                        retVal.Append(" class=\"" + _cssclasses[itemWeight - 1] + "\">");
                        retVal.Append(Environment.NewLine);
                        retVal.Append(HttpUtility.HtmlEncode(item.Tag.Text));
                        retVal.Append("</span>");
                        retVal.Append(Environment.NewLine);
                        retVal.Append("</li>");

                    }
                }
                retVal.Append("</ul>");
            }
            return retVal.ToString();
        }
        /// <summary>
        /// Called after RaiseCallbackEvent in the ASP.NET callback cycle, and returns the payload
        /// that method built.
        /// </summary>
        public string GetCallbackResult()
        {
            return _callbackresult;
        }
        public void RaiseCallbackEvent(string eventArgs)
        {
            this._callbackresult = "";
            // Callback arguments arrive as a query-style string. Parsing them into PostBackData
            // lets ReadAll pass them to the markup reader.
            PostBackData = new NameValueCollection();
            PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);
            _currentPage = System.Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
            pageindex = _currentPage;
            System.Convert.ToInt64(PostBackData["__ecmid"]);
            string action = (string)PostBackData["__ecmmsgaction" + ClientID];
            // Forces Fill to read and build even if the control is clean. The hidden input records
            // the page index sent back to the client.
            _ExecuteFillOnCallBack = true;
            hdnPageIndex = "<input type=\"hidden\" id=\"" + this.ClientID + "_pageindex\" value=\"" + pageindex + "\">";
            Fill();
            // An empty page steps back one page. With page 3 empty, "__ecmcurrentpage=3" in the
            // arguments becomes "__ecmcurrentpage=2", the index drops to 2, and Text is cleared so
            // BuildOutput rebuilds. On page 1 only the arguments are rewritten and no second fill
            // happens.
            if (_tagCloud.Tags.Count < 1)
            {
                eventArgs = eventArgs.Replace("__ecmcurrentpage=" + System.Convert.ToString(_currentPage), "__ecmcurrentpage=" + System.Convert.ToString(_currentPage - 1));
                PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);
                if (pageindex > 1)
                {
                    pageindex = pageindex - 1;
                    _currentPage = _currentPage - 1;
                    Text = "";
                    Fill();
                }

            }
            // The markup and the hidden page input are each URL-encoded with Markup.UrlEncode and
            // joined into the result that GetCallbackResult returns.
            _callbackresult = Markup.UrlEncode(Text) + Markup.UrlEncode(hdnPageIndex);
            callbackwrap = false;
        }
    }

    /// <summary>
    /// Supplies the fixed Ascending and Descending choices for OrderByDirection in the property
    /// designer.
    /// </summary>
    internal class OrderByDirectionTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            string[] cfgMenus = { "Ascending", "Descending" };

            return new StandardValuesCollection(cfgMenus);
        }
    }

    /// <summary>
    /// Supplies the four TagType choices. Each must match a CMSObjectTypes member for ReadAll's
    /// Enum.Parse to succeed.
    /// </summary>
    internal class TagTypeTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            string[] cfgMenus = { "CommunityGroup", "User", "Content", "Library" };

            return new StandardValuesCollection(cfgMenus);
        }
    }

    /// <summary>
    /// Supplies the two OrderBy choices. Each must match a TagOrderBy member for ReadAll's
    /// Enum.Parse to succeed.
    /// </summary>
    internal class TagOrderByTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            string[] cfgMenus = { "TaggedCount", "Text" };

            return new StandardValuesCollection(cfgMenus);
        }
    }
}
