/*
 * Renders a Smart Form index search: on first load it writes a search form for the configured
 * Smart Form, and on a postback, an AJAX callback or an explicit Search call it gathers field
 * criteria, runs a keyword search through the search manager and renders the hits. Criteria come
 * from one of three places: the predefined SearchParmXML (BuildSearchParameter), callback
 * arguments parsed into PostBackData (GetSearchRequest), or posted form fields
 * (GetNonAjaxSearchRequest). All of them end up in SearchParmCol. DoSearch then calls LoadSearch,
 * which turns that collection plus the paging and ordering settings into request data. It next
 * calls GetXML, which fills both the HTML in _DisplayText and the row table in _Item. Fill runs
 * ReadAll and then BuildOutput only while the control is dirty, which is why property setters call
 * SetDirty to force a rebuild. The collection, enumerator, IListSource and IDataSource members all
 * read the _Item rows, so they hold data only after a search has run.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing.Design;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Xml;
    using Jallavik.Cms;
    using Jallavik.Cms.API;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Search;
    using Jallavik.Cms.WebSearch.SearchData;
    using Jallavik.Cms.WebSearch;
    using Jallavik.Cms.Search.Compatibility;

    /// <summary>
    ///     Displays a search form and interface for a Smart Form Index Search.
    ///     Allows you to perform a customized search using metadata defined in a Smart Form definition.
    /// </summary>
    [DefaultProperty("XmlConfigId"), ToolboxData("<{0}:IndexSearch runat=server></{0}:IndexSearch>"), PersistChildren(true)]
    public class IndexSearch : EkXsltBase, System.Collections.IEnumerator, System.Collections.IEnumerable, System.ComponentModel.IListSource, IDataSource, ICallbackEventHandler
    {
        #region Members

        /// <summary>
        /// Key object under which DataSourceChanged handlers are stored in the control's Events
        /// list; being static, every instance uses the same key.
        /// </summary>
        private static object _OnDataSourceChanged = new object();
        /// <summary>
        /// The id "__indexsearchresult" matches the control= value that the AJAX paging links in
        /// GetXML send back. Search, Search(HttpRequest) and BuildOutput wrap result markup in this
        /// div and its closing tag.
        /// </summary>
        const string SEARCH_RESULT_DIV_OPEN_TAG = "<div id=\"__indexsearchresult\" class=\"searchResults\">";
        const string SEARCH_RESULT_DIV_CLOSE_TAG = " </div>";
        private long _FolderId;
        /// <summary>
        /// Cursor for the IEnumerator members. Reset sets it to 0 and MoveNext increments it before
        /// comparing it with the row count.
        /// </summary>
        private int index;
        private long _XmlConfigId;
        /// <summary>
        /// Results of the last DoSearch. They are exposed through EkItems and stay null until a
        /// search has run.
        /// </summary>
        private Jallavik.Cms.Common.IndexSearchItems[] result;
        /// <summary>
        /// Set by ReadAll and BuildOutput. It is true when SearchParmXML is non-empty (ReadAll
        /// only) or when CheckForPostback detects a submitted search, and it decides whether
        /// results are fetched and appended to Text.
        /// </summary>
        private bool IsPostBack;
        /// <summary>
        /// Holds the ShowSearchBoxAlways value from the moment SearchParmXML became non-empty, so
        /// that clearing SearchParmXML can restore it.
        /// </summary>
        private bool bShowSearchBox;
        private bool _Recursive = true;
        private bool _Weighted;
        private bool _ShowSearchBoxAlways = true;
        private bool WrapMe = true;
        /// <summary>
        /// Typed data set whose first table gets one ContentRow per result in GetXML. It backs the
        /// indexer, enumeration, data binding and IListSource members.
        /// </summary>
        private IndexSearchItem _Item = new IndexSearchItem();
        private string _SearchParmXML = string.Empty;
        private string _OrderBy = "Title";
        private string _CustomOrderBy = "";
        private string _OrderByDirection = "Ascending";
        private string _ContentParameter = string.Empty;
        /// <summary>
        /// These label fields start out as resource keys. GetSearchBlock passes each one through
        /// LocalizeString before it reaches the search form markup.
        /// </summary>
        private string _NoResultMessage = "res_isrch_nohits";
        private string _ButtonText = "res_isrch_btn";
        private string _LabelSelect = "res_isrch_unslct";
        private string _LabelEqual = "res_isrch_eqauls";
        private string _LabelLessThan = "res_isrch_less_equals";
        private string _LabelGreaterThan = "res_isrch_grter_equals";
        private string _LabelBetween = "res_isrch_btween";
        private string _LabelExactPhrase = "res_isrch_xact";
        private string _LabelContains = "res_isrch_conts";
        private string _Labelinputnumber = "res_isrch_iputnum";
        private string _Labelinputdate = "res_isrch_iputdt";
        private string _Labelon = "res_isrch_on";
        private string _Labelbefore = "res_isrch_bfore";
        private string _Labelafter = "res_isrch_after";
        private string _LabeldateBetween = "res_isrch_dbtween";
        private string _FormName = "";
        private string _XPath = string.Empty;
        private string _BackHitsMarker = string.Empty;
        private string _ButtonImgSrc = string.Empty;
        /// <summary>
        /// One search criterion supplied in code. AddParm copies its five fields into an
        /// EkAdvanceSearchParm that it appends to SearchParmCol.
        /// </summary>
        public struct SearchPram
        {
            public string XPath;
            public EkEnumeration.XMLDataType DataType;
            public EkEnumeration.XMLSearchRangeType SearchType;
            public string Value1;
            public string Value2;
        }
        /// <summary>
        /// Public criterion read by the parameterless AddParm; fill it in before each call.
        /// </summary>
        public SearchPram Parm;
        /// <summary>
        /// Page size for results. When it is 0, ConvertToSearchRequestData replaces it with the
        /// provider's page size, so the paging arithmetic in GetXML divides by a positive number.
        /// </summary>
        private int _MaxResults = 10;
        private string _indexsearchTemplate = "";
        private bool _EncodeContentHtml = true;
        /// <summary>
        /// Search text that FormatQuicklink appends to result links as the terms query value and
        /// that the databind-only pager passes to NextSearchPage.
        /// </summary>
        private string _searchText = "";
        /// <summary>
        /// One-based page number. ConvertToSearchRequestData sets it from the callback or form
        /// data, and GetXML turns a value of 0 into 1.
        /// </summary>
        private int _currentpage = 1;
        /// <summary>
        /// Markup handed back to the browser by GetCallbackResult. RaiseCallbackEvent resets it on
        /// every callback.
        /// </summary>
        private string _callbackresult = "";
        private bool _showTaxCategory = false;
        /// <summary>
        /// Taxonomy category chosen on the client (ecmSelTaxCategory). LoadSearch uses it to narrow
        /// the search only when ShowCategories is true.
        /// </summary>
        private string _searchCategories = "";
        private string[] _taxCategories;
        /// <summary>
        /// Tree markup of the categories found by the wider search in LoadSearch.
        /// RaiseCallbackEvent embeds it in a script call.
        /// </summary>
        private string _categoryXml = "";

        /// <summary>
        /// Client-side handler that MakeTreeViewMarkUp wires into the category tree it builds.
        /// </summary>
        private string _taxonomySrchHandler = "EkTaxonomySearch.DoTaxonomySearch();";
        private Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator _taxonomyOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.and;
        /// <summary>
        /// Criteria for the next search. The three builders replace this collection, while AddParm
        /// appends to it.
        /// </summary>
        private EkAdvanceSearchCol SearchParmCol = new EkAdvanceSearchCol();
        /// <summary>
        /// Maps keys 0 to n-1 onto the IndexSearchItems of the current page. GetXML stores it and
        /// CreateXml reads it to build the XML document.
        /// </summary>
        private Hashtable _htResult;
        private EkWebControl.ItemLinkTargets _itemLinkTarget;
        private string[] InvalidManagedPropertyChars =            new string[] {  ":", ";", ",", "(", ")", "[", "]", "{", "}", "%", "$", "_", "+", "!", "*", "=", "&", "?", "@", "#", "\\", "~", " ", "\"", "'", "<", ">", "|", "`", "^" };
        /// <summary>
        /// Total number of hits reported by the search response. It is not limited to the current
        /// page and drives the page count and the "Results x - y of z" line.
        /// </summary>
        private int _resultCount;
        /// <summary>
        /// Pager markup built by GetXML. GetDisplay appends it after XSLT output, and GetXML
        /// appends it after template output.
        /// </summary>
        private string pagestring;

        /// <summary>
        /// Name/value pairs parsed from the callback argument string. It is null until
        /// RaiseCallbackEvent runs, so GetSearchRequest and the AJAX page lookup only find data
        /// during a callback.
        /// </summary>
        private System.Collections.Specialized.NameValueCollection PostBackData = null;
        #endregion

        /// <summary>
        /// Instantiates a new instance of the IndexSearch class.
        /// </summary>
        public IndexSearch()
        {
            // Of the three templates set here only the ordered-list one contains "span". GetXML
            // looks for that word to decide between list markup and table markup, and uses the
            // teaser template's two placeholders for link and teaser.
            base.WrapTag = "div";
            base._navigationTemplate = "<tr><td>{0}</td></tr>";
            base._teaserTemplate = "<tr><td>{0}</td></tr><tr><td>{1}</td></tr><tr><td>&nbsp;</td></tr>";
            base._orderedlistTemplate = "<span id=\"{0}\" >{1}</span>";
        }
        #region Properties
        /// <summary>
        /// If this property is set to true, Content Html in returned result will be encoded.
        /// </summary>
        [DefaultValue(true), Category("Jallavik"), Description("If this property is set to true, Content Html in returned result will be encoded."), Bindable(true)]
        public bool EncodeContentHtml
        {
            get
            {
                return this._EncodeContentHtml;
            }
            set
            {
                // Like most setters here, it marks the control dirty only on a real change, so
                // that the next Fill runs ReadAll and BuildOutput again.
                if (value != this._EncodeContentHtml)
                {
                    SetDirty();
                    this._EncodeContentHtml = value;
                }
            }
        }


        /// <summary>
        /// Checks the QueryString for this value and replaces the search results with a content block when specified. Leave blank to always display the search results.
        /// </summary>
        [DefaultValue(""), Category("Jallavik"), Description("Checks the QueryString for this value and replaces the search results with a content block when specified. Leave blank to always display the search results."), Bindable(true), TypeConverter(typeof(DynamicContentIDTypeConverter))]
        public string ContentParameter
        {
            get
            {
                return _ContentParameter;
            }
            set
            {
                // GetContentParameter reads this value. The special value "id" makes it look at
                // the ekfrm query key instead of a key with the same name.
                _ContentParameter = value;
            }
        }

        /// <summary>
        /// The ID of the folder you wish to start the search. Root starts at "0".
        /// </summary>
        [DefaultValue("0"), Category("Jallavik"), Description("The ID of the folder you wish to start the search. Root starts at \"0\"."), Editor(typeof(GetFolderIDUITypeEditor), typeof(UITypeEditor)), Bindable(true)]
        public long FolderId
        {
            get
            {
                return _FolderId;
            }
            set
            {
                // A new folder changes both the search scope and the values offered in the form,
                // so the designer view is refreshed straight away.
                if (value != _FolderId)
                {
                    SetDirty();
                    _FolderId = value;
                    DesignTimeFill();
                }
            }
        }


        /// <summary>
        /// ID of the Smart Form whose indexed fields will appear on the search screen.
        /// </summary>
        [DefaultValue(0), Category("Jallavik"), Description("ID of the Smart Form whose indexed fields will appear on the search screen."), Editor(typeof(XMLConfigIDUITypeEditor), typeof(UITypeEditor)), Bindable(true)]
        public long XmlConfigId
        {
            get
            {
                return _XmlConfigId;
            }
            set
            {
                if (value != _XmlConfigId)
                {
                    SetDirty();
                    _XmlConfigId = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// If this property is set to False, the search box will not be visible on PostBack.
        /// </summary>
        [DefaultValue(true), Category("Jallavik"), Description("If this property is set to False, the search box will not be visible on PostBack."), Bindable(true)]
        public bool ShowSearchBoxAlways
        {
            get
            {
                return _ShowSearchBoxAlways;
            }
            set
            {
                if (value != _ShowSearchBoxAlways)
                {
                    SetDirty();
                    _ShowSearchBoxAlways = value;
                }
            }
        }


        /// <summary>
        /// Select True if you wish to search the subfolders of the selected FolderPath.
        /// </summary>
        [DefaultValue(true), Category("Jallavik"), Description("Select True if you wish to search the subfolders of the selected FolderPath."), Bindable(true)]
        public bool Recursive
        {
            get
            {
                return _Recursive;
            }
            set
            {
                if (value != _Recursive)
                {
                    SetDirty();
                    _Recursive = value;
                    // The designer view is refreshed only when SearchParmXML is set, because only
                    // then does design time show actual search results.
                    if (SearchParmXML != string.Empty)
                    {
                        DesignTimeFill();
                    }
                }
            }
        }


        /// <summary>
        /// Select True if you wish to do an OR search between indexed fields.
        /// </summary>
        [DefaultValue(false), Category("Jallavik"), Description("Select True if you wish to do an OR search between indexed fields."), Bindable(true)]
        public bool Weighted
        {
            get
            {
                return _Weighted;
            }
            set
            {
                if (value != _Weighted)
                {
                    SetDirty();
                    _Weighted = value;
                    if (SearchParmXML != string.Empty)
                    {
                        DesignTimeFill();
                    }
                }
            }
        }


        /// <summary>
        /// Optional: The return message if the search returns no hits.
        /// </summary>
        [DefaultValue("res_isrch_nohits"), Category("Jallavik"), Description("Optional: The return message if the search returns no hits."), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string EmptyResultMsg
        {
            get 
            {
				return _NoResultMessage;
            }
            set
            {
                if (value != _NoResultMessage)
                {
                    SetDirty();
                    _NoResultMessage = value;
                    if (SearchParmXML != string.Empty)
                    {
                        DesignTimeFill();
                    }
                }
            }
        }


        /// <summary>
        /// The text of the Search button.
        /// </summary>
        [DefaultValue("res_isrch_btn"), Category("Jallavik"), Description("The text of the Search button."), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string ButtonText
        {
            get
            {
                return _ButtonText;
            }
            set
            {
                if (value != _ButtonText)
                {
                    SetDirty();
                    // An empty value is stored as "Submit". This setter refreshes the designer
                    // only when SearchParmXML is empty, which is the case in which the search form
                    // with its button is what gets rendered.
                    if (value == string.Empty)
                    {
                        value = "Submit";
                    }
                    _ButtonText = value;

                    if (SearchParmXML == string.Empty)
                    {
                        DesignTimeFill();
                    }
                }
            }
        }

        /// <summary>
        /// Specify the order of the results. Choices are: Title, ID, Date Created, Date Modified, AuthorLName, AuthorFName or StartDate
        /// </summary>
        [DefaultValue("Title"), Category("Jallavik"), Description("Specify the order of the results. Choices are: Title, ID, Date Created, Date Modified, AuthorLName, AuthorFName or StartDate")]
        public string OrderBy
        {
            get
            {
                return _OrderBy;
            }
            set
            {
                if (value != _OrderBy)
                {
                    SetDirty();
                    _OrderBy = value;
                    if (SearchParmXML != string.Empty)
                    {
                        DesignTimeFill();
                    }
                }
            }
        }

        /// <summary>
        /// Order search results by an indexed field in the smart form. Set this property to the XPATH of that indexed field.
        /// </summary>
        [DefaultValue(""), Category("Jallavik"), Description("Order search results by an indexed field in the smart form. Set this property to the XPATH of that indexed field.")]
        public string CustomOrderBy
        {
            get
            {
                return _CustomOrderBy;
            }
            set
            {
                if (value != _CustomOrderBy)
                {
                    SetDirty();
                    _CustomOrderBy = value;
                    if (SearchParmXML != string.Empty)
                    {
                        DesignTimeFill();
                    }
                }
            }
        }

        /// <summary>
        /// Specify the order direction of the results.
        /// </summary>
        [Category("Jallavik"), Description("Specify the order direction of the results."), TypeConverter(typeof(SortOrderTypeConverter))]
        public string OrderByDirection
        {
            get
            {
                return _OrderByDirection;
            }
            set
            {
                if (value != _OrderByDirection)
                {
                    SetDirty();
                    _OrderByDirection = value;
                    if (SearchParmXML != string.Empty)
                    {
                        DesignTimeFill();
                    }
                }
            }
        }

        /// <summary>
        /// If this property is set to true and ShowSearchBoxAlways = true, taxonomy categories containing search criteria will displayed. Search can be further refined using these categories.
        /// </summary>
        [DefaultValue(false), Category("Jallavik"), Description("If this property is set to true and ShowSearchBoxAlways = true, taxonomy categories containing search criteria will displayed. Search can be further refined using these categories."), Bindable(true), Browsable(true)]
        public bool ShowCategories
        {
            get
            {
                return _showTaxCategory;
            }
            set
            {
                if (value != _showTaxCategory)
                {
                    SetDirty();
                    _showTaxCategory = value;
                }
            }
        }

        /// <summary>
        /// Category list taken from the wider search in LoadSearch. It is the input for
        /// GetTaxonomyTreeXml.
        /// </summary>
        private string[] TaxCategories
        {
            get
            {
                return _taxCategories;
            }
            set
            {
                _taxCategories = value;
            }
        }

        /// <summary>
        /// Taxonomy operator used in filtering search results by taxonomy category.
        /// </summary>
        [DefaultValue(0), Category("Jallavik"), Description("Taxonomy operator used in filtering search results by taxonomy category."), Bindable(true), Browsable(true), Personalizable, WebBrowsable]
        public Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator TaxonomyOperator
        {
            get
            {
                return this._taxonomyOperator;
            }
            set
            {
                // The operator controls how the selected taxonomy category is combined with the
                // field criteria in the converter call in LoadSearch.
                if (this._taxonomyOperator != value)
                {
                    SetDirty();
                    this._taxonomyOperator = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Predefine a search criteria.
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Predefine a search criteria."), Editor(typeof(SearchParmColUITypeEditor), typeof(UITypeEditor))]
        public string SearchParmXML
        {
            get
            {
                return _SearchParmXML;
            }
            set
            {
                if (value != _SearchParmXML)
                {
                    SetDirty();
                    _SearchParmXML = value;
                    // Setting a predefined search hides the search box and remembers the previous
                    // choice. For example, with ShowSearchBoxAlways true, setting XML stores true
                    // in bShowSearchBox and sets ShowSearchBoxAlways to false; clearing the XML
                    // later sets it back to true. Both branches go through the ShowSearchBoxAlways
                    // setter, so they also mark the control dirty.
                    if (value != string.Empty)
                    {
                        bShowSearchBox = ShowSearchBoxAlways;
                        ShowSearchBoxAlways = false;
                    }
                    else
                    {
                        ShowSearchBoxAlways = bShowSearchBox;
                    }
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Specify labels for first item on selection dropdown.
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify labels for first item on selection dropdown."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_slct")]
        public string LabelSelect
        {
            get
            {
                return _LabelSelect;
            }
            set
            {
                if (_LabelSelect != value)
                {
                    // An empty label is replaced by "No Selection", so the first dropdown entry
                    // never has blank text.
                    if (value == string.Empty)
                    {
                        value = "No Selection";
                    }
                    SetDirty();
                    _LabelSelect = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Optional: The path to the image you wish to use for the Search button.
        /// </summary>
        [DefaultValue(""), Category("Jallavik"), Description("Optional: The path to the image you wish to use for the Search button."), Bindable(true)]
        public string ButtonImgSrc
        {
            get
            {
                return _ButtonImgSrc;
            }
            set
            {
                if (_ButtonImgSrc != value)
                {
                    // The field is assigned before SetDirty, unlike the other setters. The order
                    // makes no difference because SetDirty does not read the field.
                    _ButtonImgSrc = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Specify label for numeric field where search criteria is "Equal".
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify label for numeric field where search criteria is \"Equal\"."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_eqaul")]
        public string LabelEqual
        {
            get
            {
                return _LabelEqual;
            }
            set
            {
                if (value != _LabelEqual)
                {
                    SetDirty();
                    _LabelEqual = value;
                }
            }
        }

        /// <summary>
        /// Specify label for numeric field where search criteria is "Less Than".
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify label for numeric field where search criteria is \"Less Than\"."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_less")]
        public string LabelLessThan
        {
            get
            {
                return _LabelLessThan;
            }
            set
            {
                if (_LabelLessThan != value)
                {
                    SetDirty();
                    _LabelLessThan = value;
                }
            }
        }

        /// <summary>
        /// Specify label for numeric field where search criteria is "Greater Than".
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify label for numeric field where search criteria is \"Greater Than\"."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_grter")]
        public string LabelGreaterThan
        {
            get
            {
                return _LabelGreaterThan;
            }
            set
            {
                if (_LabelGreaterThan != value)
                {
                    SetDirty();
                    _LabelGreaterThan = value;
                }
            }
        }


        /// <summary>
        /// Specify label for numeric field where search criteria is based on range of values.
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify label for numeric field where search criteria is based on range of values."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_btween")]
        public string LabelBetween
        {
            get
            {
                return _LabelBetween;
            }
            set
            {
                if (_LabelBetween != value)
                {
                    SetDirty();
                    _LabelBetween = value;
                }
            }
        }

        /// <summary>
        /// Specify a label for the string field where search criteria "Exact Phrase".
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify a label for the string field where search criteria \"Exact Phrase\"."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_xact")]
        public string LabelExactPhrase
        {
            get
            {
                return _LabelExactPhrase;
            }
            set
            {
                if (_LabelExactPhrase != value)
                {
                    SetDirty();
                    _LabelExactPhrase = value;
                }
            }
        }

        /// <summary>
        /// Specify the label for a string field where search criteria "Contains".
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify the label for a string field where search criteria \"Contains\"."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_conts")]
        public string LabelContains
        {
            get
            {
                return _LabelContains;
            }
            set
            {
                if (_LabelContains != value)
                {
                    SetDirty();
                    _LabelContains = value;
                }
            }
        }

        /// <summary>
        /// Specify a label for the message that appears when values entered are blank/incorrect.
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify a label for the message that appears when values entered are blank/incorrect."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_iputnum")]
        public string Labelinputnumber
        {
            get
            {
                return _Labelinputnumber;
            }
            set
            {
                if (_Labelinputnumber != value)
                {
                    SetDirty();
                    _Labelinputnumber = value;
                }
            }
        }

        /// <summary>
        /// Specify label for message that appears when date entered are blank/incorrect.
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify label for message that appears when date entered are blank/incorrect."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_iputdt")]
        public string Labelinputdate
        {
            get
            {
                return _Labelinputdate;
            }
            set
            {
                if (_Labelinputdate != value)
                {
                    SetDirty();
                    _Labelinputdate = value;
                }
            }
        }

        /// <summary>
        /// Specify label for Date field where search criteria is "On".
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify label for Date field where search criteria is \"On\"."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_on")]
        public string Labelon
        {
            get
            {
                return _Labelon;
            }
            set
            {
                if (_Labelon != value)
                {
                    SetDirty();
                    _Labelon = value;
                }
            }
        }

        /// <summary>
        /// Specify a label for the date field where search criteria is "Before".
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify a label for the date field where search criteria is \"Before\"."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_bfore")]
        public string Labelbefore
        {
            get
            {
                return _Labelbefore;
            }
            set
            {
                if (_Labelbefore != value)
                {
                    SetDirty();
                    _Labelbefore = value;
                }
            }
        }

        /// <summary>
        /// Specify a label for the date field where search criteria is "After".
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify a label for the date field where search criteria is \"After\"."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_after")]
        public string Labelafter
        {
            get
            {
                return _Labelafter;
            }
            set
            {
                if (_Labelafter != value)
                {
                    SetDirty();
                    _Labelafter = value;
                }
            }
        }

        /// <summary>
        /// Specify a label for the date field where search criteria based on a range of dates.
        /// </summary>
        [Bindable(false), Category("Jallavik"), Description("Specify a label for the date field where search criteria based on a range of dates."), TypeConverter(typeof(LocalizablePropTypeConverter)), DefaultValue("res_isrch_dbtween")]
        public string LabeldateBetween
        {
            get
            {
                return _LabeldateBetween;
            }
            set
            {
                if (_LabeldateBetween != value)
                {
                    SetDirty();
                    _LabeldateBetween = value;
                }
            }
        }

        /// <summary>
        /// Hidden from the designer and not marked dirty on change; it is a plain stored value.
        /// </summary>
        [Bindable(false), Browsable(false), Description("")]
        public string FormName
        {
            get
            {
                return _FormName;
            }
            set
            {
                _FormName = value;
            }
        }


        /// <summary>
        /// The total number of results to display. If set to zero, unlimited results will be set.
        /// </summary>
        [DefaultValue(0), Category("Jallavik"), Description("The total number of results to display. If set to zero, unlimited results will be set."), Bindable(true)]
        public int MaxResults
        {
            get
            {
                return _MaxResults;
            }
            set
            {
                // Negative values are ignored without an error, and the previous page size is
                // kept.
                if (value >= 0 && _MaxResults != value)
                {
                    SetDirty();
                    _MaxResults = value;
                }
            }
        }

        /// <summary>
        /// The target attribute of the link.
        /// </summary>
        [DefaultValue(EkWebControl.ItemLinkTargets._self), Category("Jallavik"), Description("The target attribute of the link."), Bindable(true)]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get
            {
                return this._itemLinkTarget;
            }
            set
            {
                // This setter marks the control dirty and refreshes the designer on every
                // assignment, including one with the value it already has.
                SetDirty();
                this._itemLinkTarget = value;
                DesignTimeFill();
            }
        }

        #endregion
        /// <summary>
        /// Returns the dropdown values that the index holds for one field of the configured Smart
        /// Form, limited to FolderId and optionally its subfolders. It returns null when no Smart
        /// Form is configured or the XPath is empty.
        /// </summary>
        public string[] GetXPathValues(string XPath)
        {
            if (XmlConfigId != 0 && XPath != string.Empty)
            {
                return Connection.IndexGetDropDownList(XmlConfigId, XPath, FolderId, Recursive);
            }
            return null;
        }

        /// <summary>
        /// A value made only of whitespace counts as not specified, so such SearchParmXML neither
        /// triggers a design-time search nor gets wrapped as results in BuildOutput.
        /// </summary>
        private bool IsSearchParmSpecified()
        {
            if (_SearchParmXML == string.Empty)
            {
                return false;
            }
            if (_SearchParmXML.Trim() == "")
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Builds the search form markup through the connection, passing localized labels, the
        /// form's client id and whether the category panel is wanted. BuildOutput uses the result
        /// as the control's text when no search has been submitted, or whenever ShowSearchBoxAlways
        /// is set.
        /// </summary>
        private string GetSearchBlock()
        {
            return Connection.IndexSearchBlock(
                 XmlConfigId, FolderId, Recursive, LocalizeString(ButtonText),
                 GetFormClientID(),
                 ShowCategories,

                 LocalizeString(LabelSelect), LocalizeString(LabelEqual), LocalizeString(LabelLessThan),
                 LocalizeString(LabelGreaterThan), LocalizeString(LabelBetween), LocalizeString(LabelExactPhrase),
                 LocalizeString(LabelContains), LocalizeString(Labelinputnumber), LocalizeString(Labelinputdate),
                 LocalizeString(Labelon), LocalizeString(Labelbefore), LocalizeString(Labelafter),
                 LocalizeString(LabeldateBetween), ButtonImgSrc
                 );
        }

        private void BuildSearchParameter()
        {
            // SearchParmXML is stored HTML-encoded (the designer editor supplies it), so it is
            // decoded before parsing. Malformed XML throws here and the exception reaches the
            // callers' catch blocks.
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(HttpUtility.HtmlDecode(SearchParmXML));

            EkAdvanceSearchCol SearchParmColTemp = new EkAdvanceSearchCol();
            XmlDocument xmlFieldList = new XmlDocument();
            // The Smart Form's field list gives the display name that matches each XPath. When it
            // is null, the loop is skipped and SearchParmCol keeps its previous contents.
            xmlFieldList = new CommonApi().GetFieldListXML(XmlConfigId);
            if (xmlFieldList != null)
            {
                // Each child of the document's first node is one criterion and must carry XPath,
                // DataType, Value1, Value2 and SearchType attributes. If any of them is missing,
                // the attribute lookup throws and the catch below drops only that criterion.
                foreach (XmlNode node in doc.FirstChild)
                {
                    try
                    {
                        EkAdvanceSearchParm SearchParm = new EkAdvanceSearchParm();
                        SearchParm.XPath = node.Attributes["XPath"].Value.ToString();
                        SearchParm.DataType = GetSearchParmDataType(node.Attributes["DataType"].Value.ToString());
                        SearchParm.Value1 = node.Attributes["Value1"].Value.ToString();
                        SearchParm.Value2 = node.Attributes["Value2"].Value.ToString();
                        SearchParm.SearchType = GetSearchParmSearchType(node.Attributes["SearchType"].Value.ToString());
                        string friendlyName = "";
                        // Finds the field whose xpath attribute equals the criterion's XPath
                        // exactly. With no match, friendlyName stays empty and the derived name
                        // below is used.
                        XmlNode r = xmlFieldList.SelectSingleNode("/fieldlist/field[@xpath='" + SearchParm.XPath + "']");
                        if (r != null)
                        {
                            friendlyName = r.Attributes["name"].Value;
                        }

                        // Derives a name from the XPath to compare with the field list's name. For
                        // example, "/root/Address/City" becomes "Address/City". If the field list
                        // calls that field "City", the two differ and the name becomes
                        // "Address_City". "/root/Item/@code" becomes "Item/code" and then
                        // "Item_code".
                        string xpath = SearchParm.XPath;
                        xpath = xpath.Replace("/root/", "");
                        // Strip the image values which we don't need.
                        xpath = xpath.Replace("/a/@href", "");
                        xpath = xpath.Replace("/a/text()", "");
                        xpath = xpath.Replace("/img/@alt", "");
                        xpath = xpath.Replace("/img/@src", "");
                        if (xpath.Contains("@"))
                        {
                            xpath = xpath.Replace("@", "");
                        }
                        // The comparison ignores case and outer spaces. When the derived path
                        // equals the field list name, that name is kept as it is.
                        if (xpath.Trim().ToLower() != friendlyName.Trim().ToLower())
                        {
                            friendlyName = xpath.Replace("/", "_");
                        }
                        SearchParm.FriendlyName = friendlyName;
                        SearchParmColTemp.Add(SearchParm);
                    }
                    catch
                    {
                        // Ignore the xpath does not exist in the smart form and return an empty collection
                    }
                }

                // The collection is replaced in a single assignment, so criteria from an earlier
                // request do not mix with the new ones.
                SearchParmCol = SearchParmColTemp;
            }
        }

        private void DoSearch()
        {
            // The inner catch stores the failure in _Error and stops. The outer try keeps any
            // exception raised while doing so from escaping.
            try
            {
                try
                {
                    // LoadSearch reports its own failures through _Error and then returns whatever
                    // items it had built, so a failed search reaches this point as an empty or
                    // partial array.
                    result = this.LoadSearch();
                    if (result == null)
                    {
                        return;
                    }
                    Hashtable htResult = new Hashtable();
                    //The easiest way to make sure that we don't manipulate content using
                    //this method is to only create contentbase POCOs here.  We need to convert
                    //to arrays since there is no partial generic constructor.
                    ContentBase[] baseResults = result;
                    // baseResults refers to the same array as result, because array covariance
                    // does not copy. Changes that NormalizeBaseArray makes to the elements are
                    // therefore visible through result, but if it assigns a new array to the ref
                    // parameter, result still holds the old one.
                    this.NormalizeBaseArray(ref baseResults);

                    // Removes rows from a previous search so the table, and with it Count, the
                    // indexer and data binding, reflects only this search.
                    _Item.Tables[0].Clear();
                    // Keys run from 0 to Length-1 so that GetXML can read items back in order with
                    // htResult[i].
                    for (int i = 0; i < result.Length; i++)
                    {
                        htResult.Add(i, result[i]);
                    }
                    this.GetXML(htResult);
                }
                catch (Exception ex)
                {
                    _Error = ex.ToString();
                    return;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Builds request data from the current criteria, converts it to keyword search criteria,
        /// runs the search and maps each returned DataTable row to an IndexSearchItems. Exceptions
        /// are stored in _Error instead of being thrown, and the items built before the failure are
        /// still returned.
        /// </summary>
        private IndexSearchItems[] LoadSearch()
        {
            IndexSearchRequestData sData = this.ConvertToSearchRequestData();
            SearchConverter converter = new SearchConverter();
            KeywordSearchCriteria criteria = new KeywordSearchCriteria();
            List<IndexSearchItems> searchContentDataList = new List<IndexSearchItems>();

            try
            {
                DateTime start = DateTime.UtcNow;
                DataTable dt = new DataTable();

                ISearchManager searchManager = ObjectFactory.GetSearchManager();
                Jallavik.Cms.WebSearch.SearchData.SearchForType indexResultType = Jallavik.Cms.WebSearch.SearchData.SearchForType.Content;

                Jallavik.Cms.Search.SearchResponseData searchResponse;
                DataTable dataTable = null;
                int records = 0;
                // With ShowCategories, a first search gathers taxonomy categories across up to 200
                // hits, so the tree covers more than one page. Page size is saved, raised and
                // restored. For example, 10 becomes 200 and then 10 again before the real search
                // below.
                if (this.ShowCategories)
                {
                    if (!string.IsNullOrEmpty(_searchCategories))
                    {
                        // A selected category narrows this search. Without one, the converter is
                        // given an empty category string.
                        criteria = converter.Convert(sData, _searchCategories, _taxonomyOperator);
                    }
                    else
                    {
                        criteria = converter.Convert(sData, string.Empty, _taxonomyOperator);
                    }
                    records = criteria.PagingInfo.RecordsPerPage;
                    criteria.PagingInfo.RecordsPerPage = 200;
                    searchResponse = searchManager.Search(criteria);
                    dataTable = converter.ConvertDataTable(searchResponse, indexResultType);
                    this.TaxCategories = Jallavik.Cms.WebSearch.Utils.MakeCategorySearchResponseData(dataTable);
                    // Turns the category list into tree XML with the current selection marked,
                    // then into tree view markup wired to _taxonomySrchHandler. RaiseCallbackEvent
                    // passes the result to the client.
                    this._categoryXml = Jallavik.Cms.WebSearch.Utils.GetTaxonomyTreeXml(this.TaxCategories, this._searchCategories);
                    this._categoryXml = this.MakeTreeViewMarkUp(this._categoryXml, this._taxonomySrchHandler, false);
                    criteria.PagingInfo.RecordsPerPage = records;
                }
                else
                {
                    criteria = converter.Convert(sData, string.Empty, _taxonomyOperator);
                }
                // The main search returns one page of hits, while TotalRecords in its paging info
                // gives the full hit count that GetXML needs for the pager.
                if (criteria != null)
                {
                    searchResponse = searchManager.Search(criteria);
                    dataTable = converter.ConvertDataTable(searchResponse, indexResultType);
                    this._resultCount = searchResponse.PagingInfo.TotalRecords;

                    double totalTime = (DateTime.UtcNow - start).TotalSeconds;
                }

                if (dataTable != null)
                {
                    for (int i = 0; i < dataTable.Rows.Count; i++)
                    {
                        //Don't create a POCO if we aren't supposed to.
                        if (!Convert.IsDBNull(dataTable.Rows[i]["ContentID64"]))
                        {
                            var currentRow = new IndexSearchItems();
                            if (!Convert.IsDBNull(dataTable.Rows[i]["Characterization"]))
                            {
                                // The stored text is HTML-decoded and then stripped of every tag.
                                // For example "&lt;p&gt;Hi&lt;/p&gt;" decodes to "<p>Hi</p>" and
                                // ends up as "Hi".
                                currentRow.Comment = System.Text.RegularExpressions.Regex.Replace(HttpUtility.HtmlDecode((string)dataTable.Rows[i]["Characterization"]), "<[^>]+?>", "");
                            }
                            // The ContentType column must hold a name or number of CMSContentType.
                            // Any other value throws, and the catch below ends the loop, so rows
                            // after it are lost.
                            currentRow.ContentType = (EkEnumeration.CMSContentType)Enum.Parse(typeof(EkEnumeration.CMSContentType), dataTable.Rows[i]["ContentType"].ToString());
                            if (!Convert.IsDBNull(dataTable.Rows[i]["Characterization"]))
                            {
                                currentRow.DateModified = (DateTime)dataTable.Rows[i]["DateModified"];
                            }
                            currentRow.FolderId = Convert.ToInt64(dataTable.Rows[i]["FolderID64"]);
                            currentRow.Id = Convert.ToInt64(dataTable.Rows[i]["ContentID64"]);
                            currentRow.Language = Convert.ToInt32(dataTable.Rows[i]["ContentLanguage"].ToString());
                            if (!Convert.IsDBNull(dataTable.Rows[i]["DocLastAuthor"]))
                            {
                                // The author string is split on spaces, taking the first part as
                                // first name and the second, if present, as last name. "X Y Z"
                                // gives first name "X" and last name "Y", and "Z" is dropped.
                                string[] authorName = dataTable.Rows[i]["DocLastAuthor"].ToString().Split(' ');
                                currentRow.LastEditorFname = authorName[0];
                                if (authorName.Length > 1)
                                {
                                    currentRow.LastEditorLname = authorName[1];
                                }
                            }
                            // A null QuickLink becomes an empty string, so that FormatQuicklink
                            // can call IndexOf on it without a null check.
                            if (Convert.IsDBNull(dataTable.Rows[i]["QuickLink"]))
                            {
                                currentRow.QuickLink = "";
                            }
                            else
                            {
                                currentRow.QuickLink = (string)dataTable.Rows[i]["QuickLink"];
                            }
                            if (!Convert.IsDBNull(dataTable.Rows[i]["Characterization"]))
                            {
                                currentRow.Teaser = System.Text.RegularExpressions.Regex.Replace(HttpUtility.HtmlDecode(dataTable.Rows[i]["Characterization"].ToString()), "<[^>]+?>", "");
                            }
                            if (Convert.IsDBNull(dataTable.Rows[i]["QuickLink"]))
                            {
                                currentRow.TemplateLink = "";
                            }
                            else
                            {
                                currentRow.TemplateLink = dataTable.Rows[i]["QuickLink"].ToString();
                            }
                            currentRow.Title = dataTable.Rows[i]["DocTitle"].ToString();
                            searchContentDataList.Add(currentRow);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                //taken from set progtype in EnableRedirect Class
                if (ex.Message.IndexOf("service is not running") != -1)
                {
                    this._Error = "Error: Index service is not running.  You cannot search on Documents.  Restart the service or perform only on HTML content search";
                }
                else
                {
                    this._Error = ex.ToString();
                }
            }

            // Returns an array in every case, which is empty when the search failed before any row
            // was read.
            return searchContentDataList.ToArray();
        }

        private void GetSearchResults()
        {
            // A predefined search in SearchParmXML always takes priority over criteria sent from
            // the browser.
            if (SearchParmXML != string.Empty)
            {
                BuildSearchParameter();
            }
            else
            {
                // Criteria are read from PostBackData, which holds data only during an AJAX
                // callback, so on any other request this yields an empty collection.
                SearchParmCol = GetSearchRequest(Page.Request);
            }
            DoSearch();
        }

        /// <summary>
        /// Builds the result markup in _DisplayText from the loaded template and fills the _Item
        /// table with one row per hit. It also builds the pager markup in pagestring, using the
        /// total hit count and the current page.
        /// </summary>
        private void GetXML(Hashtable htResult)
        {
            _htResult = htResult;

            try
            {
                IndexSearchItems searchItem;
                string target = "";
                string marker = "";

                _indexsearchTemplate = this.LoadTemplate();
                _DisplayText = new StringBuilder();
                // The template's content decides the markup: a template containing "span" yields a
                // <ul> list, and any other non-empty template yields nested tables. With an empty
                // template, no HTML is built here and GetDisplay falls back to XSLT.
                if (_indexsearchTemplate.Length > 0)
                {
                    if (_indexsearchTemplate.IndexOf("span") != -1)
                    {
                        _DisplayText.Append("<ul id=\"" + this.ID + "\">");
                    }
                    else
                    {
                        _DisplayText.Append("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width=\"100%\"><tr>");
                        _DisplayText.Append("	<td colspan=\"3\" style=\"padding:0px\">").Append(Environment.NewLine);
                        _DisplayText.Append("<table border=\"0\" cellpadding=\"0\" cellspacing=\"0\" width=\"100%\" >").Append(Environment.NewLine);
                        _DisplayText.Append("<tr>").Append(Environment.NewLine);
                    }
                }

                // With no hits at run time, a no-hits message is shown. If EmptyResultMsg still
                // holds the default resource key (compared in lower case), the localized message
                // is looked up; otherwise the property text itself is written. The closing tags
                // end the tables opened above.
                if (htResult.Count == 0 && this.RunTime)
                {
                    if (EmptyResultMsg.Trim().ToLower() == RES_ISRCH_NOHITS)
                    {
                        _DisplayText.Append("<td>").Append(Connection.api.EkMsgRef.GetMessage(RES_ISRCH_NOHITS)).Append("</td></tr></table></td></tr></table>").Append(Environment.NewLine);
                    }
                    else
                    {
                        _DisplayText.Append("<td>").Append(EmptyResultMsg).Append("</td></tr></table></td></tr></table>");
                    }
                }
                else
                {
                    int total = 1;
                    int displayStart;
                    int displayEnd;
                    pagestring = "";                   

                    // Page count is the hit count divided by the page size, rounded up. For
                    // example, 25 hits at 10 per page give 25 % 10 = 5, so total = 2 + 1 = 3.
                    // Without hits or page size, total stays 1 and no pager is built.
                    if (_resultCount > 0 && MaxResults > 0)
                    {
                        if ((_resultCount % MaxResults) == 0)// remainder = 0
                        {
                            total = _resultCount / MaxResults;
                        }
                        else
                        {
                            total = (_resultCount / MaxResults) + 1;
                        }
                    }
                    if (_currentpage == 0)
                    {
                        _currentpage = 1;
                    }

                    int fromfinalpage;
                    // startpage and endpage first hold the range of hit numbers on this page. For
                    // page 3 at 10 per page with 25 hits, startpage = 21 and endpage = min(30, 25)
                    // = 25, giving "Results 21 - 25 of 25". The same two variables are then reused
                    // as the range of page links.
                    int startpage = ((_currentpage - 1) * MaxResults) + 1;
                    int endpage;
                    if (_resultCount > (_currentpage * MaxResults))
                    {
                        endpage = _currentpage * MaxResults;
                    }
                    else
                    {
                        endpage = _resultCount;
                    }
                    // this is to display result count 
                    displayStart = startpage;
                    displayEnd = endpage;
                    if (total <= 1)
                    {
                        pagestring = "";
                    }
                    else
                    {
                        // Fewer than 10 pages are all linked. Otherwise a window of about five
                        // pages on each side of the current one is used and then shifted back
                        // inside 1 to total. For example, with total 20 and current 18 the window
                        // is 13 to 23, which is over by 3, so it becomes 10 to 20. With current 3
                        // it is 1 to 10.
                        if (total < 10)
                        {
                            startpage = 1;
                            endpage = total;
                        }
                        else
                        {
                            if (_currentpage > 5)
                            {
                                startpage = _currentpage - 5;
                                endpage = _currentpage + 5;
                            }
                            else
                                if (_currentpage >= 1)
                                {
                                    startpage = 1;
                                    endpage = startpage + 9;
                                }
                            int fromst;
                            fromst = 0;
                            if (endpage > total)
                            {
                                fromst = endpage - total;
                                endpage = total;
                                startpage = startpage - fromst;
                            }
                            // When shifting the window down pushed its start below 1, the start is
                            // clamped to 1 and the end grows by the same amount, but never past
                            // the last page.
                            if (startpage < 1)
                            {
                                fromst = 1 - startpage;
                                startpage = 1;
                                endpage = endpage + fromst;
                                if (endpage > total) endpage = total;
                            }
                        }

                        // Two pagers exist. The normal one calls __LoadIndexSearchResult with the
                        // page in __ecmcurrentpage, which runs an AJAX callback into
                        // RaiseCallbackEvent. The "none - databind only" mode posts the whole form
                        // with hidden currentPage and searchText fields instead, and
                        // ConvertToSearchRequestData reads them back.
                        if (DisplayXslt.ToLower() != "none - databind only")
                        {
                            if (_currentpage > 1)
                            {
                                pagestring = "<a href=\"#\" onclick=\"__LoadIndexSearchResult(EkIndexSearch.getArguements(),'control=__indexsearchresult&amp;__ecmcurrentpage=" + (_currentpage - 1).ToString() + "');return false;\">" + Connection.api.EkMsgRef.GetMessage("previous") + "</a>&#160;";
                            }
                            // The current page is written as plain text in a span, and every other
                            // page in the window gets a link.
                            for (fromfinalpage = startpage; fromfinalpage <= endpage; fromfinalpage++)
                            {
                                if (fromfinalpage == _currentpage)
                                {
                                    pagestring = pagestring + " <span>" + fromfinalpage.ToString() + "</span>&#160;";
                                }
                                else
                                {
                                    pagestring = pagestring + "<a href=\"#\" onclick=\"__LoadIndexSearchResult(EkIndexSearch.getArguements(),'control=__indexsearchresult&amp;__ecmcurrentpage=" + fromfinalpage.ToString() + "');return false;\">" + fromfinalpage.ToString() + "</a>&#160;";
                                }
                            }
                            if (_currentpage < total)
                            {
                                pagestring = pagestring + "<a href=\"#\" onclick=\"__LoadIndexSearchResult(EkIndexSearch.getArguements(),'control=__indexsearchresult&amp;__ecmcurrentpage=" + (_currentpage + 1).ToString() + "');return false;\">" + Connection.api.EkMsgRef.GetMessage("next") + "</a>&#160;";
                            }
                        }
                        else
                        {
                            if (_currentpage > 1)
                            {
                                // The search text is placed inside a single-quoted JavaScript
                                // string, with backslashes and double quotes percent-encoded.
                                // NextSearchPage calls unescape to reverse that.
                                pagestring = " <a href=\"#\" onclick=\"NextSearchPage('" + (_currentpage - 1).ToString() + "','" + encodeJavascriptString(_searchText) + "')\">Previous&nbsp;</a>";
                            }
                            for (fromfinalpage = startpage; fromfinalpage <= endpage; fromfinalpage++)
                            {
                                if (fromfinalpage == _currentpage)
                                {
                                    pagestring = pagestring + " <span>" + fromfinalpage.ToString() + "</span>&#160;";
                                }
                                else
                                {
                                    pagestring = pagestring + " <a href=\"#\" onclick=\"NextSearchPage('" + fromfinalpage.ToString() + "','" + encodeJavascriptString(_searchText) + "')\">" + fromfinalpage.ToString() + "</a>&#160;";
                                }
                            }
                            if (_currentpage < total)
                            {
                                pagestring = pagestring + " <a href=\"#\" onclick=\"NextSearchPage('" + (_currentpage + 1).ToString() + "','" + encodeJavascriptString(_searchText) + "')\">&nbsp;Next</a>";
                            }

                            string js;
                            js = "";
                            // Defines NextSearchPage, which copies the page and text into the
                            // hidden inputs written after it and submits the page's first form, so
                            // the next request is a full postback.
                            js += "<script type=\"text/javascript\" language=\"javascript\"> \n " +
                                " //<!--  \n " +
                                " function NextSearchPage(pagenum, searchtext) {  \n " +
                                "     var currentPage = document.getElementById('currentPage'); \n " +
                                "     var searchText = document.getElementById('searchText'); \n " +
                                "     if (currentPage != null)  \n " +
                                "         currentPage.value = pagenum; \n " +
                                "     if (searchText != null)  \n " +
                                "         searchText.value = unescape(searchtext); \n " +
                                "     window.document.forms[0].submit(); \n " +
                                "} \n " +
                                "//--> \n " +
                                "</script> \n " +
                                "<input type=\"hidden\" name=\"currentPage\" id=\"currentPage\" />" +
                                "<input type=\"hidden\" name=\"searchText\" id=\"searchText\" />";

                            pagestring = pagestring + js;
                        }
                    }
                    // The summary line is only written with a template, because it closes the
                    // table opened at the start of GetXML.
                    if (_indexsearchTemplate.Length > 0)
                    {
                        _DisplayText.Append("<tr><td style=\"font-weight:bold\" ><span>Results " +
                            displayStart.ToString() + " - " + displayEnd.ToString() +
                            " of " + _resultCount.ToString() + "</span></td></tr></table></td></tr><tr><td><hr></td></tr><br/>").Append(Environment.NewLine);
                    }

                    // Reads the items in key order 0 to Count-1, which is the order the search
                    // manager returned them in.
                    for (int i = 0; i < htResult.Count; i++)
                    {
                        string JustQuickLink = "";
                        string link = "";
                        searchItem = (IndexSearchItems)htResult[i];

                        // Fills link with an href attribute and JustQuickLink with the plain URL.
                        // For content types that IsCmsContent rejects, both stay empty.
                        FormatQuicklink(searchItem, ref link, ref JustQuickLink, ref target);

                        IndexSearchItem.ContentRow newrow = (IndexSearchItem.ContentRow)_Item.Tables[0].NewRow();
                        newrow.Hits = searchItem.Hits;
                        newrow.DateModified = searchItem.DateModified;
                        newrow.EndDate = searchItem.EndDate;
                        newrow.Html = searchItem.Html;
                        newrow.ID = searchItem.Id;
                        newrow.LastEditorFname = searchItem.LastEditorFname;
                        newrow.LastEditorLname = searchItem.LastEditorLname;
                        newrow.Teaser = searchItem.Teaser;
                        newrow.Title = searchItem.Title;
                        newrow.StartDate = searchItem.StartDate;
                        // The item's own QuickLink is replaced by the URL with the search terms
                        // added, so that CreateXml and EkItems show the same link as the table
                        // row.
                        searchItem.QuickLink = JustQuickLink;
                        newrow.QuickLink = JustQuickLink;
                        newrow.Hyperlink = searchItem.HyperLink;
                        newrow.DisplayStartDate = searchItem.DisplayStartDate;
                        newrow.FolderID = searchItem.FolderId;
                        newrow.ContentStatus = searchItem.ContentStatus;
                        newrow.Language = searchItem.Language;
                        newrow.DisplayDateModified = searchItem.DisplayDateModified;
                        newrow.DisplayEndDate = searchItem.DisplayEndDate;
                        newrow.EndDateAction = Convert.ToInt32(searchItem.EndDateAction);
                        newrow.Comment = searchItem.Comment;
                        newrow.Image = "";
                        newrow.ImageThumbnail = "";

                        string hyperLink;
                        // The title is HTML-encoded once and used both as the anchor's tooltip and
                        // as its text.
                        string encodedTitle = HttpUtility.HtmlEncode(searchItem.Title);
                        hyperLink = GetContentImage(searchItem) + " <a title=\"" + encodedTitle + "\" " + link + "\" >" + encodedTitle + "</a>";
                        

                        if (_indexsearchTemplate.Length > 0)
                        {
                            // The list template is called once per field with a name and a value.
                            // With the constructor's template "<span id=\"{0}\" >{1}</span>", each
                            // field becomes a span whose id is the field name, for example <span
                            // id="Title">...</span>.
                            if (_indexsearchTemplate.IndexOf("span") != -1)
                            {
                                _DisplayText.Append("<li>");
                                _DisplayText.Append(string.Format(_indexsearchTemplate, "Marker", marker));
                                _DisplayText.Append(string.Format(_indexsearchTemplate, "Title", encodedTitle));
                                _DisplayText.Append(string.Format(_indexsearchTemplate, "Teaser", searchItem.Teaser));

                                string QuickLink = "";
                                // The displayed QuickLink drops the added terms query. The
                                // character before "terms" (the ? or &) goes too, so
                                // "p.aspx?id=5&terms=x" becomes "p.aspx?id=5". If "terms" is at
                                // position 0 or absent, the link is kept whole.
                                int pos = HttpUtility.HtmlDecode(JustQuickLink).IndexOf("terms");
                                if (pos > 0)
                                {
                                    QuickLink = JustQuickLink.Remove(pos - 1);
                                }
                                else
                                {
                                    QuickLink = JustQuickLink;
                                }

                                _DisplayText.Append(string.Format(_indexsearchTemplate, "QuickLink", QuickLink));
                                _DisplayText.Append(string.Format(_indexsearchTemplate, "HyperLink", hyperLink));
                                _DisplayText.Append(string.Format(_indexsearchTemplate, "DateModified", searchItem.DisplayDateModified));
                                _DisplayText.Append(string.Format(_indexsearchTemplate, "LastEditorFname", searchItem.LastEditorFname));
                                _DisplayText.Append(string.Format(_indexsearchTemplate, "LastEditorLname", searchItem.LastEditorLname));
                                _DisplayText.Append("</li>");

                            }
                            else
                            {
                                // The table template takes the link markup as {0} and the teaser
                                // as {1}.
                                _DisplayText.Append(string.Format(_indexsearchTemplate, hyperLink, searchItem.Teaser));
                            }
                        }

                        // A row is added for every hit whatever the template, so data-bound
                        // consumers get the results even when no HTML is built.
                        _Item.Tables[0].Rows.Add(newrow);
                    }
                    if (_indexsearchTemplate.Length > 0)
                    {
                        if (_indexsearchTemplate.IndexOf("span") != -1)
                        {
                            _DisplayText.Append("</ul>");
                        }
                        else
                        {
                            _DisplayText.Append("</table>");
                        }

                        // Only template output gets the pager here. For XSLT output, GetDisplay
                        // appends pagestring itself.
                        if (pagestring.Length > 0)
                        {
                            _DisplayText.Append("<div>Results Page: <div style=\"font-weight:bold; font-size:10pt; display:inline;\">" + pagestring + "</div></div><br/><br/>");
                        }
                    }
                }

            }
            catch (Exception)
            {
            }
        }

        private string encodeJavascriptString(string str)
        {
            // Percent-encodes backslash and double quote, so that "a\"b" becomes "a%22b", which
            // NextSearchPage decodes with unescape.
            return str.Replace("\\", "%5C").Replace("\"", "%22");
        }

        private bool IsCmsContent(int ContentType)
        {
            // Returns true only for the numeric content type values 1 and 3. FormatQuicklink
            // builds links only for items of these types.
            return (1 == ContentType || 3 == ContentType);
        }

        private void FormatQuicklink(IndexSearchItems item, ref string link, ref string justLink, ref string strTarget)
        {
            // The target attribute text is built only for a LinkTarget other than _self. With
            // _self, the link carries no target at all.
            int type = Convert.ToInt32(item.ContentType);
            strTarget = "";
            if (this.LinkTarget != Jallavik.Cms.Controls.EkWebControl.ItemLinkTargets._self)
            {
                strTarget = " target=\"" + LinkTarget.ToString();
            }

            if (IsCmsContent(type))
            {
                link = item.QuickLink;
                // The search terms are appended as a query parameter, using ? when the link has no
                // query yet and & otherwise. For example "/p.aspx" becomes "/p.aspx?terms=..." and
                // "/p.aspx?id=1" becomes "/p.aspx?id=1&terms=...". Doubled single quotes in the
                // text are reduced to one before URL encoding.
                if (link.IndexOf("?") == -1)
                {
                    link = link + "?terms=" + Jallavik.Cms.Common.EkFunctions.UrlEncode(_searchText.Replace("''", "'"));
                }
                else
                {
                    link = link + "&terms=" + Jallavik.Cms.Common.EkFunctions.UrlEncode(_searchText.Replace("''", "'"));
                }
                justLink = link; //store link without target="_blank", so it could be used internally
                // The URL is attribute-encoded inside href, and the target text follows it only
                // when one was built above.
                if (strTarget == "")
                {
                    link = "href=\"" + HttpUtility.HtmlAttributeEncode(link) + "\"";
                }
                else
                {
                    link = "href=\"" + HttpUtility.HtmlAttributeEncode(link) + "\" " + strTarget;
                }
            }
        }

        /// <summary>
        /// Builds criteria from callback data. tellara_list holds comma-separated field prefixes,
        /// and for each prefix p it reads p_xpath, p_fieldname, p_type and p_valuetype (all
        /// lower-cased) together with the range values. A missing key makes GetValues return null
        /// and the indexing throws, and the catch then returns the criteria gathered before that
        /// field.
        /// </summary>
        private EkAdvanceSearchCol GetSearchRequest(HttpRequest Request)
        {
            EkAdvanceSearchCol SearchParmCol = new EkAdvanceSearchCol();
            EkAdvanceSearchParm SearchParm;
            string XPath = string.Empty;
            string FriendlyName = string.Empty;
            string DataType = string.Empty;
            string SearchType = string.Empty;
            string RangeValue1 = string.Empty;
            string RangeValue2 = string.Empty;

            try
            {
                // For example, tellara_list = "f1,f2" makes the loop read f1_xpath, f1_type and so
                // on, then the same keys for f2. When PostBackData is null, this line throws at
                // once and an empty collection is returned.
                string[] arParm = PostBackData.GetValues("tellara_list")[0].ToString().Split(',');
                int count = arParm.Length;
                foreach (string p in arParm)
                {
                    XPath = PostBackData.GetValues(p + "_xpath")[0].ToString().ToLower();
                    FriendlyName = PostBackData.GetValues(p + "_fieldname")[0].ToString().ToLower();
                    DataType = PostBackData.GetValues(p + "_type")[0].ToString().ToLower();
                    SearchType = PostBackData.GetValues(p + "_valuetype")[0].ToString().ToLower();

                    RangeValue1 = string.Empty;
                    // A value type of "jallavik_none" means the field has no selected condition,
                    // so its first value is left empty. Otherwise every submitted first value is
                    // joined with commas, for example "a" and "b" give "a,b".
                    if (SearchType.ToLower()!="jallavik_none")
                    {
                        for (int i = 0; i < PostBackData.GetValues(p + "_rangevalue1").Length; i++)
                        {
                            if (RangeValue1 != string.Empty)
                            {
                                RangeValue1 = RangeValue1 + "," + PostBackData.GetValues(p + "_rangevalue1")[i].ToString();
                            }
                            else
                            {
                                RangeValue1 = PostBackData.GetValues(p + "_rangevalue1")[i].ToString();
                            }
                        }
                    }

                    // Second values are read and joined for every field whatever its value type,
                    // so p_rangevalue2 must be present in the data.
                    RangeValue2 = string.Empty;
                    for (int i = 0; i < PostBackData.GetValues(p + "_rangevalue2").Length; i++)
                    {
                        if (RangeValue2 != string.Empty)
                        {
                            RangeValue2 = RangeValue2 + "," + PostBackData.GetValues(p + "_rangevalue2")[i].ToString();
                        }
                        else
                        {
                            RangeValue2 = PostBackData.GetValues(p + "_rangevalue2")[i].ToString();
                        }
                    }

                    // GetSearchParmDataType and GetSearchParmSearchType map the submitted names to
                    // the search enums. Unknown names become String and Contains.
                    SearchParm = new EkAdvanceSearchParm();
                    SearchParm.XPath = XPath;
                    SearchParm.DataType = GetSearchParmDataType(DataType);
                    SearchParm.SearchType = GetSearchParmSearchType(SearchType);
                    SearchParm.Value1 = RangeValue1;
                    SearchParm.Value2 = RangeValue2;
                    SearchParm.FriendlyName = FriendlyName;
                    SearchParmCol.Add(SearchParm);
                }
            }
            catch (Exception)
            {
                return SearchParmCol;
            }
            return SearchParmCol;
        }

        /// <summary>
        /// Same extraction as GetSearchRequest, but it reads the posted form of the given request
        /// instead of callback data. Search(HttpRequest) uses it for full, non-AJAX postbacks.
        /// </summary>
        private EkAdvanceSearchCol GetNonAjaxSearchRequest(HttpRequest Request)
        {
            EkAdvanceSearchCol SearchParmCol = new EkAdvanceSearchCol();
            EkAdvanceSearchParm SearchParm;
            string XPath = string.Empty;
            string FriendlyName = string.Empty;
            string DataType = string.Empty;
            string SearchType = string.Empty;
            string RangeValue1 = string.Empty;
            string RangeValue2 = string.Empty;
            try
            {
                // A form without tellara_list makes this line throw, and an empty collection is
                // returned.
                string[] arParm = Request.Form.GetValues("tellara_list")[0].ToString().Split(',');
                int count = arParm.Length;
                foreach (string p in arParm)
                {
                    XPath = Request.Form.GetValues(p + "_xpath")[0].ToString().ToLower();
                    FriendlyName = Request.Form.GetValues(p + "_fieldname")[0].ToString().ToLower();
                    DataType = Request.Form.GetValues(p + "_type")[0].ToString().ToLower();
                    SearchType = Request.Form.GetValues(p + "_valuetype")[0].ToString().ToLower();

                    RangeValue1 = string.Empty;
                    if (SearchType.ToLower() != "jallavik_none")
                    {
                        for (int i = 0; i < Request.Form.GetValues(p + "_rangevalue1").Length; i++)
                        {
                            if (RangeValue1 != string.Empty)
                            {
                                RangeValue1 = RangeValue1 + "," + Request.Form.GetValues(p + "_rangevalue1")[i].ToString();
                            }
                            else
                            {
                                RangeValue1 = Request.Form.GetValues(p + "_rangevalue1")[i].ToString();
                            }
                        }
                    }

                    RangeValue2 = string.Empty;                    
                    for (int i = 0; i < Request.Form.GetValues(p + "_rangevalue2").Length; i++)
                    {
                        if (RangeValue2 != string.Empty)
                        {
                            RangeValue2 = RangeValue2 + "," + Request.Form.GetValues(p + "_rangevalue2")[i].ToString();
                        }
                        else
                        {
                            RangeValue2 = Request.Form.GetValues(p + "_rangevalue2")[i].ToString();
                        }
                    }

                    SearchParm = new EkAdvanceSearchParm();
                    SearchParm.XPath = XPath;
                    SearchParm.DataType = GetSearchParmDataType(DataType);
                    SearchParm.SearchType = GetSearchParmSearchType(SearchType);
                    SearchParm.Value1 = RangeValue1;
                    SearchParm.Value2 = RangeValue2;
                    SearchParm.FriendlyName = FriendlyName;
                    SearchParmCol.Add(SearchParm);
                }
            }
            catch (Exception)
            {
                return SearchParmCol;
            }
            return SearchParmCol;
        }

        /// <summary>
        /// Gathers everything the search needs into one request: scope, language, user, paging, AND
        /// or OR combination, the criteria as IndexSearchFieldData, and ordering. It also sets
        /// _currentpage and, when MaxResults is 0, MaxResults, which GetXML relies on later.
        /// </summary>
        private IndexSearchRequestData ConvertToSearchRequestData()
        {
            CommonApi eapi = new CommonApi();
            IndexSearchRequestData sData = new IndexSearchRequestData();
            sData.EnablePaging = true;
            sData.LanguageID = this.LanguageID;
            sData.FolderID = this.FolderId;
            sData.UserId = eapi.RequestInformationRef.UserId;
            sData.Recursive = Recursive;

            int i = 0;
            if (DisplayXslt.ToLower() != "none - databind only")
            {
                // In AJAX mode the page comes from __ecmcurrentpage in the callback data. A
                // missing value, one that is not a number or one below 1 gives page 1, so any
                // non-callback request starts at page 1.
                if (PostBackData != null && PostBackData["__ecmcurrentpage"] != null && int.TryParse(PostBackData["__ecmcurrentpage"].ToString(), out i) && i > 0)
                {
                    _currentpage = i;
                }
                else
                {
                    _currentpage = 1;
                }
            }
            else
            {
                //since we don't have javascript drive paging
                //we need to get the current page value.
                if (Page.Request.Form["currentPage"] != null)
                {
                    // In databind-only mode the hidden currentPage field gives the page. Text that
                    // is not a number or a value below 1 gives page 1, and when the field is
                    // absent _currentpage keeps its current value.
                    int x;
                    if (int.TryParse(Page.Request.Form["currentPage"].ToString(), out x)
                        && x > 0)
                    {
                        _currentpage = x;
                    }
                    else
                    {
                        _currentpage = 1;
                    }
                }
            }
            sData.CurrentPage = _currentpage;


            // With MaxResults 0 the provider's page size is used and written back through the
            // MaxResults setter. GetXML then computes the page count with the size that was
            // actually used.
            if (MaxResults > 0)
            {
                sData.PageSize = MaxResults;
            }
            else
            {
                //removed maxresults configuration setting, fall back to provider default.
                sData.PageSize = Jallavik.Cms.WebSearch.Manager.Provider.PageSize;
                MaxResults = sData.PageSize;
            }

            if (Weighted)
            {
                // Weighted switches from requiring every field criterion to match (and) to
                // accepting any of them (or).
                sData.IndexSearchOperator = IndexSearchType.or;
            }
            else
            {
                sData.IndexSearchOperator = IndexSearchType.and;
            }
            sData.XmlConfigID = XmlConfigId;
            sData.IndexSearchFieldList = ConvertSrchColToIndexSearch();
            // Any value other than "descending", in any letter case, gives ascending order.
            if (OrderByDirection.ToLower() == "descending")
            {
                sData.OrderDirection = WebSearchOrderByDirection.Descending;
            }
            else
            {
                sData.OrderDirection = WebSearchOrderByDirection.Ascending;
            }

            // CustomOrderBy takes priority over OrderBy. Without it, only title, id, "date
            // created" and "date modified" (case-insensitive, with the space) map to a field, and
            // every other OrderBy value sorts by rank.
            if (CustomOrderBy == "")
            {
                switch (OrderBy.ToLowerInvariant())
                {
                    case "title":
                        sData.OrderBy = WebSearchOrder.Title;
                        break;
                    case "id":
                        sData.OrderBy = WebSearchOrder.Id;
                        break;
                    case "date created":
                        sData.OrderBy = WebSearchOrder.DateCreated;
                        break;
                    case "date modified":
                        sData.OrderBy = WebSearchOrder.DateModified;
                        break;
                    default:
                        sData.OrderBy = WebSearchOrder.Rank;
                        break;
                }
            }
            else
            {
                //Order by Custom in smartform - need to use ektronxmlfield list.
                sData.CustomOrderBy = CustomOrderBy;
            }

            return sData;
        }

        private IndexSearchFieldData[] ConvertSrchColToIndexSearch()
        {
            // Translates each criterion's control-side enums into the search service's enums, one
            // IndexSearchFieldData per criterion in collection order. An empty collection gives an
            // empty array.
            List<IndexSearchFieldData> sdList = new List<IndexSearchFieldData>();
            IndexSearchFieldData fieldData;
            foreach (EkAdvanceSearchParm parms in SearchParmCol)
            {
                fieldData = new IndexSearchFieldData();
                fieldData.XPath = parms.XPath;
                fieldData.FriendlyName = parms.FriendlyName;
                fieldData.Value = parms.Value1;
                fieldData.RangeValue = parms.Value2;

                // Data types map one to one except that the List type (from "selection" or
                // "multiselection") becomes Selection, while any value outside the five listed
                // cases becomes Multiselection.
                switch (parms.DataType)
                {
                    case EkEnumeration.XMLDataType.Boolean:
                        fieldData.DataType = XMLDataType.Boolean;
                        break;
                    case EkEnumeration.XMLDataType.DateTime:
                        fieldData.DataType = XMLDataType.Date;
                        break;
                    case EkEnumeration.XMLDataType.List:
                        fieldData.DataType = XMLDataType.Selection;
                        break;
                    case EkEnumeration.XMLDataType.Number:
                        fieldData.DataType = XMLDataType.Number;
                        break;
                    case EkEnumeration.XMLDataType.String:
                        fieldData.DataType = XMLDataType.String;
                        break;
                    default:
                        fieldData.DataType = XMLDataType.Multiselection;
                        break;
                }

                // Range types map one to one. Exact_Phrase, and any value not listed, falls to the
                // default ExactPhrase.
                switch (parms.SearchType)
                {
                    case EkEnumeration.XMLSearchRangeType.Between:
                        fieldData.SearchType = XMLSearchRangeType.Between;
                        break;
                    case EkEnumeration.XMLSearchRangeType.Contains:
                        fieldData.SearchType = XMLSearchRangeType.Contains;
                        break;
                    case EkEnumeration.XMLSearchRangeType.Equal:
                        fieldData.SearchType = XMLSearchRangeType.EqualTo;
                        break;
                    case EkEnumeration.XMLSearchRangeType.False:
                        fieldData.SearchType = XMLSearchRangeType.False;
                        break;
                    case EkEnumeration.XMLSearchRangeType.True:
                        fieldData.SearchType = XMLSearchRangeType.True;
                        break;
                    case EkEnumeration.XMLSearchRangeType.GREATER_THAN:
                        fieldData.SearchType = XMLSearchRangeType.GreaterThan;
                        break;
                    case EkEnumeration.XMLSearchRangeType.LESS_THAN:
                        fieldData.SearchType = XMLSearchRangeType.LessThan;
                        break;

                    default:
                        fieldData.SearchType = XMLSearchRangeType.ExactPhrase;
                        break;
                }
                sdList.Add(fieldData);
            }

            return sdList.ToArray();
        }

        /// <summary>
        /// Converts user control data types to server data types.
        /// Boolean and date map to their own types, selections to list, numeric types to number and everything else to string.
        /// </summary>
        /// <param name="val"></param>
        /// <returns>XMLDataType</returns>
        public EkEnumeration.XMLDataType GetSearchParmDataType(string val)
        {
            // The name is matched in lower case. For example "Integer" gives Number, and
            // "multiselection" gives List, which ConvertSrchColToIndexSearch then sends as
            // Selection. A null string throws when it is lower-cased.
            switch (val.ToLowerInvariant())
            {
                case "boolean":
                    return EkEnumeration.XMLDataType.Boolean;
                case "date":
                    return EkEnumeration.XMLDataType.DateTime;
                case "selection":
                case "multiselection":
                    return EkEnumeration.XMLDataType.List;
                case "number":
                case "integer":
                case "nonnegativeinteger":
                case "decimal":
                    return EkEnumeration.XMLDataType.Number;
                default:
                    return EkEnumeration.XMLDataType.String;
            }
        }

        /// <summary>
        /// Converts user control data types to server data types.
        /// Between,Contains,Equal,Exact_Phrase,False,GREATER_THAN,LESS_THAN,True
        /// </summary>
        /// <param name="val"></param>
        /// <returns>XMLSearchRangeType</returns>
        public EkEnumeration.XMLSearchRangeType GetSearchParmSearchType(string val)
        {
            // Both spellings with and without an underscore are accepted for greater and less
            // than, and any unknown name, including an empty one, means Contains.
            switch (val.ToLower())
            {
                case "between":
                    return EkEnumeration.XMLSearchRangeType.Between;
                case "contains":
                    return EkEnumeration.XMLSearchRangeType.Contains;
                case "equal":
                    return EkEnumeration.XMLSearchRangeType.Equal;
                case "exact_phrase":
                    return EkEnumeration.XMLSearchRangeType.Exact_Phrase;
                case "false":
                    return EkEnumeration.XMLSearchRangeType.False;
                case "greater_than":
                case "greaterthan":
                    return EkEnumeration.XMLSearchRangeType.GREATER_THAN;
                case "less_than":
                case "lessthan":
                    return EkEnumeration.XMLSearchRangeType.LESS_THAN;
                case "true":
                    return EkEnumeration.XMLSearchRangeType.True;
                default:
                    return EkEnumeration.XMLSearchRangeType.Contains;
            }
        }

        private bool CheckForPostback()
        {
            bool _postback = false;
            try
            {
                // A search counts as submitted on a page postback, or on a request whose posted
                // form has a non-empty tellara_list. If reading the form throws (for example,
                // tellara_list is absent), this returns false.
                if (this.Page.IsPostBack)
                {
                    _postback = true;
                }
                else if (Page.Request.Form.HasKeys() && Page.Request.Form["tellara_list"].ToString().Length != 0)
                {
                    _postback = true;
                }
            }
            catch
            {
                _postback = false;
            }
            return _postback;
        }

        private long GetContentParameter()
        {
            try
            {
                // ContentParameter "id" (any case) reads the ekfrm query value. Otherwise the
                // query value whose key is the ContentParameter text is used. A value that is not
                // a number, or no value, gives 0, which BuildOutput treats as no content to show.
                if ("id" == ContentParameter.ToLowerInvariant()
                    && Page.Request.QueryString["ekfrm"] != null)
                {
                    return System.Convert.ToInt64(Page.Request.QueryString["ekfrm"]);
                }
                if (Page.Request.QueryString[ContentParameter] != null)
                {
                    return System.Convert.ToInt64(Page.Request.QueryString[ContentParameter]);
                }
                return 0;
            }
            catch
            {
                return 0;
            }
        }
        /// <summary>
        /// Picks the result markup. Template HTML built by GetXML is used when there is any.
        /// Otherwise the results are sent through the control's XSLT from XmlDoc, with the pager
        /// added. The empty-results message applies when nothing was produced and the XSLT is
        /// neither empty nor the first standard value.
        /// </summary>
        private string GetDisplay()
        {
            XsltTypeConverter convertXslt = new XsltTypeConverter();
            TypeConverter.StandardValuesCollection dcol = new TypeConverter.StandardValuesCollection(convertXslt.GetStandardValues());

            String displayText = string.Empty;

            if (_DisplayText != null && _DisplayText.ToString().Length > 0 && _indexsearchTemplate.Length > 0)
            {
                displayText = _DisplayText.ToString();
            }
            else
            {
                // Builds the XML only when results exist and the document is still empty. Without
                // results, it loads an empty Collection so the XSLT still has a root element.
                if (_htResult != null && XmlDoc.InnerXml == "")
                {
                    this.CreateXml();
                }
                else if (_htResult == null)
                    _Doc.LoadXml("<Collection></Collection>");
                displayText = this.GetDisplayString();
                //display paging result if available
                if (_resultCount > 0 && pagestring.Length > 0)
                {
                    // The pager is only added when there are hits, so an empty pagestring or zero
                    // hits leave the XSLT output as it is.
                    displayText += pagestring;               
                }
            }
            // dcol[0] is the first entry offered by the XSLT type converter. The message is
            // skipped when that entry or an empty XSLT is selected.
            if (displayText == string.Empty && !((string)dcol[0] == DisplayXslt) && !(DisplayXslt == string.Empty))
            {
                displayText = LocalizeString(EmptyResultMsg);
            }
            return displayText;
        }

        private void ReadAll()
        {
            try
            {
                // At run time a predefined SearchParmXML counts as a postback, so its results are
                // fetched on the very first request. Otherwise CheckForPostback decides, and any
                // failure is treated as no postback.
                if (!DesignTime)
                {
                    IsPostBack = false;
                    try
                    {
                        if (SearchParmXML != string.Empty)
                        {
                            IsPostBack = true;
                        }
                        else
                        {
                            IsPostBack = this.CheckForPostback();
                        }
                    }
                    catch
                    {
                        IsPostBack = false;
                    }
                    if (IsPostBack)
                    {
                        GetSearchResults();
                    }
                }
                else
                {
                    // In the designer a search runs only for a predefined search with real
                    // content, which lets the design surface show its results.
                    if (IsSearchParmSpecified())
                    {
                        GetSearchResults();
                    }
                }
            }
            catch (Exception x)
            {
                _Error = x.Message.ToString();
            }
        }
        #region ICallbackEventHandler Members

        public string GetCallbackResult()
        {
            return _callbackresult;
        }

        /// <summary>
        /// Handles an AJAX paging or category request. The argument string is parsed as a query
        /// string into PostBackData, the search runs again, and the new result HTML, plus a script
        /// that reloads the category tree when categories and the search box are both shown,
        /// becomes the callback result.
        /// </summary>
        public void RaiseCallbackEvent(string eventArgs)
        {
            _callbackresult = "";
            PostBackData = new System.Collections.Specialized.NameValueCollection();
            PostBackData = HttpUtility.ParseQueryString(eventArgs);
            // Convert.ToInt32 turns a missing page value into 0. ConvertToSearchRequestData sets
            // the final page from the same key anyway.
            _currentpage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
            if (this.ShowCategories && PostBackData["ecmSelTaxCategory"] != null && PostBackData["ecmSelTaxCategory"].Length > 0)
            {
                // A category is only applied when categories are enabled and one was sent.
                // Otherwise any earlier selection is cleared.
                _searchCategories = PostBackData["ecmSelTaxCategory"];
            }
            else
            {
                _searchCategories = "";
            }
            GetSearchResults();
            // Only template HTML is returned here. With an empty template, _DisplayText stays
            // empty and the callback result carries only the category script, if any.
            if (_DisplayText != null && _DisplayText.ToString().Length > 0)
            {
                _callbackresult = _DisplayText.ToString();
            }
            if (ShowCategories && ShowSearchBoxAlways)
            {
                // The category markup is placed inside a single-quoted script string passed to
                // EkTaxonomySearch.loadTaxonomy.
                _callbackresult = _callbackresult + "<script type=\"text/javascript\" defer=\"true\">EkTaxonomySearch.loadTaxonomy('" + _categoryXml.ToString() + "'); </script>";
            }
        }

        #endregion

        protected override void Render(HtmlTextWriter writer)
        {
            // Writes a client function that the pager links call. It puts the context
            // (control=__indexsearchresult&__ecmcurrentpage=n) in front of the form arguments, and
            // the callback reference makes ASP.NET post them to RaiseCallbackEvent, with
            // displayResult receiving the answer and displayError any error.
            string url = this.Page.ClientScript.GetCallbackEventReference(this, "args", "EkIndexSearchResult.displayResult", "context", "EkIndexSearchResult.displayError", false);
            writer.Write("<script type=\"text/javascript\"><!--//--><![CDATA[//><!--" + Environment.NewLine
                        + "function __LoadIndexSearchResult(args,context){args=context+\"&\"+args;" + url + "}" + Environment.NewLine
                        + "//--><!]]></script>");

            base.Render(writer);
        }

        protected override void OnInit(System.EventArgs e)
        {
            // Scripts are registered at run time but not during a callback, because a callback
            // response is not a page that can load them.
            if (this.RunTime && !this.Page.IsCallback)
            {
                this.Page.ClientScript.RegisterClientScriptInclude("IndexAjaxScript", Connection.api.AppPath + "java/indexsearch.js");
                JS.RegisterJS(this, JS.ManagedScript.JallavikClientScriptInclude);
                base.RegisterJQueryScript();
            }
            // The category tree needs its image path, extra scripts and stylesheets only when
            // ShowCategories is true.
            if (this.RunTime && this.ShowCategories)
            {
                this.Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "SetImagePath", "EkTaxonomySearch.imagepath = \"" + Connection.api.AppPath + "images/application\";", true);
                JS.RegisterJS(this, JS.ManagedScript.JallavikQuirksmodeScript);
                this.RegisterStylesheet(Connection.api.ApplicationPath + "csslib/TaxonomySearch.css", "TaxonomySearchCss");
                this.RegisterStylesheet(Css.ManagedStyleSheet.jallavikTreeviewCss);
            }
            base.OnInit(e);
        }

        protected override void CreateXml()
        {
            try
            {
                // Builds the document only once per result set: it does nothing while _Doc already
                // has content, and loads an empty Collection when there are no results yet.
                if (_htResult != null && _Doc.InnerXml == "")
                {
                    StringBuilder sb = new StringBuilder();


                    sb.Append("<Collection>");

                    sb.Append("<Hits count=\"1\">");
                    sb.Append("<HitsMarker></HitsMarker>");
                    IndexSearchItems searchItem;

                    foreach (int key in _htResult.Keys)
                    {
                        searchItem = (IndexSearchItems)_htResult[key];

                        sb.Append("<Content>");
                        sb.Append("<Hits></Hits>");
                        sb.Append("<ID>" + searchItem.Id + "</ID>");
                        sb.Append("<Title>" + this.NormalizeXml(searchItem.Title) + "</Title>");
                        sb.Append("<QuickLink>" + this.NormalizeXml(searchItem.QuickLink) + "</QuickLink>");
                        sb.Append("<Teaser>" + this.NormalizeXml(searchItem.Teaser) + "</Teaser>");
                        // With EncodeContentHtml the content HTML is escaped as text by
                        // NormalizeXml. Otherwise it is inserted raw, so it must be well-formed
                        // XML or LoadXml below throws and the catch leaves _Doc as it was.
                        if (EncodeContentHtml)
                        {
                            sb.Append("<Html>" + this.NormalizeXml(searchItem.Html) + "</Html>");
                        }
                        else
                        {
                            sb.Append("<Html>" + searchItem.Html + "</Html>");
                        }
                        // Dates are stored in UTC and converted to the current user's time zone
                        // before being written.
                        sb.Append("<StartDate>" + EkFunctions.ConvertDateTimeUtcToClient(searchItem.StartDate, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</StartDate>");
                        sb.Append("<DateModified>" + EkFunctions.ConvertDateTimeUtcToClient(searchItem.DateModified, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateModified>");
                        sb.Append("<EndDate>" + EkFunctions.ConvertDateTimeUtcToClient(searchItem.EndDate, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</EndDate>");
                        sb.Append("<LastEditorFname>" + this.NormalizeXml(searchItem.LastEditorFname) + "</LastEditorFname>");
                        sb.Append("<LastEditorLname>" + this.NormalizeXml(searchItem.LastEditorLname) + "</LastEditorLname>");
                        sb.Append("<Hyperlink>" + this.NormalizeXml(searchItem.HyperLink) + "</Hyperlink>");

                        sb.Append("<DisplayStartDate>" + searchItem.DisplayStartDate + "</DisplayStartDate>");
                        sb.Append("<FolderID>" + searchItem.FolderId.ToString() + "</FolderID>");
                        sb.Append("<ContentStatus>" + searchItem.ContentStatus.ToString() + "</ContentStatus>");
                        sb.Append("<Language>" + searchItem.Language.ToString() + "</Language>");
                        sb.Append("<DisplayDateModified>" + searchItem.DisplayDateModified + "</DisplayDateModified>");
                        sb.Append("<DisplayEndDate>" + searchItem.DisplayEndDate + "</DisplayEndDate>");
                        sb.Append("<EndDateAction>" + searchItem.EndDateAction.ToString() + "</EndDateAction>");
                        sb.Append("<Comment>" + this.NormalizeXml(searchItem.Comment) + "</Comment>");
                        sb.Append("<Image>" + searchItem.Image + "</Image>");
                        sb.Append("<ImageThumbnail>" + searchItem.ImageThumbnail + "</ImageThumbnail>");
                        sb.Append("</Content>");

                    }
                    sb.Append("</Hits>");
                    sb.Append("</Collection>");
                    // Any markup that does not parse makes LoadXml throw, and the empty catch
                    // below keeps the failure from reaching the caller.
                    _Doc.LoadXml(sb.ToString());
                }
                else if (_htResult == null)
                    _Doc.LoadXml("<Collection></Collection>");
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The XML document built from the search results.
        /// </summary>
        public override XmlDocument XmlDoc
        {
            get
            {
                // Reading XmlDoc first builds the document from the current results when it is
                // still empty, so callers always see data from the last search.
                CreateXml();
                return _Doc;
            }
            set
            {
                SetDirty();
                _Doc = value;
            }
        }

        public override string Wrap(string Html)
        {
            // Returns the HTML unchanged, so WrapMe choosing between Wrap(Text) and Text gives the
            // same output here.
            return Html;
        }

        /// <summary>
        /// Sets Text for this request. It shows the search form and, for a predefined search, its
        /// results on a first visit, or replaces them with a content block when the content query
        /// parameter names one. On a postback it shows the form again (if ShowSearchBoxAlways)
        /// followed by the results.
        /// </summary>
        protected override void BuildOutput()
        {
            this.IsPostBack = false;
            if (!DesignTime)
            {
                try
                {
                    // A predefined search leaves IsPostBack false here, so it follows the
                    // first-visit path and shows its results through the SearchParmXML branch
                    // below.
                    if (SearchParmXML == string.Empty)
                    {
                        IsPostBack = this.CheckForPostback();
                    }
                }
                catch { }
            }
            // Text that already holds content is kept. Search and Search(HttpRequest) fill it
            // before rendering, and Fill then leaves it alone.
            if (Text.Trim() == string.Empty)
            {
                Text = string.Empty;
                if (IsPostBack == false || this.ShowSearchBoxAlways == true)
                {
                    try
                    {
                        string searchText = string.Empty;
                        if (IsPostBack == false)
                        {
                            if (IsSearchParmSpecified())
                            {
                                // A predefined search shows its results directly, wrapped in the
                                // same div as the AJAX results, so client script that updates
                                // __indexsearchresult finds it.
                                searchText = GetDisplay();
                                //Updating to reflect divs structure of previous results
                                searchText = SEARCH_RESULT_DIV_OPEN_TAG + searchText + SEARCH_RESULT_DIV_CLOSE_TAG;
                            }
                            else if (ShowSearchBoxAlways)
                            {
                                searchText = GetSearchBlock();
                            }

                            // A content id in the query string replaces the search output
                            // completely. Forms are rendered with a form block, and any other
                            // content with a content block.
                            long contentId = GetContentParameter();
                            if (contentId != 0)
                            {
                                WrapMe = false;
                                ContentBlock contentBlock = new ContentBlock();
                                contentBlock.DefaultContentID = contentId;
                                contentBlock.Page = this.Page;
                                contentBlock.Fill();
                                if (contentBlock.EkItem.ContentType == Jallavik.Cms.Common.EkEnumeration.CMSContentType.Forms)
                                {
                                    FormBlock form = new FormBlock();
                                    form.DefaultFormID = contentId;
                                    form.Fill();
                                    searchText = form.ToString();
                                }
                                else
                                {
                                    searchText = contentBlock.ToString();
                                }
                            }

                        }
                        else if (ShowSearchBoxAlways)
                        {
                            searchText = GetSearchBlock();
                        }
                        // If nothing was produced, a design-time marker naming the Smart Form is
                        // shown instead of empty output.
                        if (searchText.Trim() != string.Empty)
                        {
                            Text = searchText.Trim();
                        }
                        else
                        {
                            Text = DesignTimeParse("IndexSearchBlock[XmlConfig=" + this.XmlConfigId + "]");
                        }

                    }
                    catch (WsDneException)
                    {
                        Text = DesignTimeParse("IndexSearchBlock[XmlConfig=" + this.XmlConfigId + "]");
                    }
                    catch (NullReferenceException)
                    {
                        Text = DesignTimeParse("IndexSearchBlock[XmlConfig=" + this.XmlConfigId + "]");
                    }
                    catch (Exception e)
                    {
                        Text = DesignTimeParse("IndexSearchBlock[XmlConfig=" + this.XmlConfigId + "] - Error");
                        this._Error = e.ToString();
                    }
                }
                // On a postback the results are appended after whatever search form markup was
                // produced above.
                if (IsPostBack == true)
                {
                    Text = Text + GetDisplay();
                }
            }
        }

        public override void Fill()
        {
            // The search and build run only when something has marked the control dirty and
            // CallBackCheck allows it. SetClean afterwards means repeated Fill calls in the same
            // request do not search again.
            _FillCount++;
            if (Dirty && this.CallBackCheck())
            {
                ReadAll();
                BuildOutput();
            }
            SetClean();
        }

        protected override void RenderContents(HtmlTextWriter output)
        {
            try
            {
                // Rendering outside a server form throws here, and the catch below records the
                // error. Outside the designer the control then writes nothing.
                this.Page.VerifyRenderingInServerForm(this);
                bool bClearAtEnd = false;
                // If Text was empty before Fill, it is cleared after writing, so the next render
                // builds it again instead of reusing this request's output.
                if (Text.Trim() == string.Empty)
                {
                    bClearAtEnd = true;
                }

                this.Fill();
                if (!Hide)
                {
                    if (WrapMe)
                    {
                        output.Write(Wrap(Text));
                    }
                    else
                    {
                        output.Write(Text);
                    }
                }
                else
                {
                    // A hidden control writes only the design-time marker for its Smart Form.
                    output.Write(DesignTimeParse("IndexSearchBlock[XmlConfigId=" + this.XmlConfigId + "]"));
                }

                if (bClearAtEnd)
                {
                    ClearText();
                }
                base.RenderContents(output);
            }
            catch (Exception e)
            {
                if (DesignTime)
                {
                    output.Write(ErrorNotice);
                }
                _Error = e.ToString();
            }
        }

        /// <summary>
        /// Gets the returned local search qualifier names and then searches.
        /// </summary>
        public void Search(HttpRequest Request)
        {
            // SetClean runs first so the Fill inside RenderContents does not run ReadAll and
            // BuildOutput again and overwrite the Text set here.
            SetClean();
            SearchParmCol = GetNonAjaxSearchRequest(Request);
            DoSearch();
            Text = SEARCH_RESULT_DIV_OPEN_TAG + GetDisplay() + SEARCH_RESULT_DIV_CLOSE_TAG;
        }

        /// <summary>
        /// Call the search method directly without any post back.
        /// </summary>
        public void Search()
        {
            // Runs a search from criteria already in SearchParmCol, for example ones added through
            // AddParm. SetClean keeps the later Fill from replacing the result.
            if (SearchParmCol != null)
            {
                this.SetClean();
                DoSearch();
                Text = GetDisplay();
                Text = SEARCH_RESULT_DIV_OPEN_TAG + Text + SEARCH_RESULT_DIV_CLOSE_TAG;
            }
            else
            {
                Text = "";
            }
        }

        public bool AddParm()
        {
            // Copies the public Parm field into a new criterion and looks up its display name for
            // the configured Smart Form. Any failure, including that lookup, returns false without
            // adding anything.
            try
            {
                EkAdvanceSearchParm SearchParm = new EkAdvanceSearchParm();
                SearchParm.XPath = this.Parm.XPath;
                SearchParm.DataType = this.Parm.DataType;
                SearchParm.SearchType = this.Parm.SearchType;
                SearchParm.Value1 = this.Parm.Value1;
                SearchParm.Value2 = this.Parm.Value2;
                CommonApi api = new CommonApi();
                SearchParm.FriendlyName = api.GetFieldNameForXPath(this.XmlConfigId, SearchParm.XPath);
                SearchParmCol.Add(SearchParm);
                return true;
            }
            catch
            {
                return false;
            }
        }

        public bool AddParm(SearchPram Parm)
        {
            // Copies the given criterion without looking up a display name, so FriendlyName is
            // left at whatever EkAdvanceSearchParm starts with.
            try
            {
                EkAdvanceSearchParm SearchParm = new EkAdvanceSearchParm();
                SearchParm.XPath = Parm.XPath;
                SearchParm.DataType = Parm.DataType;
                SearchParm.SearchType = Parm.SearchType;
                SearchParm.Value1 = Parm.Value1;
                SearchParm.Value2 = Parm.Value2;
                SearchParmCol.Add(SearchParm);
                return true;
            }
            catch
            {
                return false;
            }
        }

        #region Server.XSLT.Collection Implementation

        // ICollection
        [Browsable(false)]
        public bool IsSynchronized
        {
            // The collection members all pass through to the rows of _Item's first table, which
            // GetXML fills.
            get { return _Item.Tables[0].Rows.IsSynchronized; }
        }
        [Category("Data"), Description("Indicates the number of elements in your Collection.")]
        public int Count
        {
            get { return _Item.Tables[0].Rows.Count; }
        }
        public void CopyTo(Array array, int index)
        {
            _Item.Tables[0].Rows.CopyTo(array, index);
        }
        [Browsable(false)]
        public object SyncRoot
        {
            get { return _Item.Tables[0].Rows.SyncRoot; }
        }

        // IEnumerable
        public System.Collections.IEnumerator GetEnumerator()
        {
            return _Item.Tables[0].Rows.GetEnumerator();
        }

        // IEnumerator
        public void Reset()
        {
            // Sets the cursor back to the first row.
            index = 0;
        }
        [Browsable(false)]
        public object Current
        {
            get
            {
                // With no rows, Current is an empty string instead of a row. Otherwise it is the
                // row at the cursor, and reading past the last row throws from the row collection.
                if (Count > 0)
                {
                    return _Item.Tables[0].Rows[index];
                }
                else
                {
                    return string.Empty;
                }
            }
        }
        public bool MoveNext()
        {
            // The cursor is incremented first and then checked against the row count. With three
            // rows, index 1 becomes 2 and returns true, and index 2 becomes 3 and returns false.
            index++;
            return index < _Item.Tables[0].Rows.Count;
        }
        #endregion

        #region IDataSource Implementation
        DataSourceView IDataSource.GetView(string viewName)
        {
            // One view over _Item is created on first request and reused for every view name.
            if (_dsv == null)
            {
                _dsv = new EkDataSourceView(this, this.ID, _Item);
            }

            return _dsv;
        }

        System.Collections.ICollection IDataSource.GetViewNames()
        {
            // Reports a single view named "CollectionResult".
            System.Collections.ArrayList names = new System.Collections.ArrayList(1);
            names.Add("CollectionResult");
            return names;
        }

        event EventHandler IDataSource.DataSourceChanged
        {
            add
            {
                // Handlers are kept in the control's Events list under the shared static key, so
                // adding and removing go through the same list.
                Events.AddHandler(_OnDataSourceChanged, value);
            }

            remove
            {
                Events.RemoveHandler(_OnDataSourceChanged, value);
            }
        }

        #endregion

        /// <summary>
        /// You may set or iterate over the child Table elements of this Collection.
        /// </summary>
        /// <param name="i">
        /// The 0 based index of the child table element to return the object to.
        /// </param>
        /// <returns>
        /// The Table child. Child tables are IndexSearchItem.ContentRow classes.
        /// </returns>
        public IndexSearchItem.ContentRow this[int i]
        {
            get
            {
                // Casts the row at the given zero-based position. An index outside the current
                // results throws from the row collection.
                return (IndexSearchItem.ContentRow)_Item.Tables[0].Rows[i];
            }
        }

        public IndexSearchItems[] EkItems
        {
            get
            {
                // Returns the raw items of the last search. The array holds every item the search
                // returned, and is null before any search has run.
                return result;
            }
        }

        #region IListSource Members

        public bool ContainsListCollection
        {
            // Both IListSource members pass through to the result table, so data binding sees the
            // same rows as the indexer.
            get { return ((IListSource)_Item.Tables[0]).ContainsListCollection; }
        }

        public System.Collections.IList GetList()
        {
            return ((IListSource)_Item.Tables[0]).GetList();
        }

        #endregion
    }
}
