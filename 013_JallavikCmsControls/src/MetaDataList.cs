/*
 * Lists content whose metadata field, named by KeyWordName, matches KeyWordValue, and serves the
 * result as rendered HTML, as an XML document, as an enumerator and as a data source.
 * Connection.GetMetaDataListItems supplies the items. Fill is the hub: it either restores a
 * CacheData entry or calls ReadAll, which fetches into _Item2, copies each item into a row of
 * _Item and builds _DisplayText from a markup file or template; BuildOutput then turns that text,
 * or the XSLT output, into Text. Most property setters call SetDirty and DesignTimeFill, while
 * ValidateItem, XmlDoc and EkItems trigger Fill lazily on first use. Client callbacks arrive in
 * RaiseCallbackEvent, and GetCallbackResult hands back the text it prepared.
 */
namespace Jallavik.Cms.Controls
{
    #region Imports

    using Common;
    using Cms;
    using ToolBar;
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Collections.Specialized;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Drawing.Design;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web;
    using System.Web.UI.WebControls.WebParts;
    using System.Xml;
    using System.Text;
    using System.Security.Cryptography;
    using Jallavik.Cms.UI.CommonUI;
    using Jallavik.Cms.Content;

    #endregion

    #region MetaDataList

    /// <summary>
    /// Represents a list of content the matches a metadata value pair.
    /// </summary>
    [DefaultProperty("KeyWordName"),
    PersistChildren(true)]
    public class MetaDataList : EkXsltBase, IEnumerator, IEnumerable, IListSource, IDataSource, System.Web.UI.ICallbackEventHandler
    {
        #region Private Members
        /// <summary>
        /// Metadata field name to match, stored with any enclosing quotes removed by
        /// ParseQuotesFromString.
        /// </summary>
        private string _KeyWordName = "";
        /// <summary>
        /// Value or list of values to match; it goes to the fetch together with
        /// _metadataKeyWordValueSeparator and _metadataKeyWordValueMatchAll.
        /// </summary>
        private string _KeyWordValue = "";
        /// <summary>
        /// Forwarded to the fetch and folded into the cache key by GetIdentifier.
        /// </summary>
        private bool _exactPhrase;
        private long _FolderID;
        private CmsWebService.ContentOrderBy _orderBy;
        /// <summary>
        /// Sort direction defaults to Descending; the field to order by comes from _orderBy.
        /// </summary>
        private CmsWebService.OrderByDirection _sortOrder = CmsWebService.OrderByDirection.Descending;
        private bool _Recursive = false;
        private bool _GetHtml = false;
        /// <summary>
        /// Zero asks for all items; PopulateData also sends this value as the page size.
        /// </summary>
        private int _MaxNumber = 0;
        /// <summary>
        /// Defaults to all content types; ReadAll still blanks the teaser of each returned form.
        /// </summary>
        private CmsWebService.CMSContentType _ContentType = CmsWebService.CMSContentType.AllTypes;
        /// <summary>
        /// Enumerator position; -1 means before the first row, which is where Reset leaves it.
        /// </summary>
        private int index = -1;
        /// <summary>
        /// Items from the last fetch or cache hit; null means nothing has been fetched yet, while a
        /// fetch that finds nothing leaves an empty array.
        /// </summary>
        private ContentBase[] _Item2 = null;
        /// <summary>
        /// Row table behind Count, the indexer, enumeration, GetList and the data source view;
        /// ReadAll clears and refills Tables[0] from _Item2.
        /// </summary>
        private ContentItem _Item = new ContentItem();
        private EkWebControl.ItemLinkTargets _itemLinkTarget = EkWebControl.ItemLinkTargets._self;
        /// <summary>
        /// Template text from LoadTemplate; a non-empty value selects the template path in ReadAll
        /// and BuildOutput.
        /// </summary>
        private string _metalistTemplate = "";
        /// <summary>
        /// Cache key, built once by GetIdentifier and reused afterwards.
        /// </summary>
        private string _identifier = "";
        /// <summary>
        /// Text handed to the client by GetCallbackResult; BuildOutput sets it when paging, the
        /// level-2 cache path sets it, and RaiseCallbackEvent sets it for single-item requests.
        /// </summary>
        private string _callbackresult = "";
        /// <summary>
        /// Page being shown, set from a callback; cache reads and writes happen only while this is
        /// 1.
        /// </summary>
        private int _currentPage = 1;
        /// <summary>
        /// Page count reported by the fetch or derived from the cache entry, passed to AddPageLink.
        /// </summary>
        private int _totalPages = 1;
        private bool _EnablePaging = false;
        /// <summary>
        /// Total matching records reported by the fetch; it appears as argument {1} in markup
        /// output.
        /// </summary>
        private int _totalRecords = 0;
        /// <summary>
        /// Set by RaiseCallbackEvent so that Fill runs even when its dirty check would skip it.
        /// </summary>
        private bool _ExecuteFillOnCallBack = false;
        /// <summary>
        /// One-based running number handed to the markup repeater as argument {2}; it grows by one
        /// for each item ReadAll adds.
        /// </summary>
        private int CurrentItemIndex = 1;
        /// <summary>
        /// Ensures ValidateItem starts Fill at most once.
        /// </summary>
        private bool HasCalledValidate = false;
        /// <summary>
        /// Key object under which DataSourceChanged handlers are stored in Events.
        /// </summary>
        private static object _OnDataSourceChanged = new object();
        /// <summary>
        /// Semicolon by default; a setter value has enclosing quotes stripped before it is stored
        /// here.
        /// </summary>
        private string _metadataKeyWordValueSeparator = ";";
        private bool _metadataKeyWordValueMatchAll = false;
        /// <summary>
        /// Formats read from the markup file: View[0].Repeater for each item and View[0].OuterHtml
        /// for the frame.
        /// </summary>
        private MarkupData _markupdata;
        /// <summary>
        /// Parameters given to the markup reader: the parsed callback arguments, or the request
        /// parameters when no callback set them.
        /// </summary>
        private NameValueCollection PostBackData;
        private string _markupLanguage = "";
        /// <summary>
        /// Set in CreateXml's finally block, so XmlDoc calls CreateXml only once per instance.
        /// </summary>
        private bool HasCalledCreateXml = false;
        /// <summary>
        /// Returned by the fetch through ref; when true, Fill does not write the result to the
        /// cache.
        /// </summary>
        private bool _privateExists = false;
        #endregion
        #region EP

        /// <summary>
        /// Set this property to true to hide the drop down menu next to a content item when a membership user is logged-in. 
        /// Note: This only affects membership users; CMS400.NET users will always see the drop down menu when they are logged-in.
        /// </summary>
        /// <returns> Need returns description</returns>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("Set this property to true to hide the drop down menu next to a content item when a membership user is logged-in. Note: This only affects membership users; CMS400.NET users will always see the drop down menu when they are logged-in.")]
        private bool _MemberMenuActive = false;

        /// <summary>
        /// Set this property to true to hide the drop down menu next to a content item when a membership user is logged-in. 
        /// Note: This only affects membership users; CMS400.NET users will always see the drop down menu when they are logged-in.
        /// </summary>
        /// <returns>If set to <b>true</b>, hide the drop down menu next to a content item when a membership user is logged-in. 
        /// This has no affect on CMS400.NET users who see the menu if they are logged in.</returns>
        public bool MemberMenuActive
        {
            get
            {
                return _MemberMenuActive;
            }
            set
            {
                _MemberMenuActive = value;
            }
        }

        /// <summary>
        /// Enter the character used to separate the list of keyword values. An example is a semicolon(;).
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(";"),
        Description("Enter the character used to separate the list of keyword values. An example is a semicolon(;).")]
        [Personalizable(),
        WebBrowsable()]
        public string KeyWordValueSeparator
        {
            get
            {
                return _metadataKeyWordValueSeparator;
            }
            set
            {
                // Only a changed value is applied. The stored separator has enclosing quotes
                // stripped, so a pipe typed inside double quotes is stored as the bare pipe
                // character.
                if (_metadataKeyWordValueSeparator != value)
                {
                    SetDirty();
                    _metadataKeyWordValueSeparator = ParseQuotesFromString(value);
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Match all values specified in KeyWordValue separator by KeyWordValueSeparator.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("Match all values specified in KeyWordValue separator by KeyWordValueSeparator.")]
        public bool KeyWordValueMatchAll
        {
            get
            {
                return _metadataKeyWordValueMatchAll;
            }
            set
            {
                // Forwarded to GetMetaDataListItems alongside the separator; an unchanged value
                // skips SetDirty and DesignTimeFill.
                if (_metadataKeyWordValueMatchAll != value)
                {
                    SetDirty();
                    _metadataKeyWordValueMatchAll = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Enables paging if total records exceeds MaxResult value. 
        /// Use this property with a non zero value in the MaxNumbers properties.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(0),
        Description("Enables paging if total records exceeds MaxResult value. Use this property with a non zero value in the MaxNumbers properties.")]
        public bool EnablePaging
        {
            get
            {
                return _EnablePaging;
            }
            set
            {
                // Paging works with MaxNumber, which PopulateData sends as the page size; with
                // paging on, BuildOutput appends page links and Render emits the callback script.
                if (_EnablePaging != value)
                {
                    _EnablePaging = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// KeyWordName represents a metadata definition, that is, the container for the KeyWordValues.
        /// Examples of a KeyWordName are &#8220;Keywords&#8221; and &#8220;Title&#8221;.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(" -None -"),
        Description("KeyWordName represents a metadata definition, that is, the container for the KeyWordValues. Examples of a KeyWordName are \"Keywords\" and \"Title\"."),
        Editor(typeof(MetaDataUITypeEditor), typeof(UITypeEditor)),
        Personalizable(),
        WebBrowsable()]
        public string KeyWordName
        {
            get
            {
                return _KeyWordName;
            }
            set
            {
                // The name is stored unquoted: Title typed inside single quotes is stored as
                // Title. The stored form is also what goes into the cache key and the placeholder
                // text.
                if (_KeyWordName != value)
                {
                    SetDirty();
                    _KeyWordName = ParseQuotesFromString(value);
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or Sets the boolean value of ExactPhrase. Determines whether the KeyWordValue needs to match the phrase exactly. 
        /// For example, if &#8220;site&#8221; is the KeyWordValue and the title of a content block is &#8220;Welcome to the site&#8221; and ExactPhrase
        /// is set to &#8220;True&#8221;, you would not see the content block in the metadata list. This is because &#8220;site&#8221; does not equal
        /// &#8220;Welcome to the site&#8221;.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("True"), System.ComponentModel.Description("Gets or Sets the boolean value of ExactPhrase. Determines whether the KeyWordValue needs to match the phrase exactly. For example, if \"site\" is the KeyWordValue and the title of a content block is \"Welcome to the site\" and ExactPhrase is set to \"True\", you would not see the content block in the metadata list. This is because \"site\" does not equal \"Welcome to the site\".")]
        public bool ExactPhrase
        {
            get
            {
                return _exactPhrase;
            }
            set
            {
                // Forwarded unchanged to GetMetaDataListItems.
                if (_exactPhrase != value)
                {
                    SetDirty();
                    _exactPhrase = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Enter the values associated with the &#8220;KeyWordName&#8221;. Only content whose metadata
        /// (defined at the <see cref="KeyWordName"/> property) matches this value appears on the metadata list.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue("None - Use Default"),
        Description("Enter the values associated with the \"KeyWordName\". Only content whose metadata (defined at the KeyWordName property) matches this value appears on the metadata list."),
        Personalizable(),
        WebBrowsable()]
        public string KeyWordValue
        {
            get
            {
                return _KeyWordValue;
            }
            set
            {
                // Enclosing quotes are stripped here, while commas are kept; GetIdentifier
                // replaces commas with underscores only inside the cache key.
                if (_KeyWordValue != value)
                {
                    SetDirty();
                    _KeyWordValue = ParseQuotesFromString(value);
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The folder ID from which content is retrieved. At the "Recursive property", you determine if content in 
        /// this folder’s subfolders is also retrieved.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue("None - Use Default"),
        Description("The folder ID from which content is retrieved. At the \"Recursive property\", you determine if content in this folder’s subfolders is also retrieved."),
        Editor(typeof(FolderIDUITypeEditor), typeof(UITypeEditor)),
        Personalizable(),
        WebBrowsable()]
        public long FolderID
        {
            get
            {
                return _FolderID;
            }
            set
            {
                // Sent to the fetch and folded into the cache key; Wrap also uses it as both
                // object id and folder id for the toolbar.
                if (_FolderID != value)
                {
                    SetDirty();
                    _FolderID = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Whether to search sub-folders of the identified root folder.
        /// The starting folder is identified in the "FolderID" property.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("Whether to search sub-folders of the identified root folder. The starting folder is identified in the \"FolderID\" property.")]
        public bool Recursive
        {
            get
            {
                return _Recursive;
            }
            set
            {
                // Sent to the fetch so that subfolders of FolderID are searched; part of the cache
                // key.
                if (_Recursive != value)
                {
                    _Recursive = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// If set to true, retrieves the content (Html body) of every content block in the MetadataList for display.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("If set to true, retrieves the content (Html body) of every content block in the MetadataList for display.")]
        public bool GetHtml
        {
            get
            {
                return _GetHtml;
            }
            set
            {
                // When true, the fetch is asked for bodies. ReadAll copies Html into each row, and
                // CreateXml writes it into the Html element.
                if (_GetHtml != value)
                {
                    SetDirty();
                    _GetHtml = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Backing field forwarded to the fetch; analytics values reach the XML under AnalyticsInfo
        /// when an item carries them.
        /// </summary>
        private bool _GetAnalyticsData = false;
        /// <summary>
        /// If set to true, retrives the analytics data of every content block in the metadata list for diaplay
        /// </summary>
        /// <returns>Returns boolean</returns>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("If set to true, retrives the analytics data of every content block in the metadata list for diaplay"),
        Personalizable(),
        WebBrowsable()]
        public bool GetAnalyticsData
        {
            get
            {
                return _GetAnalyticsData;
            }
            set
            {
                if (_GetAnalyticsData != value)
                {
                    _GetAnalyticsData = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Determine the maximum number of content items to return. If set to zero then all items are returned.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(0),
        Description("Determine the maximum number of content items to return. If set to zero then all items are returned.")]
        public int MaxNumber
        {
            get
            {
                return _MaxNumber;
            }
            set
            {
                // Negative values are ignored, so assigning -5 keeps the previous number. Zero
                // asks for all items, and the value is also the page size and part of the cache
                // key.
                if ((_MaxNumber != value) && (value >= 0))
                {
                    SetDirty();
                    _MaxNumber = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// This value determines how to order the return list.
        /// Choices are: Title, ID. Date Created, Date Modified, LastEditorLname or LastEditorFname.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        Description("This value determines how to order the return list. Choices are: Title, ID. Date Created, Date Modified, LastEditorLname or LastEditorFname."),
        Personalizable(),
        WebBrowsable()]
        public CmsWebService.ContentOrderBy OrderBy
        {
            get
            {
                return _orderBy;
            }
            set
            {
                // Order field and SortOrder are both forwarded to the fetch.
                if (_orderBy != value)
                {
                    SetDirty();
                    _orderBy = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Select a type of content for this control. Choices are: all types,
        /// archived content, archived forms, content or forms.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        Description("Select a type of content for this control. Choices are: all types, archived content, archived forms, content or forms."),
        Personalizable(),
        WebBrowsable()]
        public CmsWebService.CMSContentType ContentType
        {
            get
            {
                return _ContentType;
            }
            set
            {
                // Sent to the fetch as a filter; ReadAll separately checks each returned item's
                // own type to decide on its teaser.
                if (_ContentType != value)
                {
                    SetDirty();
                    _ContentType = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// This value determines how to order the return list, Ascending or Descending.
        /// </summary>
        [Bindable(true), 
        Description("This value determines how to order the return list, Ascending or Descending."),
        Category("Jallavik"),
        Personalizable(),
        WebBrowsable()]
        public CmsWebService.OrderByDirection SortOrder
        {
            get
            {
                return _sortOrder;
            }
            set
            {
                if (_sortOrder != value)
                {
                    SetDirty();
                    _sortOrder = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Sets the amount of time the server control’s data is cached. The default is 0 (zero).
        /// This is the amount of time, in seconds, a control’s data is cached. For example,
        /// if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount" +
        " of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
        DefaultValue(0),
        Personalizable(),
        WebBrowsable()]
        public virtual double CacheInterval
        {
            get
            {
                return _CacheInterval;
            }
            set
            {
                // Handed to PutCache as the cache lifetime when Fill stores a result, and to
                // GetContentToShow for single-item callbacks.
                if (_CacheInterval != value)
                {
                    _CacheInterval = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The target attribute of the link.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(EkWebControl.ItemLinkTargets._self),
        Description("The target attribute of the link.")]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get
            {
                return _itemLinkTarget;
            }
            set
            {
                // Unlike most setters, this one marks the control dirty even when the value is
                // unchanged. Any target other than _self becomes a TARGET attribute on item links.
                SetDirty();
                _itemLinkTarget = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// Determines whether or not to display an icon next to your navigation lists. NOTE: ONLY WORKS WITH ecmSummary AND ecmTeaser.
        /// </summary>
        [Browsable(true)]
        [Bindable(true)]
        [Description("Determines whether or not to display an icon next to your navigation lists. NOTE: ONLY WORKS WITH ecmSummary AND ecmTeaser.")]
        [DefaultValue(false)]
        [Category("Jallavik")]
        public bool IncludeIcons
        {
            get { return _IncludeIcons; }
            set
            {
                // Passed to WrapDmsMenu for each item; the markup path in ReadAll and single-item
                // callbacks force the backing field to true.
                if (_IncludeIcons != value)
                {
                    _IncludeIcons = value;
                    this.SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Enter name of a markup file that manages the display of this server control.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("Enter name of a markup file that manages the display of this server control.")]
        [Personalizable(),
        WebBrowsable()]
        public string MarkupLanguage
        {
            get
            {
                return _markupLanguage;
            }
            set
            {
                // Set without a change check. A non-empty value makes ReadAll use the markup
                // file's Repeater and OuterHtml formats instead of a template or XSLT, and makes
                // Render emit the callback script.
                SetDirty();
                _markupLanguage = value;
                this.DesignTimeFill();
            }
        }
        #endregion
        #region List Members

        /// <summary>
        /// Starts Fill the first time a collection member needs data and nothing has been fetched;
        /// HasCalledValidate stops later calls from filling again, even if _Item2 is still null.
        /// </summary>
        private void ValidateItem()
        {
            if ((_Item2 == null) && ! HasCalledValidate)
            {
                HasCalledValidate = true;
                Fill();
            }
            return;
        }

        #region GetIdentifier

        /// <summary>
        /// Builds the key from the XSLT hash, the keyword name and value with commas turned into
        /// underscores, the flag and number properties, the language, and 1 or 0 for whether
        /// Connection.UserID() is positive. With KeyWordName Keywords and KeyWordValue a,b, the key
        /// contains Keywordsa_b. Once set, the key is returned unchanged, so later property changes
        /// do not alter it for this instance.
        /// </summary>
        private string GetIdentifier()
        {
            if (string.IsNullOrEmpty(_identifier))
            {
                _identifier = "metadatalist_" + EkFunctions.GetComputeHash(this.DisplayXslt) + "_" + 
                    KeyWordName.Replace(",", "_") + 
                    KeyWordValue.Replace(",", "_") + 
                    GetIntFromBool(ExactPhrase) + 
                    FolderID + 
                    GetIntFromBool(Recursive) + 
                    MaxNumber + 
                    GetIntFromBool(GetHtml) + 
                    GetIntFromBool(Preview) + 
                    LanguageID + "_" + 
                    ((Connection.UserID()>0)?"1":"0");
            }
            return _identifier;
        }

        #endregion

        #region GetCache

        /// <summary>
        /// Retrieves the user control content from the cache.
        /// </summary>
        /// <param name="identifier">The cache identifier.</param>
        /// <returns>The cached object.</returns>
        protected override Object GetCache(String identifier)
        {
            // The cache is consulted only outside preview and only for page 1; other pages always
            // come from the fetch. The lookup uses GetIdentifier() rather than the identifier
            // argument.
            if (this.Preview == false && _currentPage == 1)
            {
                CacheData cd = Cache.GetCache(GetIdentifier()) as CacheData;
                long userId = 0;
                if (cd == null)
                    return null;
                // The user id comes from the CMS cookie; a missing cookie leaves 0, and a missing
                // user_id entry also gives 0 because Convert.ToInt64 of a null string returns 0.
                HttpCookie ecmCookie = CommonApiBase.GetEcmCookie();
                if (ecmCookie != null)
                {
                    userId = Convert.ToInt64(ecmCookie["user_id"]);
                }
                // Anonymous requests accept any entry; a signed-in user accepts it only when the
                // entry is not marked private, and otherwise the caller fetches again.
                if (userId == 0 || ((userId > 0) && !cd.Private)) return cd;
                else return null;
            }
            return null;
        }

        #endregion

		/// <summary>
		/// Trims the value and strips one pair of matching enclosing quotes. For the five
		/// characters "abc" in double quotes, Remove(0,1) leaves abc plus a trailing quote, and
		/// Remove(3,1) drops that quote, giving abc.
		/// </summary>
		private string ParseQuotesFromString(string val)
		{
            val = val.Trim();
	int length = val.Length;
	// A lone quote has length 1 and comes back trimmed but otherwise unchanged; mismatched pairs
	// such as a single quote at one end and a double quote at the other are also left alone.
	if (length > 1)
	{
		string start = val.Substring(0, 1);
		string finish = val.Substring(val.Length - 1, 1);
		if ((start == "\"" && finish == "\"") || (start == "\'" && finish == "\'"))
		{
			// The second Remove uses the length taken before the first removal; after one
			// character is gone, length minus 2 is the index of the last character.
			val = val.Remove(0, 1).Remove(length - 2, 1);
		}
	}

	return val;
		}

        /// <summary>
        /// Downloads content entries and stores it in _dsv.
        /// </summary>
        private void PopulateData()
        {
            // MaxNumber serves as the page size and _currentPage as the page; the fetch writes
            // TotalPages and RecordsAffected back through ref data.
            PageRequestData data = new PageRequestData();
            data.CurrentPage = _currentPage;
            data.PageSize = this.MaxNumber;

            _identifier = GetIdentifier();
            // One call carries every filter and sort property; _privateExists comes back by ref
            // and later decides whether Fill may cache the result.
            _Item2 = Connection.GetMetaDataListItems(KeyWordName, KeyWordValue, 
                ExactPhrase, FolderID, Recursive, MaxNumber, OrderBy, 
                SortOrder, ContentType, GetHtml, GetAnalyticsData, Preview, Language, this.Page, 
                EnablePaging, ref data, KeyWordValueSeparator, KeyWordValueMatchAll,
                ref _privateExists);

            // A null result becomes an empty array, so later code can tell fetched but empty
            // (length 0) apart from not fetched (null).
            if (_Item2 == null) { _Item2 = new ContentBase[0]; }
            _totalPages = data.TotalPages;
            _totalRecords = data.RecordsAffected;
            base.NormalizeBaseArray(ref _Item2);
        }

        /// <summary>
        /// Fetches items when needed, then copies each one into a ContentRow of _Item and builds
        /// _DisplayText from either a markup file or a template. At run time it fetches only when
        /// nothing is loaded yet; outside run time it fetches on every call, or returns early when
        /// no web service exists.
        /// </summary>
        private void ReadAll()
        {
            #region Getting Items
            if (RunTime)
            {
                if (_Item2 == null)
                {
                    PopulateData();
                }
            }
            // design time or when "runtime" control is used on a page designed in Visual Studio, but the site uses AlohaDevices functionality, i.e. goes from runTime to designTime
            else if (!CmsConnection.WSExists)
            {
                return;
            }
            else
            {
                PopulateData();
            }
            #endregion
                int i, k;
                string itemtext;

            // With no items nothing below runs: _DisplayText keeps its previous value and the rows
            // of _Item are not cleared.
            if ((_Item2 != null) && (_Item2.Length > 0))
            {
                _DisplayText = new StringBuilder();
                #region Load Template
                // Markup takes precedence over a template; LoadTemplate is not called at all when
                // MarkupLanguage is set.
                if (MarkupLanguage.Length > 0)
                {
                    _IncludeIcons = true;
                    // Outside a callback PostBackData is still null, so the request's combined
                    // parameters are handed to the markup reader instead.
                    if (PostBackData == null && RunTime)
                    {
                        PostBackData = HttpContext.Current.Request.Params;
                    }
                    _markupdata = Markup.ReadMarkup(MarkupLanguage, "MetadataList", this.Page, PostBackData);
                }
                else
                {
                    // An empty template leaves _DisplayText empty, which sends BuildOutput down
                    // the XSLT path.
                    _metalistTemplate = LoadTemplate();
                    if (_metalistTemplate.Length > 0)
                    {
                        // A template containing div is rendered as an unordered list with one li
                        // per item; any other template is wrapped in a full-width table.
                        if (_metalistTemplate.IndexOf("div") != -1)
                        {
                            _DisplayText.Append("<ul id=\"" + this.ClientID + "_ul \">");
                        }
                        else
                        {
                            _DisplayText.Append("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width=\"100%\">");
                        }
                    }
                }
                #endregion
                k = _Item2.Length;
                // _Error starts as the item count and is overwritten by the exception text of any
                // item that fails.
                _Error = k.ToString();
                itemtext = "";
                string itemLinkTarget = "";
                // Rows are rebuilt from scratch on each run so that Count matches the current
                // fetch.
                _Item.Tables[0].Rows.Clear();

                for (i = 0; (i < k); i++)
                {
                    // A failing item is skipped: its row is not added, CurrentItemIndex and the
                    // enumerator do not move, and the loop continues with the next item.
                    try
                    {
                        ContentItem.ContentRow r = (ContentItem.ContentRow) _Item.Tables[0].NewRow();

                        itemLinkTarget = "";
                        // With LinkTarget set to _blank the attribute text is TARGET="_blank";
                        // with _self nothing is added.
                        if (_itemLinkTarget != EkWebControl.ItemLinkTargets._self)
                        {
                            itemLinkTarget = " TARGET=\"" + LinkTarget.ToString() + "\"";
                        }
                        // Quick links that run script get no target attribute, whatever LinkTarget
                        // says.
                        if (_Item2[i].QuickLink.ToLower().IndexOf("javascript:") > -1)
                        {
                            itemLinkTarget = "";
                        }
                        r.DateModified = _Item2[i].DateModified;
                        r.ID = _Item2[i].Id;
                        // Rows hold the HTML-decoded title and quick link; the markup and template
                        // output below use the raw values from _Item2.
                        r.Title = HttpUtility.HtmlDecode(_Item2[i].Title);
                        r.QuickLink = HttpUtility.HtmlDecode(_Item2[i].QuickLink);

                        itemtext = "";
                        // Forms and archived forms never expose a teaser; itemtext stays empty for
                        // them and feeds both the row and the template.
                        if ((_Item2[i].ContentType != EkEnumeration.CMSContentType.Forms) && (_Item2[i].ContentType != EkEnumeration.CMSContentType.ArchivedForms))
                        {
                            itemtext = _Item2[i].Teaser;
                        }
                        r.Teaser = itemtext;
                        r.Html = _Item2[i].Html;
                        r.StartDate = _Item2[i].StartDate;
                        r.EndDate = _Item2[i].EndDate;
                        r.LastEditorFname = _Item2[i].LastEditorFname;
                        r.LastEditorLname = _Item2[i].LastEditorLname;
                        r.Hyperlink = _Item2[i].HyperLink;
                        r.DisplayStartDate = _Item2[i].DisplayStartDate;
                        r.FolderID = _Item2[i].FolderId;
                        r.ContentStatus = _Item2[i].ContentStatus;
                        // Language and EndDateAction are converted to long to fit the row's
                        // columns.
                        r.Language = Convert.ToInt64(_Item2[i].Language);
                        r.DisplayDateModified = _Item2[i].DisplayDateModified;
                        r.DisplayEndDate = _Item2[i].DisplayEndDate;
                        r.EndDateAction = Convert.ToInt64(_Item2[i].EndDateAction);
                        r.Comment = _Item2[i].Comment;
                        // hrf, built by WrapDmsMenu from the item, the target attribute and the
                        // icon and member-menu flags, fills the link slot in both the template and
                        // the markup output.
                        string hrf = WrapDmsMenu(_Item2[i], itemLinkTarget, IncludeIcons, MemberMenuActive);
                        if (MarkupLanguage.Length > 0)
                        {
                            // Repeater placeholders are positional: {0} server name, {1} total
                            // records, {2} running item number, {3} id, {5} title, {9} quick link,
                            // {10} hrf, {11} image, {12} link target, {13} status, {22} modified
                            // date as MM/dd/yyyy. EkItems[i] is the same object as _Item2[i] here
                            // because the array is non-empty.
                            _DisplayText.Append(string.Format(_markupdata.View[0].Repeater, new object[] { ServerName, _totalRecords, CurrentItemIndex, _Item2[i].Id, _Item2[i].Language, _Item2[i].Title, _Item2[i].ContentType, _Item2[i].Teaser, _Item2[i].Html, _Item2[i].QuickLink, hrf, GetContentImage(EkItems[i]), LinkTarget.ToString(), EkFunctions.GetItemStatusEnum(_Item2[i].ContentStatus), _Item2[i].FolderId, _Item2[i].LastEditorLname, _Item2[i].LastEditorFname, _Item2[i].DisplayDateCreated, _Item2[i].DisplayDateModified, _Item2[i].Comment, _Item2[i].Image, _Item2[i].ImageThumbnail, Convert.ToDateTime(_Item2[i].DateModified).Date.ToString("MM/dd/yyyy") }));
                        }
                        else if (_metalistTemplate.Length > 0)
                        {
                            if (_metalistTemplate.IndexOf("div") != -1)
                            {
                                _DisplayText.Append("<li>");
                                // Each field is formatted on its own: the template receives the
                                // field name as {0} and its value as {1}.
                                _DisplayText.Append(string.Format(_metalistTemplate, "Title", _Item2[i].Title));
                                _DisplayText.Append(string.Format(_metalistTemplate, "Teaser", itemtext));
                                _DisplayText.Append(string.Format(_metalistTemplate, "QuickLink", _Item2[i].QuickLink));
                                _DisplayText.Append(string.Format(_metalistTemplate, "HyperLink", hrf));
                                _DisplayText.Append(string.Format(_metalistTemplate, "DateModified", _Item2[i].DisplayDateModified));
                                _DisplayText.Append(string.Format(_metalistTemplate, "LastEditorFname", _Item2[i].LastEditorFname));
                                _DisplayText.Append(string.Format(_metalistTemplate, "LastEditorLname", _Item2[i].LastEditorLname));
                                _DisplayText.Append("</li>");
                            }
                            else
                            {
                                // Table templates receive three arguments: {0} the wrapped link,
                                // {1} the teaser and {2} an empty string.
                                _DisplayText.Append(string.Format(_metalistTemplate, hrf, itemtext, ""));
                            }
                        }
                        // The row is added only after every field was copied and formatted, so a
                        // failure above leaves no partial row.
                        _Item.Tables[0].Rows.Add(r);
                        CurrentItemIndex = (CurrentItemIndex + 1);
                        // Each added row also advances the enumerator index shared with Current.
                        MoveNext();
                    }
                    catch (Exception ex)
                    {
                        _Error = ex.ToString();
                    }
                }

                #region Closing Text
                //Markup Disposition
                if (MarkupLanguage.Length > 0)
                {
                    // The built items are moved out so that the builder can be refilled with the
                    // complete outer markup.
                    string itembuild = _DisplayText.ToString();
                    _DisplayText.Length = 0;
                    // Item text is brace-escaped before the second Format so literal braces
                    // survive: a{b becomes a{{b and prints as a{b. In OuterHtml only {0} server
                    // name, {1} total records and {12} link target carry values; the other slots
                    // up to {21} are empty.
                    _DisplayText.Append(string.Format(_markupdata.View[0].OuterHtml.Replace("[$ekrepeat]", itembuild.Replace("{", "{{").Replace("}", "}}")), new object[] { ServerName, _totalRecords, "", "", "", "", "", "", "", "", "", "", LinkTarget.ToString(), "", "", "", "", "", "", "", "", "" }));
                }
                else if (_metalistTemplate.Length > 0)
                {
                    if (_metalistTemplate.IndexOf("div") != -1)
                    {
                        // Closes the list or table opened before the loop, matching the same div
                        // test.
                        _DisplayText.Append("</ul>");
                    }
                    else
                    {
                        _DisplayText.Append("</table>");
                    }
                }
                #endregion
            }
        }

        /// <summary>
        /// Determines whether html or any other export format is affected by the "xslt sample" group.
        /// </summary>
        /// <returns>
        /// <b>true</b> - rendering html (affected), <br />
        /// <b>false</b> - rendering other export formats, i.e. xml, csv, excel, rtf, pdf (not affected by the "xslt sample" group).</returns>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "All code required."), SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "See <a href=\"http://docs.example/datacontrols/metadatalist.htm\">Design Notes</a>")]
        private bool RenderCollection()
        {
            XsltTypeConverter x = new Jallavik.Cms.Controls.XsltTypeConverter();
            TypeConverter.StandardValuesCollection val = new TypeConverter.StandardValuesCollection(x.GetStandardValues());

            // False when no XSLT is chosen or when the chosen one equals the first standard value
            // from XsltTypeConverter; Wrap adds the toolbar only when this returns true.
            if (val[0].ToString() == this.DisplayXslt || this.DisplayXslt == string.Empty)
            { return false; }
            else
            { return true; }
        }

        /// <summary>
        /// Builds the Collection XML from _Item2, calling Fill first if nothing was fetched and no
        /// build was attempted. Field values are inserted as they are, so markup inside Html or
        /// Teaser becomes child nodes; text that does not parse makes LoadXml throw, and the catch
        /// stores the message in _Error.
        /// </summary>
        protected override void CreateXml()
        {

            if (_Item2 == null && !HasCalledCreateXml)
            {
                Fill();
            }
            try
            {
                // A document that already has content is kept; XML is built only while _Doc is
                // still empty.
                if ((_Item2 != null) && (_Item2.Length > 0) && (_Doc.InnerXml == ""))
                {
                    // Each item becomes one Content element inside a single Collection root.
                    StringBuilder sXml = new StringBuilder();
                    int iSize = _Item2.Length;
                    int i;

                    sXml.Append("<Collection>");
                    for (i = 0; i < iSize; i++)
                    {
                        sXml.Append("<Content>");
                        sXml.Append("<ID>" + _Item2[i].Id + "</ID>");
                        sXml.Append("<Title>" + _Item2[i].Title + "</Title>");
                        sXml.Append("<QuickLink>" + _Item2[i].QuickLink + "</QuickLink>");
                        sXml.Append("<Teaser>" + _Item2[i].Teaser + "</Teaser>");
                        sXml.Append("<Html>" + _Item2[i].Html + "</Html>");
                        // Start, modified and end dates are converted from UTC to the requesting
                        // user's time zone; the Display fields are written as stored.
                        sXml.Append("<StartDate>" + EkFunctions.ConvertDateTimeUtcToClient(_Item2[i].StartDate, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</StartDate>");
                        sXml.Append("<DateModified>" + EkFunctions.ConvertDateTimeUtcToClient(_Item2[i].DateModified, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateModified>");
                        sXml.Append("<EndDate>" + EkFunctions.ConvertDateTimeUtcToClient(_Item2[i].EndDate, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</EndDate>");
                        sXml.Append("<LastEditorFname>" + _Item2[i].LastEditorFname + "</LastEditorFname>");
                        sXml.Append("<LastEditorLname>" + _Item2[i].LastEditorLname + "</LastEditorLname>");
                        sXml.Append("<Hyperlink>" + _Item2[i].HyperLink + "</Hyperlink>");
                        sXml.Append("<DisplayStartDate>" + _Item2[i].DisplayStartDate + "</DisplayStartDate>");
                        sXml.Append("<FolderID>" + _Item2[i].FolderId.ToString() + "</FolderID>");
                        sXml.Append("<ContentStatus>" + _Item2[i].ContentStatus.ToString() + "</ContentStatus>");
                        sXml.Append("<Language>" + _Item2[i].Language.ToString() + "</Language>");
                        sXml.Append("<DisplayDateModified>" + _Item2[i].DisplayDateModified + "</DisplayDateModified>");
                        sXml.Append("<DisplayEndDate>" + _Item2[i].DisplayEndDate + "</DisplayEndDate>");
                        sXml.Append("<EndDateAction>" + _Item2[i].EndDateAction.ToString() + "</EndDateAction>");
                        sXml.Append("<Comment>" + _Item2[i].Comment + "</Comment>");
                        sXml.Append("<Image>" + _Item2[i].Image + "</Image>");
                        sXml.Append("<ImageThumbnail>" + _Item2[i].ImageThumbnail + "</ImageThumbnail>");
                        sXml.Append("<DateCreated>" + _Item2[i].DateCreated + "</DateCreated>");
                        // AnalyticsInfo is always present; its three children appear only when the
                        // item has analytics data.
                        sXml.Append("<AnalyticsInfo>");

                        if (_Item2[i].AnalyticsInfo != null)
                        {
                            sXml.Append("<ContentRatingAverage>" + (_Item2[i].AnalyticsInfo.ContentRatingAverage.ToString() ?? string.Empty) + "</ContentRatingAverage>");
                            sXml.Append("<ContentRatingCount>" + (_Item2[i].AnalyticsInfo.ContentRatingCount.ToString() ?? string.Empty) + "</ContentRatingCount>");
                            sXml.Append("<ContentViewCount>" + (_Item2[i].AnalyticsInfo.ContentViewCount.ToString() ?? string.Empty) + "</ContentViewCount>");
                        }

                        sXml.Append("</AnalyticsInfo>");
                        sXml.Append("</Content>");
                    }
                    sXml.Append("</Collection>");

                    // Loading replaces the whole document, so the element order above is what XSLT
                    // and cached copies see.
                    _Doc.LoadXml(sXml.ToString());
                }
                else if ((_Item2 == null) || (_Item2.Length == 0))
                {
                    // With no items the document still gets an empty Collection root rather than
                    // staying empty.
                    _Doc.LoadXml("<Collection></Collection>");
                }
            }
            catch (Exception e)
            {
                _Error = e.ToString();
            }
            finally
            {
                // Set even when building failed, so XmlDoc does not call CreateXml again.
                this.HasCalledCreateXml = true;
            }
        }

        /// <summary>
        /// Returns the XML for the given metadata list.
        /// </summary>
        public override XmlDocument XmlDoc
        {
            get
            {
                // The first read builds the XML, which may itself run Fill; later reads return the
                // same document.
                if (!HasCalledCreateXml) { this.CreateXml(); }
                return _Doc;
            }
            set
            {
                // The getter returns an assigned document as it is once CreateXml has run, because
                // CreateXml builds only into an empty document.
                SetDirty();
                _Doc = value;
            }
        }

        #region Fill
        /// <summary>
        /// Populates the metadatalist control.
        /// </summary>
        public override void Fill()
        {
            // Runs when the control is dirty and CallBackCheck allows it, or whenever a callback
            // set _ExecuteFillOnCallBack; otherwise the previous output stays.
            if ((Dirty && CallBackCheck()) || _ExecuteFillOnCallBack)
            {
                _FillCount += 1;
                this.Title = " ";
                // Title is set to a single space before output is built. GetCache ignores its
                // argument and hits only for non-preview page 1 requests.
                CacheData cd = GetCache(GetIdentifier()) as CacheData;
                // A cache hit restores items, rows, XML, record count and private flag together,
                // so every view of the control matches the cached fetch.
                if (RunTime && (cd != null) && (cd.Data != null) && Cache.Cacheable(false))
                {
                    #region use Cached
                    _Item2 = cd.Data as ContentBase[];
                    _Item = cd.ViewData as ContentItem;
                    _privateExists = cd.Private;
                    _Doc = cd.Document;
                    _totalRecords = cd.RecordsAffected;
                    // The page count is not stored in the entry; it is derived from the cached
                    // record count and MaxNumber.
                    _totalPages = cd.TotalPages(MaxNumber);
                    
                    // At cache levels other than 2, the stored display text is turned into Text
                    // again through BuildOutput; at level 2 the stored final Text is reused
                    // directly, including as the callback result.
                    if (Cache.CacheLevel() != 2)
                    {
                        _DisplayText = new StringBuilder(cd.DisplayText);
                        BuildOutput();
                    }
                    else
                    {
                        Text = cd.Text;
                        _callbackresult = cd.Text;
                    }
                    #endregion
                }
                else
                {
                    #region get and build
                    ReadAll();
                    BuildOutput();
                    // Only run-time, non-preview, first-page results without private items are
                    // stored, and only when the cache is enabled. CreateXml runs first so the
                    // entry carries a filled document.
                    if (RunTime && this.Preview == false && _currentPage == 1 && !_privateExists && (_Item2 != null) && Cache.Cacheable(false))
                    {
                        CreateXml();
                        cd = new CacheData();
                        cd.Data = _Item2;
                        cd.Private = _privateExists;
                        cd.ViewData = _Item;
                        cd.Text = Text;
                        cd.RecordsAffected = _totalRecords;
                        cd.DisplayText = (_DisplayText == null) ? "" : _DisplayText.ToString();
                        cd.Document = _Doc;
                        // CacheInterval is the lifetime handed to PutCache for this key.
                        PutCache(GetIdentifier(), cd, this.CacheInterval);

                    }
                    #endregion
                }
                // The control is set clean after either path; from then on Fill's guard depends on
                // Dirty or _ExecuteFillOnCallBack.
                SetClean();
                
            }
        }
        #endregion

        #region Wrap
        /// <summary>
        /// Wraps the content with the content wrapper.
        /// </summary>
        /// <param name="html">The content to wrap.</param>
        /// <returns>The wrapped content.</returns>
        public override string Wrap(string Html)
        {
            // The toolbar is added only at run time with a non-default XSLT; design time and the
            // default XSLT return the HTML unchanged.
            if (RunTime && RenderCollection())
                {
                    // This check is to prevent the toolbar from being applied when in the editor...it's done differently there.
                    bool toolbarEnabled = !((Jallavik.Cms.CommonApiBase)Connection.api).CmsPreview;
                    // In CMS preview the toolbar is skipped and the HTML is returned as it is.
                    if (toolbarEnabled)
                    {
                        EkWebMenu MenuInformation = (Jallavik.Cms.ToolBar.EkWebMenu)((Jallavik.Cms.CommonApi)Connection.api).EkToolbarRef;
                        // The menu id is unique per control because underscores are dropped from
                        // ClientID: ctl00_list1 gives MetaDataListCustomGuidctl00list1.
                        MenuInformation.SetMenuGuid = "MetaDataListCustomGuid" + this.ClientID.Replace("_", "");
                        MenuInformation.MenuContent.Append(Html);
                        MenuInformation.ObjectInformation.ObjectId = FolderID;
                        // The toolbar treats the list as a folder: FolderID is both the object id
                        // and the folder id, and the language comes from the current request.
                        MenuInformation.ObjectInformation.ObjectType = "1006";
                        MenuInformation.ObjectInformation.FolderId = FolderID;
                        MenuInformation.ObjectInformation.ObjectLanguage = ((Jallavik.Cms.CommonApiBase)Connection.api).RequestInformationRef.ContentLanguage;
                        MenuInformation.DisplayType.DisplayType = MenuInformation.DisplayType.Folder;
                        return MenuInformation.Render().ToString();
                    }
                    return Html;
                }
                return Html; // design time
        }
        #endregion
        /// <summary>
        /// Draws the user control.
        /// </summary>
        /// <param name="writer"></param>
        protected override void Render(HtmlTextWriter writer)
        {
            // Script is emitted only on page requests, not callbacks, and only when paging or
            // markup needs client callbacks.
            if (RunTime && !Page.IsCallback)
            {
                if (EnablePaging || MarkupLanguage != "")
                {
                    StringBuilder sb = new StringBuilder();
                    string ajaxCallback = Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false).ToString();
                    // The __LoadMetaList function named after ClientID puts the context string and
                    // an ampersand in front of the arguments, then fires the callback whose result
                    // goes to IAjax.DisplayResult. The item-show and bubble functions put
                    // pagerequest, __ecmid and the control id into that context, and
                    // RaiseCallbackEvent reads them back.
                    sb.Append("<script type=\"text/javascript\" language=\"javascript\" defer=\"defer\"> <!-- \n function __LoadMetaList" + this.ClientID + "(args,context){args=context+" + "\"&\"" + "+args;" + ajaxCallback + ";}");
                    sb.Append("function OnMetaDataListItemShow(id,tag){__LoadMetaList" + this.ClientID + "(IAjax.getArguements(),'pagerequest=showcontent&__ecmid='+id+'&control=" + this.ClientID + "&__ecmdiv='+tag);}");
                    sb.Append("function OnMetaDataListBubble(id,width,event){__LoadMetaList" + this.ClientID + "(IAjax.getArguements(),'pagerequest=bubble&__ecmid='+id+'&control=" + this.ClientID + "&bubblewidth='+width+'&X='+EBubble.EventX(event)+'&Y='+EBubble.EventY(event));} \n // --> \n </script>");

					var sm = ScriptManager.GetCurrent(Page);
					// During an asynchronous postback the block is registered with the
					// ScriptManager so it reaches the client with the partial update; otherwise it
					// is written inline.
					if (sm != null && sm.IsInAsyncPostBack)
					{
						ScriptManager.RegisterStartupScript(this, GetType(), "script_" + this.ClientID, sb.ToString(), false);
					}
					else
					{
						writer.Write(sb.ToString());
					}
                    // The hidden __EkAjaxHidden field is written for every link target except
                    // _blank.
                    if (this.LinkTarget != EkWebControl.ItemLinkTargets._blank)
                        writer.Write("<input type=\"hidden\" class=\"storeuserData\" id=\"__EkAjaxHidden" + this.ClientID + "\" name=\"__EkAjaxHidden" + this.ClientID + "\" value=\"\"/>");
                }
            }

            // The script and hidden field are written before whatever base.Render produces.
            base.Render(writer);

        }

        /// <summary>
        /// Initializes the control.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            // Init-time filling is switched off, which leaves Fill to RenderContents, callbacks
            // and the lazy accessors.
            this.DoInitFill = false;
            if (RunTime && !Page.IsCallback)
            {
                // Register CSS (for exposed menus), jquery and app.js file for toolbar support
                this.RegisterAllDmsMenuCssAndScripts();
            }
            // Bubble images and styles, user data styles and ajax.js are registered only on page
            // requests, never on callbacks.
            if (RunTime && !Page.IsCallback)
            {
                this.RegisterBubbleImgPath();
                this.RegisterBubbleStyleTag();
                this.RegisterUserDataStyleTag();
                Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
            }
            base.OnInit(e);
        }

        /// <summary>
        /// Displays the text that can be changed to the screen.
        /// </summary>
        /// <param name="writer"></param>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            // When Fill leaves Text blank, ClearText runs after writing, once the output has gone
            // out.
            bool clear = false;
            this.Fill();
            if (this.Text.Trim() == string.Empty)
            {
                clear = true;
            }

            // A hidden control writes only the placeholder with the keyword name and item count,
            // not the list.
            if (!Hide)
            {
                writer.Write(this.Wrap(this.Text));
            }
            else
            {
                writer.Write(this.DesignTimeParse("MetaDataList[KeyWordName=" + KeyWordName + "] - Count: " + Count.ToString()));
            }
            if (clear == true)
            {
                this.ClearText();
            }

            base.RenderContents(writer);
        }

        /// <summary>
        /// Define all the show methods and properties from ShowBase.
        /// </summary>
        protected override void BuildOutput()
        {
            // Does nothing once Text holds output, so text restored from the cache earlier in Fill
            // is kept.
            if (this.Text.Trim() == string.Empty)
            {
                string s = string.Empty;
                try
                {
                    // Prebuilt display text is used only when a template or markup file was
                    // loaded. XSLT output goes through the default path.
                    if (_DisplayText != null && _DisplayText.ToString().Length > 0 && (_metalistTemplate.Length > 0 || MarkupLanguage.Length > 0))
                    {
                        Text = _DisplayText.ToString();
                        s = Text;
                    }
                    else
                    {
                        #region Default Output
                        // Reading XmlDoc already runs CreateXml once; the explicit call covers a
                        // document that is still empty afterwards while items exist.
                        if ((_Item2 != null) && (_Item2.Length > 0) && (XmlDoc.InnerXml == ""))
                        {
                            this.CreateXml();
                        }
                        else if ((_Item2 == null) || (_Item2.Length == 0))
                        {
                            // With no items an empty Collection document is loaded and marked as
                            // built, so later XmlDoc reads do not rebuild it.
                            _Doc.LoadXml("<Collection></Collection>");
                            HasCalledCreateXml = true;
                        }
                        s = GetDisplayString();
                        Text = s;
                        #endregion
                    }

                    if (Text.Length > 0 && EnablePaging)
                    {
                        // Page links are appended after the list, and the result also becomes the
                        // callback payload, so a page callback returns the list and the pager
                        // together.
                        Text = AddPageLink(Text, _totalPages, _currentPage, this.ClientID, "__LoadMetaList" + this.ClientID, "");
                        _callbackresult = Text;
                    }
                    if (Text.Trim() != string.Empty)
                    {
                        if (RunTime)
                        {
                            // With no rows, the ek_UserMenuType setting equal to 0 and a logged-in
                            // user, the output is replaced by No Items.
                            if (Count == 0 && System.Configuration.ConfigurationManager.AppSettings["ek_UserMenuType"] == "0")
                            {
                                ApplicationAPI applicationAPI = new ApplicationAPI();
                                if (Connection.LoggedInRT())
                                {
                                    Text = "No Items";
                                }
                            }
                        }
                        else if (Count == 0)
                        {
                            // At design time an empty result shows the placeholder with count 0.
                            Text = this.DesignTimeParse("MetaDataList[KeyWordName=" + KeyWordName + "] - Count: " + Count.ToString());
                        }
                    }
                    else if (DesignTime)
                    {
                        Text = this.DesignTimeParse("MetaDataList[KeyWordName=" + KeyWordName + "] - Count: " + Count.ToString());
                    }
                }
                catch (WsDneException)
                {
                    // A missing web service or a null reference gives the plain placeholder; any
                    // other failure shows the error placeholder and stores the exception text in
                    // _Error.
                    Text = this.DesignTimeParse("MetaDataList[KeyWordName=" + KeyWordName + "]");
                }
                catch (NullReferenceException)
                {
                    Text = this.DesignTimeParse("MetaDataList[KeyWordName=" + KeyWordName + "]");
                }
                catch (Exception e)
                {
                    Text = this.DesignTimeParse("MetaDataList[KeyWordName=" + KeyWordName + "] - Error occured");
                    _Error = e.ToString();
                }
            }
        }

        /// <summary>
        /// Sets or gets whether or not to look for external HTML file
        /// </summary>
        public override bool SuppressWrapperTags
        {
            // Always reports false for this control; the setter still forwards the value to the
            // base.
            get { return false; }
            set
            {
                base.SuppressWrapperTags = value;
            }
        }
        #endregion
        #region Enumerator Members

        /// <summary>
        /// Resets the enumerator.
        /// </summary>
        public void Reset()
        {
            // ReadAll calls MoveNext for each row it adds, so after a fill the index is no longer
            // -1; Reset sets it back to before the first row.
            index = -1;
        }

        /// <summary>
        /// Returns the current record.
        /// </summary>
        [Browsable(false)]
        public object Current
        {
            get
            {
                // With no rows Current returns an empty string instead of a row; with rows, index
                // must already have been moved to 0 or beyond by MoveNext.
                if (Count > 0)
                {
                    return (_Item.Tables[0].Rows[index]);
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// Moves to the next record.
        /// </summary>
        /// <returns></returns>
        public bool MoveNext()
        {
            index++;
            // Stays true while index is below Count; reading Count may itself start the first
            // Fill.
            return (index < Count);
        }
        #endregion
        #region Collection Members
        /// <summary>
        /// Whether the collection is synchronized.
        /// </summary>
        [Browsable(false)]
        public bool IsSynchronized
        {
            get
            {
                // ValidateItem may run Fill first; the answer comes from the row collection of
                // _Item.
                ValidateItem();
                return _Item.Tables[0].Rows.IsSynchronized;
            }
        }

        /// <summary>
        /// Sets or Gets the number of records in the collection.
        /// </summary>
        [Description("Indicates the number of elements in your Collection."),
        Category("Data")]
        public int Count
        {
            get
            {
                int count = 0;
                try
                {
                    // Any failure, including one inside a first Fill, is reported as zero items
                    // instead of being thrown.
                    ValidateItem();
                    count = _Item.Tables[0].Rows.Count;
                }
                catch
                {
                    count = 0;
                }
                return count;
            }
        }

        /// <summary>
        /// Copies the collection to an array.
        /// </summary>
        /// <param name="array"></param>
        /// <param name="i"></param>
        public void CopyTo(Array array, int i)
        {
            ValidateItem();
            // Copies the DataRow objects of _Item, not the ContentBase items.
            _Item.Tables[0].Rows.CopyTo(array, i);
        }

        /// <summary>
        /// Gets the syncronization root.
        /// </summary>
        [Browsable(false)]
        public object SyncRoot
        {
            get
            {
                ValidateItem();
                return _Item.Tables[0].Rows.SyncRoot;
            }
        }

        /// <summary>
        /// Gets the enumerator.
        /// </summary>
        /// <returns></returns>
        public IEnumerator GetEnumerator()
        {
            // Unlike the other members this does not call ValidateItem, so it enumerates only rows
            // that already exist.
            return (_Item.Tables[0].Rows.GetEnumerator());
        }
        #endregion
        #region Data Source Members
        DataSourceView IDataSource.GetView(string viewName)
        {
            // Data binding starts the first fill; the view is created once over _Item and returned
            // for any requested name.
            ValidateItem();
            if (_dsv == null)
            {
                _dsv = new EkDataSourceView(this, this.ClientID, _Item);
            }
            return _dsv;
        }

        ICollection IDataSource.GetViewNames()
        {
            // Only one view name is advertised.
            return (new ArrayList(1) { "MetaDataListResult" });
        }

        event EventHandler IDataSource.DataSourceChanged
        {
            // Handlers are kept in the control's Events list under the shared static key.
            add { Events.AddHandler(_OnDataSourceChanged, value); }
            remove { Events.RemoveHandler(_OnDataSourceChanged, value); }
        }
        #endregion
        #region Interfaces

        /// <summary>
        /// Gets the row of an entity at a given index.
        /// </summary>
        public ContentItem.ContentRow this[int i]
        {
            get
            {
                // Reads rows already built and does not fill or check the range, so an index at or
                // beyond Count throws from the row collection.
                ContentItem.ContentRow returnData = (ContentItem.ContentRow)_Item.Tables[0].Rows[i];
                return returnData;
            }
        }

        /// <summary>
        /// Returns an array of items matching the KeyWord/Value provided.
        /// </summary>
        [Browsable(false)]
        public ContentBase[] EkItems
        {
            get
            {
                // Fill runs when nothing has been fetched; an empty result is returned as null
                // rather than as an empty array.
                if (_Item2 == null)
                {
                    Fill();
                }
                if (_Item2.Length == 0)
                {
                    return (null);
                }
                return _Item2;
            }
        }

        /// <summary>
        /// Gets whether or not the list holds one or more collections.
        /// </summary>
        public bool ContainsListCollection
        {
            get
            {
                // Both list members delegate to the row table, so binding sees the same rows as
                // Count and the indexer.
                return ((IListSource)_Item.Tables[0]).ContainsListCollection;
            }
        }

        /// <summary>
        /// Returns an ilist of the collection.
        /// </summary>
        /// <returns></returns>
        public IList GetList()
        {
            return ((IListSource)_Item.Tables[0]).GetList();
        }

        /// <summary>
        /// Returns teh menu contents for an ajax call.
        /// </summary>
        /// <returns></returns>
        public string GetCallbackResult()
        {
            // Wrapping is applied unless RaiseCallbackEvent already wrapped single-item output and
            // cleared callbackwrap.
            if (callbackwrap)
            {
                _callbackresult = Wrap(_callbackresult);
            }
            return _callbackresult;
        }

        /// <summary>
        /// This function is responsible for handling all __CALLBACK requests that this control
        /// makes. This includes fetching the content and executing ExecuteScript requests.
        /// </summary>
        /// <param name="eventArgs"></param>
        public void RaiseCallbackEvent(string eventArgs)
        {
            // Parses the callback string as a query string. A missing __ecmcurrentpage or __ecmid
            // converts to 0, and page 0 skips the cache lookup in GetCache.
            _callbackresult = "";
            PostBackData = new NameValueCollection();
            PostBackData = HttpUtility.ParseQueryString(eventArgs);
            _currentPage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
            long currentid = Convert.ToInt64(PostBackData["__ecmid"]);
            string command = PostBackData["pagerequest"];
            _ExecuteFillOnCallBack = true; // For PageRequest, since Fill gets call after _DisplayOutput execute..
            // Single-item requests render one content item through the markup file; any other
            // command refills the list for the requested page.
            if (command == "bubble" || command == "showcontent")
            {
                ContentBase contentblock;
                contentblock = GetContentToShow(currentid, LanguageID, CacheInterval);
                // An unknown or missing item leaves the result empty, and callbackwrap is left as
                // it was.
                if ((contentblock != null) && (contentblock.Id > 0))
                {
                    MarkupData currentmarkup = Markup.ReadMarkup(MarkupLanguage, "MetadataList", this.Page, PostBackData);
                    _IncludeIcons = true;
                    if (command == "bubble")
                    {
                        // Bubble placeholders follow the repeater layout from {3} on, with {1} and
                        // {2} empty and {10} the item's raw hyperlink instead of a wrapped link.
                        _callbackresult = string.Format(currentmarkup.BubbleFormat, new object[] { ServerName, "", "", contentblock.Id, contentblock.Language, contentblock.Title, contentblock.ContentType.ToString(), contentblock.Teaser, contentblock.Html, contentblock.QuickLink, contentblock.HyperLink, GetContentImage(contentblock), LinkTarget.ToString(), EkFunctions.GetItemStatusEnum(contentblock.ContentStatus), contentblock.FolderId, contentblock.LastEditorLname, contentblock.LastEditorFname, contentblock.DisplayDateCreated, contentblock.DisplayDateModified, contentblock.Comment, contentblock.Image, contentblock.ImageThumbnail });
                    }
                    else
                    {
                        //Possible Problem with Relative Physical Paths
                        string ekmarkup = HttpContext.Current.Server.MapPath(MarkupLanguage).Replace(HttpContext.Current.Request.PhysicalApplicationPath, "");
                        // The custom tag carries the URL-encoded update target, the markup path
                        // relative to the application root with each backslash doubled, the client
                        // id and the control type; a relative path such as views\list.ekml becomes
                        // views\\list.ekml.
                        string customtag = "&amp;ctlupdateid=" + HttpUtility.UrlEncode(PostBackData["__ecmdiv"] ?? string.Empty) + "&amp;ctlmarkup=" + ekmarkup.Replace("\\","\\\\") + "&amp;cltid=" + this.ClientID + "&amp;ctltype=MetaDataList";
                        _callbackresult = string.Format(currentmarkup.ContentFormat, new object[] { ServerName, "", "", contentblock.Id, contentblock.Language, contentblock.Title, contentblock.ContentType.ToString(), contentblock.Teaser, contentblock.Html, contentblock.QuickLink, contentblock.HyperLink, GetContentImage(contentblock), LinkTarget.ToString(), EkFunctions.GetItemStatusEnum(contentblock.ContentStatus), contentblock.FolderId, contentblock.LastEditorLname, contentblock.LastEditorFname, contentblock.DisplayDateCreated, contentblock.DisplayDateModified, contentblock.Comment, contentblock.Image, contentblock.ImageThumbnail });
                        // Show-content output is wrapped in the ajax toolbar built from the item
                        // and the custom tag.
                        _callbackresult = WrapAjaxToolBar(_callbackresult, contentblock, customtag);
                    }
                    // The formatted output is HTML-decoded before it is returned, and callbackwrap
                    // is cleared so GetCallbackResult does not wrap it a second time.
                    _callbackresult = HttpUtility.HtmlDecode(_callbackresult);
                    callbackwrap = false; //Already wrapped
                }
            }
            else
            {
                // Because _ExecuteFillOnCallBack is set, Fill runs even if nothing changed, using
                // the requested _currentPage; when paging is on, BuildOutput stores the paged text
                // in _callbackresult.
                Fill();
            }
        }
        #endregion
    }

    #endregion
}
