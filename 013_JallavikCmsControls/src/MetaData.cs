/*
 * Web control that turns CMS metadata for one or more content items into page header output. When
 * the page has a header, it sets the title and adds meta tags to Page.Header. Otherwise it builds
 * a string of tags, keeps it in Text, and Render writes it. The items to read come from
 * DefaultContentID, DefaultItemList or a query-string value named by DynamicParameter. Results can
 * be read from and stored in the cache under a key built from that item list and LanguageID.
 * OnInit hooks Page_Load, which builds output for pages with a header, while Fill, called from
 * OnInit and Render, builds it only at design time or on header-less pages when the control is
 * dirty.
 */
using System;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Xml;
using System.Drawing.Design;
using Jallavik.Cms.Common;
using Jallavik.Cms.API.Content;
using Jallavik.Cms.Controls;
using System.Windows.Forms;

using Jallavik.Cms;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Content;
using System.Linq;
using Jallavik.Cms.API;
using CT = Jallavik.Cms.Framework.Content;

namespace Jallavik.Cms.Controls
{
    public class MetaData : EkWebControl
    {
        #region Fields and properties

        /// <summary>
        /// Zero means there is no single default item, so DefaultItemList falls back to its own
        /// stored list.
        /// </summary>
        private long _DefaultContentID = 0;
        /// <summary>
        /// Holds the metadata set exposed through EkItem; it starts as the empty set made in the
        /// constructor and is replaced by whatever BuildOutput loaded or read from cache.
        /// </summary>
        private Jallavik.Cms.Common.PageMetadataItems _MetaItem;
        public MetaData()
        {
            // View state is off, so property values and output are rebuilt on every request.
            EnableViewState = false;
            try
            {
                _MetaItem = new Common.PageMetadataItems();
            }
            catch(Exception ex)
            {
                // A failure creating the empty metadata set is recorded in _Error instead of
                // failing construction, which leaves _MetaItem null.
                _Error = ex.ToString();
            }
        }
        //Start....custom attributes
        private bool _generateDublinCore = false;
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("Append Dublin Core Metadata")]
        public bool GenerateDublinCore
        {
            get { return _generateDublinCore; }
            set
            {
                // Only a real change marks the control dirty and refreshes design-time output;
                // assigning the same value again does nothing.
                if (value != _generateDublinCore)
                {
                    SetDirty();
                    _generateDublinCore = value;
                    DesignTimeFill();
                }
            }
        }

        //user control attributes
        [Bindable(true),
        Category("Jallavik"),
        Editor(typeof(ContentBlockUITypeEditor), typeof(UITypeEditor)),
        DefaultValue(0),
        Description("Gets or Sets the Default ContentID for this Control.")]
        public long DefaultContentID
        {
            get { return _DefaultContentID; }
            set
            {
                // A new ID that fails IsValid is ignored without any error, and the previous value
                // stays.
                if (value != this._DefaultContentID)
                {
                    if (IsValid(value))
                    {
                        SetDirty();
                        this._DefaultContentID = value;
                        DesignTimeFill();
                    }

                }
            }
        }

        protected double _Interval = 0;
        [Bindable(true),
        Category("Jallavik"),
        Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
        DefaultValue(0),
        Personalizable(),
        WebBrowsable()
        ]
        public virtual double CacheInterval
        {
            get
            {
                return _Interval;
            }
            set
            {
                // The value is passed unchanged to Cache.PutCache when freshly loaded data is
                // stored.
                if (_Interval != value)
                {
                    _Interval = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        private string _DynamicParameter = "";
        [Bindable(true),
        Category("Jallavik"),
        Description("Gets or Sets the QueryString parameter to read a Content ID dynamically - Set to \"Use Default\" if you wish to always display the default ContentID (static.)"),
        TypeConverter(typeof(DynamicContentIDTypeConverter)),
        DefaultValue("None - Use Default")]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            set
            {
                // CheckForSpecialChars runs before assignment; this setter neither marks the
                // control dirty nor refreshes design-time output.
                CheckForSpecialChars("DynamicParameter", value);
                _DynamicParameter = value;
            }
        }
        private string _DefaultItemList = "[0]";
        [Bindable(true),
        Category("Jallavik"),
        Description("A comma delimited list of content block IDs from which to get metadata. DefaultContentID must be set to 0 (zero) so you can add IDs to the list.")]
        public string DefaultItemList
        {
            get
            {
                // A positive DefaultContentID overrides the stored list: with DefaultContentID 42
                // this returns "[42]" whatever list was assigned.
                if (DefaultContentID > 0)
                {
                    return "[" + DefaultContentID + "]"; 
                }
                else
                {
                    return _DefaultItemList;
                }
            }
            set
            {
                if (value != _DefaultItemList)
                {
                    // IsValidItemList accepts any non-empty string, so an empty value is dropped
                    // silently and the previous list stays.
                    if (IsValidItemList(value))
                    {
                        SetDirty();
                        _DefaultItemList = value;
                        DesignTimeFill();
                    }
                }
            }
        }

        [Browsable(false)]
        public Jallavik.Cms.Common.PageMetadataItems EkItem
        {
            get
            {
                // Before BuildOutput has run, this is the empty set from the constructor.
                return (_MetaItem);
            }
        }
        #endregion

        protected override void OnInit(EventArgs e)
        {
            try
            {
                // At run time the preview flag comes from the CMS API and header output is built
                // in Page_Load; at design time preview is forced off.
                if (RunTime)
                {
                    Preview = Connection.api.CmsPreview;
                    Page.Load += new EventHandler(Page_Load);
                }
                else
                {
                    Preview = false;
                }
                // At run time on a page with a header, Fill builds nothing, so this call only
                // produces output at design time or when no header exists.
                Fill();
            }
            catch
            {
                // Any failure here, including one thrown by Fill, only resets preview and is not
                // recorded in _Error.
                Preview = false;
            }
        }

        /// <summary>
        /// Cache key for the current item list and language; IsCached sets it as a side effect, and
        /// BuildOutput reads it when storing fresh data.
        /// </summary>
        private string _identifier = "";

        protected override void BuildOutput()
        {
            #region Default Text Processing
            //If we've already built this report, don't build it again.
            if (Text.Trim() == string.Empty)
            {
                
                try
                {
                    // Callbacks and design time skip the data load and show the DesignTimeParse
                    // text for "LoadMetaData" instead.
                    if (RunTime && !Page.IsCallback)
                    {
                        string m_strHeader = "";
                        #region Begin conditional generation of Metadata Grid
                        try
                        {
                            //Are we in Run-time mode?  If so, try to get from cache first before going back to the database.
                            Jallavik.Cms.Common.PageMetadataItems m_MetaData = null;
                            // IsCached is evaluated before Cache.Cacheable, so at run time
                            // _identifier is refreshed here before PutCache below uses it.
                            if (RunTime && (IsCached() && Cache.Cacheable(false)))
                            {
                                m_MetaData = (Common.PageMetadataItems)Cache.GetCache(_identifier);
                            }

                            //If m_MetaData is null, then we weren't able to grab our data from cache, so call the database to get it.
                            if (m_MetaData == null || m_MetaData.Items == null)
                            {
                                // ItemList resolves static or query-string IDs, and the language
                                // falls back to the site default when LanguageID is -1.
                                m_MetaData = Connection.LoadMetadata(ItemList, GetLanguageOrSystemDefault());
                                //Put us on the cache after retrieving from the database.
                                if (RunTime && m_MetaData != null && Cache.Cacheable(false) && !this.Preview)
                                {
                                    if (Connection.UserID() == 0 || Connection.UserID() > 0)
                                    {
                                        // Fresh data is stored only outside preview, so data
                                        // loaded during a preview never lands in the cache.
                                        Cache.PutCache(_identifier, m_MetaData, CacheInterval);
                                    }
                                }
                            }

                            // EkItem now reflects the set being rendered, whether it came from the
                            // cache or the database.
                            _MetaItem = m_MetaData;

                            for (int i = 0; i < m_MetaData.Items.Length; i++)
                            {
                                // Items whose FormattedValue is empty produce no output in either
                                // mode.
                                if (m_MetaData.Items[i].FormattedValue.Length > 0)
                                {
                                    // Without a header, the preformatted markup is collected as
                                    // text with CRLF pairs removed and one newline per item. With
                                    // a header, tags are added as controls, and this loop adds
                                    // nothing to m_strHeader.
                                    if (this.Page == null || (this.Page != null && this.Page.Header == null))
                                    {
                                        m_strHeader += m_MetaData.Items[i].FormattedValue.Replace("\r\n", "") + "\n";
                                    }
                                    else
                                    {
                                        // The name is trimmed and compared in lower case, so "
                                        // Title " or "TITLE" sets the page title from Value
                                        // instead of adding a meta tag.
                                        if (m_MetaData.Items[i].Name.Trim().ToLower() == "title")
                                        {
                                            this.Page.Header.Title = m_MetaData.Items[i].Value;
                                        }
                                        else
                                        {
                                            // Header mode uses the raw Value, not FormattedValue,
                                            // as the meta content.
                                            HtmlMeta metaDescription = new HtmlMeta();
                                            metaDescription.Name = m_MetaData.Items[i].Name;
                                            metaDescription.Content = m_MetaData.Items[i].Value;
                                            this.Page.Header.Controls.Add(metaDescription);
                                        }
                                    }
                                }
                            }

                            //DublinCoreMetadata
                            if (GenerateDublinCore)
                            {
                                // In header mode DublinCoreMetadata adds its tags to Page.Header
                                // itself and returns an empty string, so only header-less pages
                                // get text here.
                                m_strHeader += this.DublinCoreMetadata();
                            }

                            //See if any text was actually appended to our string.  If it wasn't, then display it as such.
                            if (m_strHeader.Trim() != string.Empty)
                            {
                                // When nothing was collected, as in header mode where everything
                                // went into Page.Header, Text takes the DesignTimeParse result,
                                // and Render then writes that instead.
                                Text = m_strHeader;
                            }
                            else
                            {
                                Text = DesignTimeParse("LoadMetaData");
                            }
                        }
                        catch (Exception ex)
                        {
                            // Any failure in this block is rethrown as a plain Exception carrying
                            // only its message. It therefore reaches the general handler below and
                            // is recorded in _Error.
                            throw new Exception(ex.Message);
                        }
                        #endregion
                    }
                    else
                    {
                        #region Design time
                        Text = DesignTimeParse("LoadMetaData");
                        #endregion
                    }
                }
                catch (WsDneException)
                {
                    // These two handlers only see failures from outside the inner block; they show
                    // the fallback text without recording an error.
                    Text = DesignTimeParse("LoadMetaData");
                }
                catch (NullReferenceException)
                {
                    Text = DesignTimeParse("LoadMetaData");
                }
                catch (Exception ex)
                {
                    Text = DesignTimeParse("LoadMetaData");
                    _Error = ex.ToString();
                }
            }
            #endregion
        }

        protected string ItemList
        {
            get
            {
                // Recomputed on every read, so it follows the current query string and property
                // values.
                return GetItemList();
            }
        }

        protected bool IsValidItemList(string ID)
        {
            // Only emptiness is checked; the bracketed format that DublinCoreMetadata parses is
            // not validated here.
            if (ID.Length > 0)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        protected override void Render(HtmlTextWriter writer)
        {
            try
            {
                
                    //if output is empty, set clearText to true
                    bool clearText = false;
                    // Records whether Text was blank on entry; if so, ClearText is called after
                    // writing, so text built by the Fill below is not kept on the control.
                    if (Text.Trim() == string.Empty)
                    {
                        clearText = true;
                    }
                    // Fill builds here only when the control is dirty and either at design time or
                    // on a page without a header.
                    Fill();

                    // Hidden controls and blank text both write the DesignTimeParse fallback
                    // instead of wrapped output.
                    if (!Hide)
                    {
                        if (Text.Trim().CompareTo(string.Empty) != 0)
                        {
                            //Write the text out to the page.
                            writer.Write(this.Wrap(Text));
                        }
                        else
                        {
                            writer.Write(DesignTimeParse("LoadMetaData"));
                        }
                    }
                    else
                    {
                        writer.Write(DesignTimeParse("LoadMetaData"));
                    }

                    //When output was empty, clear Text.
                    if (clearText)
                    {
                        ClearText();
                    }
                
            }
            catch (Exception ex)
            {
                // Render failures are kept in _Error instead of propagating or being written into
                // the page.
                _Error = ex.ToString();
            }
        }

        protected bool Static
        {
            get
            {
                // A blank DynamicParameter is treated the same as choosing that value, so both
                // read only DefaultItemList or DefaultContentID.
                DynamicContentIDTypeConverter conv = new DynamicContentIDTypeConverter();
                System.ComponentModel.TypeConverter.StandardValuesCollection values = new System.ComponentModel.TypeConverter.StandardValuesCollection(conv.GetStandardValues());

                //The second item in the list of choices is Use Default (should be called "None".)
                if ((values[1].ToString() == DynamicParameter.Trim()) || (DynamicParameter.Trim() == ""))
                {
                    return true;
                }
                return false;
            }
        }
        private string GetItemList()
        {
            //If we're in design-mode, only get static content
            if (this.DesignTime)
            {
                return DefaultItemList;
            }
                //If we've asked for the default, don't try to get it dynamically.
            else if (Static)
                return DefaultItemList;
            else
                return GetDynamicItemList();
        }
        private string GetDynamicItemList()
        {
            try
            {
                // With DynamicParameter "id" and a request "?id=7" this yields "[7]"; a missing or
                // unparsable value gives 0, which falls back to DefaultItemList.
                long contentID = GetContentParameter();
                if (contentID == 0)
                {
                    return this.DefaultItemList;
                }
                else
                {
                    return "[" + contentID + "]";
                }
            }
            catch
            {
                return this.DefaultItemList;
            }
        }

        private long GetDynamicContentID()
        {
            try
            {
                // This reads DynamicParameter as a single name and falls back to DefaultContentID
                // when it is absent or fails to parse.
                if (this.Page.Request.QueryString[DynamicParameter] != null)
                    return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
                else
                    return DefaultContentID;
            }
            catch
            {
                return DefaultContentID;
            }
        }
        private long GetContentID()
        {
            //If we're in design-mode, only get static content
            if (this.DesignTime)
            {
                return DefaultContentID;
            }
                //If we've asked for the default, don't try to get it dynamically.
            else if (Static)
                return DefaultContentID;
            else
            {
                // A zero from the query string, whether absent, unparsable or literally 0, means
                // the default ID.
                long id = GetContentParameter();
                if (id == 0)
                    return DefaultContentID;
                else
                    return id;
            }
        }
        private long GetContentParameter()
        {
            try
            {
                // A comma-separated DynamicParameter lists several query-string names, tried in
                // order. With "id,cid" and only "?cid=5" present, 5 is returned. Names are not
                // trimmed, so a space after a comma becomes part of the name.
                if (DynamicParameter.IndexOf(",") != -1)
                {
                    string[] arDynamicParameter = DynamicParameter.Split(',');
                    if (arDynamicParameter.Length > 0)
                    {
                        foreach (string strDynamicParameter in arDynamicParameter)
                        {
                            if (this.Page.Request.QueryString[strDynamicParameter] != null)
                            {
                                // The first name present wins even if its value does not parse; a
                                // parse failure lands in the catch and returns 0.
                                return Convert.ToInt64(this.Page.Request.QueryString[strDynamicParameter]);
                            }
                        }
                    }
                }
                else
                {
                    if (this.Page.Request.QueryString[DynamicParameter] != null)
                    {
                        return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
                    }
                    else
                    {
                        return 0;
                    }
                }
                // Reached when none of the listed names appears in the query string.
                return 0;
            }
            catch
            {
                return 0;
            }
        }

        private int GetLanguageOrSystemDefault()
        {
            if (RunTime)
            {
                // -1 at run time means the site's default content language; design time passes
                // LanguageID through unchanged, -1 included.
                if (LanguageID == -1)
                {
                    return Connection.api.RequestInformationRef.DefaultContentLanguage;
                }
                else
                {
                    return LanguageID;
                }
            }
            else
            {
                return LanguageID;
            }
        }

        private string DublinCoreMetadata()
        {
            System.Text.StringBuilder strHeader = new System.Text.StringBuilder();

            var contentManager = new CT.ContentManager();
            ContentData contentItem = new ContentData();

            XmlDocument xmlItem = new XmlDocument();


            // Splitting on '[' leaves an empty first element, so the loop starts at 1. The element
            // "12]" loses its ']' and anything after a ';', which yields 12.
            string[] arrItemList = this.GetItemList().Split('[');
            for (int i = 1; i < arrItemList.Length; i++)
            {
                long ItemList = Convert.ToInt64(arrItemList[i].Replace("]", "").Split(';')[0]);
                // Each ID loads a full content record; contentItem and xmlItem are reused across
                // iterations, and LoadXml replaces the previous document.
                contentItem = contentManager.GetItem(ItemList, true);
                // The teaser is wrapped in a root element so HTML fragments with several top-level
                // nodes load as one XML document; markup that is not well-formed XML falls back to
                // the teaser text with tags removed and entities decoded.
                try
                {
                    xmlItem.LoadXml("<root>" + contentItem.Teaser + "</root>");
                }
                catch (XmlException)
                {
                    xmlItem.LoadXml("<root></root>");
                    xmlItem.DocumentElement.InnerText = HttpUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Replace("" + contentItem.Teaser, "<[^>]*>", " "));
                }
                System.Globalization.DateTimeFormatInfo dtFormat = new System.Globalization.DateTimeFormatInfo();
                // The "d" format used for DC.date follows this pattern, giving a four-digit year
                // followed by zero-padded month and day.
                dtFormat.ShortDatePattern = "yyyy-MM-dd";

                System.Globalization.CultureInfo culture;
                // An item language of 0 falls back to the site default content language, and
                // culture.Name supplies the DC.language value for that culture ID.
                if (contentItem.LanguageId == 0)
                {
                    culture = new System.Globalization.CultureInfo(Connection.api.RequestInformationRef.DefaultContentLanguage);
                }
                else
                {
                    culture = new System.Globalization.CultureInfo(contentItem.LanguageId);
                }
                // Same header test as BuildOutput: without a header the tags are returned as
                // HTML-encoded text, otherwise they are added as HtmlMeta controls.
                if (this.Page == null || (this.Page != null && this.Page.Header == null))
                {
                    strHeader.Append("<meta name=\"DC.title\" content=\"" + EkFunctions.HtmlEncode(contentItem.Title) + "\" />\n");
                    strHeader.Append("<meta name=\"DC.format\" content=\"text/html\" />\n");
                    strHeader.Append("<meta name=\"DC.language\" content=\"" + culture.Name + "\" />\n");
                    strHeader.Append("<meta name=\"DC.description\" content=\"" + EkFunctions.HtmlEncode(xmlItem.DocumentElement.InnerText) + "\" />\n");
                    strHeader.Append("<meta name=\"DC.contributor\" content=\"" + EkFunctions.HtmlEncode(contentItem.EditorFirstName + " " + contentItem.EditorLastName) + "\" />\n");
                    // DC.identifier is the full URL of the current request, so every item in the
                    // list gets the same identifier.
                    strHeader.Append("<meta name=\"DC.identifier\" content=\"" + EkFunctions.HtmlEncode(this.Page.Request.Url.AbsoluteUri) + "\" />\n");
                    strHeader.Append("<meta name=\"DC.date\" content=\"" + contentItem.DateModified.ToString("d", dtFormat) + "\" />\n");
                }
                else
                {
                    // Header mode adds the same seven tag names, with values not passed through
                    // HtmlEncode except the identifier.
                    HtmlMeta metaDescription = new HtmlMeta();
                    metaDescription.Name = "DC.title";
                    metaDescription.Content = contentItem.Title;
                    this.Page.Header.Controls.Add(metaDescription);

                    HtmlMeta dcFormat = new HtmlMeta();
                    dcFormat.Name = "DC.format";
                    dcFormat.Content = "text/html";
                    this.Page.Header.Controls.Add(dcFormat);

                    HtmlMeta dcContributor = new HtmlMeta();
                    dcContributor.Name = "DC.description";
                    dcContributor.Content = xmlItem.DocumentElement.InnerText;
                    this.Page.Header.Controls.Add(dcContributor);

                    HtmlMeta dcDescription = new HtmlMeta();
                    dcDescription.Name = "DC.contributor";
                    dcDescription.Content = contentItem.EditorFirstName + " " + contentItem.EditorLastName;
                    this.Page.Header.Controls.Add(dcDescription);

                    HtmlMeta dcIdentifier = new HtmlMeta();
                    dcIdentifier.Name = "DC.identifier";
                    dcIdentifier.Content = EkFunctions.HtmlEncode(this.Page.Request.Url.AbsoluteUri);
                    this.Page.Header.Controls.Add(dcIdentifier);

                    HtmlMeta dcDate = new HtmlMeta();
                    dcDate.Name = "DC.date";
                    dcDate.Content = contentItem.DateModified.ToString("d", dtFormat);
                    this.Page.Header.Controls.Add(dcDate);

                    HtmlMeta dcLanguage = new HtmlMeta();
                    dcLanguage.Name = "DC.language";
                    dcLanguage.Content = culture.Name;
                    this.Page.Header.Controls.Add(dcLanguage);
                }

            }
            return strHeader.ToString();
        }

        /// <summary>
        /// Cache key combines the item list and language, e.g. "[12]" in language 1033 gives
        /// "metadata_[12]_1033"; the dynamic query-string ID is part of the item list.
        /// </summary>
        private string GetIdentifier()
        {
            return (("metadata_" + this.ItemList + "_" + this.LanguageID));
        }

        protected override bool IsCached()
        {
            bool _ret = false;
            try
            {
                // The preview flag is cached under the key plus "_p"; a missing entry converts to
                // false.
                bool preview = false;
                long userID = 0;
                _identifier = GetIdentifier();
                preview = Convert.ToBoolean(Cache.GetCache(_identifier + "_p"));
                // The user ID is read from the CMS cookie and stays 0 when no cookie is present.
                var EcmCookie = CommonApiBase.GetEcmCookie();
                if (EcmCookie != null)
                {
                    userID = Convert.ToInt64(EcmCookie["user_id"]);
                }
                // A hit counts only outside preview, when the entry exists and either no user ID
                // is known or the cached "_p" flag is false.
                if (!this.Preview && Cache.GetCache(_identifier) != null)
                {                   
                    if (userID == 0 || (userID > 0 && !preview))
                    {
                        _ret = true;
                    }
                }
            }
            catch
            {
                // Any failure, such as a non-numeric user_id, reports a miss, so the data is
                // loaded again.
                _ret = false;
            }

            return _ret;
        }
        private void Page_Load(Object sender, EventArgs e)
        {
            if (this.Page != null)
            {
                // Only pages with a header build here; header-less pages rely on Fill from OnInit
                // and Render.
                if (this.Page == null || (this.Page != null && this.Page.Header != null))
                {
                    this.BuildOutput();
                }
            }
        }

        public override void Fill()
        {
            if (DesignTime || (this.Page == null) || (this.Page != null && this.Page.Header == null))
            {
                // Dirty is set by property changes, and SetClean after building stops further
                // rebuilds until another change.
                if (Dirty)
                {
                    if (CallBackCheck())
                    {
                        // _FillCount counts builds that passed CallBackCheck.
                        _FillCount++;

                        this.BuildOutput();
                        //Reset this object back to clean now that we've completed all outstanding operations.
                        SetClean();
                    }
                }
            }
        }
    }
}
