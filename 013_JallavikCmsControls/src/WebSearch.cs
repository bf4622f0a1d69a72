using System;
using System.Collections;
using System.Web;
using System.Text;
using System.Web.UI;
using System.Data;
using System.Configuration;
using System.IO;
using System.Xml;
using System.Globalization;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Diagnostics;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Text.RegularExpressions;
using Jallavik.Cms;
using Jallavik.Cms.API;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.WebSearch;
using SearchData = Jallavik.Cms.WebSearch.SearchData;
using Jallavik.Cms.WebSearch.SearchData;
using Jallavik.Cms.Search.Compatibility;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Server control that renders the search UI and results on a web page. It
    /// supports search for content and assets and result rendering as either multiple content-teaser items or lines 
    /// of links to the items. Supports basic and advanced search.
    /// </summary>        
    [DefaultProperty("FolderID")]
    [ToolboxData("<{0}:WebSearch runat=server></{0}:WebSearch>")]
    [Obsolete()]
    public class WebSearch : EkXsltBase, System.Web.UI.ICallbackEventHandler
    {
        #region Enums
        /// <summary>
        /// Basic search types available in configuration settings file
        /// </summary>
        public enum BasicSearchTypes : int
        {
            /// <summary>
            /// RaiseCallbackEvent maps the posted SearchDocumentType onto these values and falls
            /// back to Site for anything unmatched. Of all the members, only PageBuilder changes a
            /// request: DoSearch then sets the request's SearchObjectType to PageBuilder.
            /// </summary>
            Site = 0,
            HTML = 1,
            Documents = 2,
            Images = 3,
            Multimedia = 4,
            Tags = 5,
            PageBuilder = 6,
        }

        /// <summary>
        /// Chooses how AddScriptElementToHead builds its script element. Link puts the argument in
        /// the src attribute. Embed places the argument as the element's inner text, wrapped in
        /// commented-out CDATA markers.
        /// </summary>
        public enum JsTypes : int
        {
            /// <summary>javascript source link</summary>
            Link = 0,

            /// <summary>javascript string</summary>
            Embed = 1,
        }
        #endregion

        #region members
        /// <summary>
        /// Starts false here, but the constructor sets it to true, matching the property's declared
        /// default. Both DoSearch overloads copy it into the request's IncludeSuggestedResults flag
        /// and create or null m_suggestedResultTable to match.
        /// </summary>
        private bool m_ShowSuggestedResults;
        /// <summary>
        /// Copied into each request's SearchSynonyms flag by both DoSearch overloads; true unless
        /// changed.
        /// </summary>
        private bool m_SearchSynonyms = true;  
        /// <summary>
        /// Set only by LoadTemplate: true for the teaser template, false for the navigation
        /// template or no template. When true, GetHeaderToDisplay creates the teaser item builders,
        /// MakeTemplateBasedDisplayText writes rows into them rather than into the display text,
        /// and AddTemplateFooter emits them as tables.
        /// </summary>
        private bool _bTeaser;
        /// <summary>
        /// Chooses each row's summary in GetSearchDisplayText. When true it uses the EDescription
        /// column, with the title used for forms and a leading 'summary' word removed. When false
        /// it uses the Characterization column.
        /// </summary>
        private bool _showCustomSummary;
        /// <summary>
        /// Backs ShowCategories. The provider's category lookup and the taxonomy tree script happen
        /// only when this and ShowSearchBoxAlways are both true. This flag alone still adds the
        /// hidden category fieldset, the tree-view stylesheet and the tree-view script.
        /// </summary>
        private bool _showTaxCategory;
        /// <summary>
        /// Set to true by GetSearchDisplayText when the result table has rows. BuildOutput appends
        /// the formatted results only when it is true, and otherwise appends the error text, if
        /// any.
        /// </summary>
        private bool _hasResults;
        /// <summary>
        /// When true, FormatQuicklick builds administrative links through GetLink instead of using
        /// each row's QuickLink. DoSearch also passes it to the provider as IsInWorkarea.
        /// </summary>
        private bool _isInWorkArea;
        /// <summary>
        /// Set when DisplayXslt names an XSLT other than the 'None - Databind Only' sentinel and
        /// neither a markup file nor a built-in template is in use. MakeSearchResponseData fills
        /// _searchResponseList only while this is true, so CreateXml has Content entries only in
        /// this mode.
        /// </summary>
        private bool _customXslt;
        /// <summary>
        /// When false, SearchDisplayUI leaves out the Advanced tab. The advanced form is still
        /// written, inside its hidden container.
        /// </summary>
        private bool _enableAdvancedLink = true;
        /// <summary>
        /// Read at the moment ButtonImgSrc is assigned, to choose between the site path and the
        /// application path as the prefix.
        /// </summary>
        private bool _IsButtonImgPathSiteRoot;
        /// <summary>
        /// Content language saved by SetContentLanguage before it applies LanguageID. Zero means
        /// nothing was saved, and ResetContentLanguage then leaves the API language as it is.
        /// </summary>
        private int m_LangIDBak;
        /// <summary>
        /// Width of the basic search box in characters. Zero or less makes GetSearchBox fall back
        /// to 30.
        /// </summary>
        private int _textBoxSize;
        /// <summary>
        /// Created by GetHeaderToDisplay in teaser mode. AddTemplateFooter writes its text inside
        /// its own table when it holds any.
        /// </summary>
        private StringBuilder _imgTeaserItems;
        /// <summary>
        /// Created by GetHeaderToDisplay in teaser mode and filled by MakeTemplateBasedDisplayText
        /// with one _libnonimgitemsTemplate row per result. AddTemplateFooter copies it into the
        /// output table.
        /// </summary>
        private StringBuilder _nonimgTeaserItems;
        /// <summary>
        /// Recomputed with CheckForPostback at the start of every BuildOutput. It decides whether
        /// the search UI is rebuilt and whether results are appended to Text.
        /// </summary>
        public bool _isPostBack;
        #endregion

        #region Attributes
        /// <summary>
        /// Site-relative stylesheet path. When empty, AddCssLink registers the managed Search
        /// stylesheet instead.
        /// </summary>
        private string m_Stylesheet = string.Empty;
        /// <summary>
        /// Resource key used as the default button text. It is passed through LocalizeString when
        /// the button is rendered, and GetHiddenInputFields puts it back whenever ButtonText has
        /// been set to an empty string.
        /// </summary>
        private const string RES_SEARCH_BTN = "res_srch_btn";
        /// <summary>
        /// Drives much of the UI. It decides whether the keyword box and button are visible,
        /// whether the keyword field is written as a hidden input instead, whether categories are
        /// fetched, and whether BuildOutput renders the UI on a postback.
        /// </summary>
        private bool _showSearchBoxAlways = true;
        /// <summary>
        /// DoSearch(int, ...) copies this into the request. DoSearch(SearchRequestData) only uses
        /// it to make a recursive request non-recursive when this is false.
        /// </summary>
        private bool _recursive = true;
        private bool _showSelectType = true;
        /// <summary>
        /// Applied through Optional_StripHtmlTags to teaser and summary text before that text is
        /// truncated or written into the XML.
        /// </summary>
        private bool _bRemoveTeaserHtml = true;
        /// <summary>
        /// Template text returned by LoadTemplate at the start of each GetSearchDisplayText call;
        /// empty means no built-in template. Its content selects the layout. A template containing
        /// 'div' produces list items, the teaser template fills the teaser builders, and any other
        /// template is formatted with the link, summary and icon.
        /// </summary>
        private string _searchTemplate = "";
        /// <summary>
        /// First and last 1-based row numbers of the current page. With 25 results, page size 10
        /// and page 3, the paging code sets 21 and 25. They feed the header text, the markup outer
        /// template and the XML.
        /// </summary>
        private int _startCount;
        private int _endCount;
        /// <summary>
        /// Total match count from the provider's paging info. DoSearch first loads a cached count
        /// for the same search text and then overwrites it with the fresh total. It is 0 after a
        /// failed search.
        /// </summary>
        private int _resultCount;
        private string _searchText;
        /// <summary>
        /// String form of the searched type, compared with WebSearchFor.images.ToString() to pick
        /// the image layouts. RaiseCallbackEvent stores the raw posted ecmSearchForTypes value
        /// here, and LoadSearch stores the lowercased SearchFor name.
        /// </summary>
        private string _searchFor;
        /// <summary>
        /// When true, GetBasicSearch leaves out the discussion forum option.
        /// </summary>
        private bool _disableForumSearch;
        /// <summary>
        /// Seconds from just before the request is built to just after the response is converted,
        /// measured with DateTime.UtcNow.
        /// </summary>
        private double _timeTaken;
        /// <summary>
        /// 1-based page being shown. RaiseCallbackEvent reads it from __ecmcurrentpage, where a
        /// missing value converts to 0, and every paging step then turns 0 into 1. MakePaging
        /// resets it to 1.
        /// </summary>
        private int _currentPage = 1;
        /// <summary>
        /// Output of the last RaiseCallbackEvent, handed back by GetCallbackResult.
        /// </summary>
        private string _callbackresult = "";
        private string _action = string.Empty;
        /// <summary>
        /// Value for the search box's maxlength attribute. Zero or less makes GetSearchBox use 50.
        /// </summary>
        private int _maxCharacters = 50;
        /// <summary>
        /// Compared case-insensitively in DoSearch. The name of
        /// WebSearchOrderByDirection.Ascending, or 'asc', sends ASC; any other value, including
        /// this default, sends DESC.
        /// </summary>
        private string _orderDirection = "Descending";
        /// <summary>
        /// Starting folder, where 0 means the root. RenderContents can set this field directly from
        /// the folderid query parameter, which does not call SetDirty.
        /// </summary>
        private long _folderID = 0;
        /// <summary>
        /// Holds the prefixed path built by the ButtonImgSrc setter, not the raw value that was
        /// assigned.
        /// </summary>
        private string _buttonImgSrc = "";
        /// <summary>
        /// Passed to the provider as the request's CustomDirs.
        /// </summary>
        private string _customSearch = "";
        /// <summary>
        /// Comma-separated folder list. DoSearch(SearchRequestData) copies it into the request when
        /// it is set, or takes the request's list when this one is empty.
        /// </summary>
        private string _foldersToSearch = "";
        private string _buttonText = RES_SEARCH_BTN;
        /// <summary>
        /// Teaser limit used by LimitStringLength in teaser mode and in the XML. Zero or less
        /// returns the text without truncation.
        /// </summary>
        private int _nMaxTeaserLength = 100;
        /// <summary>
        /// Page size. RaiseCallbackEvent treats the value 10 as 'use the provider page size', so
        /// only other values override the provider's setting.
        /// </summary>
        private int _pageSize = 10;
        private string _resultTagId = "__ecmsearchresult"; // Hardcoded this value since it is needed for the search analytics scripts to work.
        /// <summary>
        /// This field is protected to allow access from WebForms.
        /// </summary>        
        protected string _DynamicContentTemplate = "";

        /// <summary>
        /// Name of a markup file. When it is non-empty, GetHeaderToDisplay loads it into
        /// _markupdata and the rows are formatted through its views.
        /// </summary>
        private string _markupLanguage = "";
        /// <summary>
        /// Row format used in teaser mode. {0} is the odd or even class suffix, {1} the title link
        /// for CMS item types, {2} the title link for other types, {3} a second class suffix, {4}
        /// the truncated teaser and {5} the file-type icon image.
        /// </summary>
        private string _libnonimgitemsTemplate = "<tr class=\"search_result_{0}row\"><td align=\"left\" valign=\"top\" class=\"search_result_{0}row\">{5}{1}{2}{3}</td> <td align=\"left\" valign=\"top\" class=\"search_result_{0}row\"></td> <td align=\"left\" valign=\"top\" class=\"search_result_{0}row\">{4}</td></tr><tr><td colspan=\"3\" align=\"left\" valign=\"top\" class=\"search_result_{0}row\">  <br />   </td>  </tr>";

        private WebSearchOrder _orderBy = WebSearchOrder.DateModified;
        /// <summary>
        /// When non-empty, it is sent as the request's CustomOrderBy and OrderBy is not set.
        /// </summary>
        private string _CustomOrderBy = "";

        #endregion

        #region Public members
        /// <summary>
        /// Current page of results from the last search. Columns read in this class include
        /// ContentID64, ContentType, ContentLanguage, FolderID64, QuickLink, DocTitle,
        /// EDescription, Characterization, DocLastAuthor, CMSSize, DateCreated, DateModified,
        /// FileName, Path and TaxCategory. Rows whose ContentID64 is DBNull are skipped when
        /// results are rendered or converted.
        /// </summary>
        private System.Data.DataTable _table;
        /// <summary>
        /// Suggested results of the last search, read by position: item 0 is the HTML-encoded
        /// teaser, item 1 the title and item 2 the link.
        /// </summary>
        private System.Data.DataTable m_suggestedResultTable;
        /// <summary>
        /// Type filter. Any value other than all is written to the request's SearchFor.
        /// RenderContents can set it from the searchtag or searchfor query parameters.
        /// </summary>
        private SearchDocumentType _desSearchFor = SearchDocumentType.all;
        /// <summary>
        /// Summary of the row being rendered. GetSearchDisplayText reassigns it for each row and
        /// MakeTemplateBasedDisplayText reads it, so it is only meaningful inside that row loop.
        /// </summary>
        private string _resultSummary = "";
        /// <summary>
        /// Selected taxonomy categories, taken from the posted ecmSelTaxCategory value or from
        /// LoadSearch's request. They are sent as the request's Category and echoed back into the
        /// ecmSelTaxCategory hidden field.
        /// </summary>
        private string _searchCategories = "";
        /// <summary>
        /// Tree markup from MakeTreeViewMarkUp. It is embedded in an EkSearch.loadTaxonomy call
        /// with its single quotes backslash-escaped.
        /// </summary>
        private string _categoryXml = "";
        /// <summary>
        /// Client script passed to MakeTreeViewMarkUp as the handler for the category tree.
        /// </summary>
        private string _taxonomySrchHandler = "EkSearch.DoTaxonomySearch();";
        /// <summary>
        /// With _self, no target attribute is added to result links. Any other value becomes a
        /// target attribute in FormatQuicklick.
        /// </summary>
        private EkWebControl.ItemLinkTargets _itemLinkTarget = EkWebControl.ItemLinkTargets._self;
        /// <summary>
        /// Markup views loaded by GetHeaderToDisplay. View[0] formats normal results, View[1] image
        /// results and View[2] suggested results; each has a Repeater for rows and an OuterHtml
        /// containing [$ekrepeat] where the rows go.
        /// </summary>
        private MarkupData _markupdata = null;
        /// <summary>
        /// Entries converted by MakeSearchResponseData and read by CreateXml. Each conversion
        /// replaces it with a new list.
        /// </summary>
        private List<Jallavik.Cms.WebSearch.SearchData.SearchResponseData> _searchResponseList = new List<Jallavik.Cms.WebSearch.SearchData.SearchResponseData>();
        #endregion

        #region Properties
        /// <summary>
        /// Get/set a style sheet relative to site root. Leave blank for default.
        /// </summary>
        [Browsable(true),
        Bindable(true),
        Category("Jallavik"),
        Description("Specify the style sheet relative to site root. Leave blank for default."),
        TypeConverter(typeof(System.ComponentModel.StringConverter))]
        public string Stylesheet
        {
            get
            {
                return m_Stylesheet;
            }
            set
            {
                m_Stylesheet = value;
            }
        }

        /// <summary>
        /// Get/set the Xslt to use to render the Control (optional)
        /// </summary>
        [Browsable(true),
        Bindable(true),
        Category("Jallavik"),
        Description("The Xslt to use to render the Control (optional)"),
        DefaultValue("None - Databind Only"),
        TypeConverter(typeof(XsltTypeConverter)),
        Personalizable(),
        WebBrowsable()
        ]
        public override string DisplayXslt
        {
            get { return _displayXsltValue; }
            set
            {
                // Only a changed value calls SetDirty, so the next Fill rebuilds the output, and
                // DesignTimeFill refreshes the designer view. Most other settable properties
                // follow the same pattern.
                if (_displayXsltValue != value)
                {
                    SetDirty();
                    _displayXsltValue = value;
                    DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// Get/sets XML document for control - Do not use
        /// </summary>
        [Browsable(false),
        Bindable(true),
        Description(
            "This property is not supported by WebSearch. To retrieve the XML structure, " +
            "use the DisplayXslt property in the WebSearch server control to get search results formatted using " +
            "an XSLT. You need to either specify an XSLT name or use the default XSLTs (ecmNavigation, ecmTeaser) " +
            "provided with the server control.")]
        
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                // In design time an empty document is loaded from empty.xml under the application
                // path, so the designer receives a document with content. At run time _Doc is
                // returned as it is.
                if (DesignTime)
                {
                    if (_Doc.InnerXml.Trim().Length == 0)
                    {
                        _Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
                    }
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
        /// Get or sets the template of dynamic content. Overwrites the content quicklink.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(""),
        Description("Get or sets the template of dynamic content. Overwrites the content quicklink.")]
        public string DynamicContentTemplate
        {
            get
            {
                return _DynamicContentTemplate;
            }
            set
            {
                // The value is checked by CheckForSpecialChars before it is stored. When it is
                // non-empty, FormatQuicklick replaces every result's link with this page, resolved
                // for the client, followed by '?id=' and the content ID.
                CheckForSpecialChars("DynamicContentTemplate", value);
                if (value != _DynamicContentTemplate)
                {
                    SetDirty();
                    _DynamicContentTemplate = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// An optional search-result formatting parameter that limits the length of any
        /// returned content items' teaser/summary (or not truncate if set to zero).
        /// </summary>        
        [Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        Description("An optional search-result formatting parameter that limits the length of any returned content items' teaser/summary (or not truncate if set to zero)."),
        DefaultValue(256)]
        public int MaxTeaserLength
        {
            get { return _nMaxTeaserLength; }
            set { _nMaxTeaserLength = value; }
        }

        /// <summary>
        /// An optional page size setting, defaults to web.config search provider page size).
        /// </summary>
        /// 
        [Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        Description("An optional page size setting, defaults to web.config search provider page size)."),
        DefaultValue(10),
        Personalizable(),
        WebBrowsable()
        ]
        public int ResultsPageSize
        {
            // LoadSearch and RaiseCallbackEvent overwrite this with the effective page size before
            // each search, so a value set in markup may be replaced by the provider's page size.
            get { return _pageSize; }
            set { _pageSize = value; }
        }

        #region SearchBoxProp
        /// <summary>
        /// The maximum number of characters the user can enter in the search box.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        DefaultValue(50),
        Category("Jallavik"),
        Description("The maximum number of characters the user can enter in the search box.")]
        public int MaxCharacters
        {
            get
            {
                return _maxCharacters;
            }
            set
            {
                if (value != _maxCharacters)
                {
                    SetDirty();
                    _maxCharacters = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The width of the search box, in characters.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        DefaultValue(0),
        Category("Jallavik"),
        Description("The width of the search box, in characters.")]
        public int TextBoxSize
        {
            get
            {
                return _textBoxSize;
            }
            set
            {
                if (value != _textBoxSize)
                {
                    SetDirty();
                    _textBoxSize = value;
                    DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// Optional: The path to the image you wish to use for the button. This path is assumed to be relative to workarea/images.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        DefaultValue(""),
        Category("Jallavik"),
        Description("Optional: The path to the image you wish to use for the button. This path is assumed to be relative to workarea/images.")]
        public string ButtonImgSrc
        {
            get
            {
                return _buttonImgSrc;
            }
            set
            {
                // The prefix is chosen from IsButtonImgPathSiteRoot as it is now, so that property
                // has to be set before this one. Changing it later does not rewrite a path already
                // stored.
                if (IsButtonImgPathSiteRoot)
                {
                    if (_buttonImgSrc != value)
                    {
                        SetDirty();
                        // 'images/' is inserted only when the value lacks it. For example,
                        // 'go.gif' becomes the prefix plus 'images/go.gif', and 'images/go.gif'
                        // gets only the prefix.
                        if (value.IndexOf("images/") < 0)
                        {
                            _buttonImgSrc = _sitePath + "images/" + value;
                        }
                        else
                        {
                            _buttonImgSrc = _sitePath + value;
                        }
                        // The result is exactly 'images/' only when both the prefix and the value
                        // were empty. Clearing it makes GetSearchBox fall back to a text button,
                        // because an image button is rendered only for a non-empty path.
                        if (_buttonImgSrc == "images/")
                        {
                            _buttonImgSrc = "";
                        }
                        DesignTimeFill();
                    }
                }
                else
                {
                    if (_buttonImgSrc != value)
                    {
                        SetDirty();
                        if (value.IndexOf("images/") < 0)
                        {
                            _buttonImgSrc = _appPath + "images/" + value;
                        }
                        else
                        {
                            _buttonImgSrc = _appPath + value;
                        }
                        if (_buttonImgSrc == "images/")
                        {
                            _buttonImgSrc = "";
                        }
                        DesignTimeFill();
                    }
                }
            }
        }

        /// <summary>
        /// Optional: Indicate ButtonImgSrc property is relative to siteroot or not(workarea). Default is false, path is relative to workarea.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        DefaultValue(false),
        Category("Jallavik"),
        Description("Optional: Indicate ButtonImgSrc property is relative to siteroot or not(workarea). Default is false, path is relative to workarea.")]
        public bool IsButtonImgPathSiteRoot
        {
            get
            {
                return _IsButtonImgPathSiteRoot;
            }
            set
            {
                if (_IsButtonImgPathSiteRoot != value)
                {
                    SetDirty();
                    _IsButtonImgPathSiteRoot = value;
                    DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// Optional: Custom directories to search.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        DefaultValue(""),
        Category("Jallavik"),
        Description("Optional: Custom directories to search.")]
        public string CustomSearch
        {
            get
            {
                return _customSearch;
            }
            set
            {
                if (_customSearch != value)
                {
                    SetDirty();
                    _customSearch = value;
                    DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// Optional: Multiple CMS Folders to search, seperate each folder with comma.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        DefaultValue(""),
        Category("Jallavik"),
        Description(@"Optional: Multiple CMS Folders to search, seperate each folder with comma.")]
        public string MultipleFolders
        {
            get
            {
                return _foldersToSearch;
            }
            set
            {
                if (_foldersToSearch != value)
                {
                    SetDirty();
                    _foldersToSearch = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// An optional search-result formatting parameter that removes all HTML from each
        /// content-items' teaser/summary before sending it to the browser.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        DefaultValue(true),
        Category("Jallavik"),
        Description(@"An optional search-result formatting parameter that removes all HTML from each content-items' teaser/summary before sending it to the browser.")]
        public bool RemoveTeaserHtml
        {
            get { return _bRemoveTeaserHtml; }
            set { _bRemoveTeaserHtml = value; }
        }
        #endregion
        /// <summary>
        /// Gets or sets if the advanced link is enabled or disabled
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(true), Description("Set to true to display the link that makes the advanced properties visible.")]
        public bool EnableAdvancedLink
        {
            get { return _enableAdvancedLink; }
            set { _enableAdvancedLink = value; }
        }

        /// <summary>
        /// Do we show search box upon postback on this server control.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(true),
        Description("Set to true to show these options above the Search box: Site, Html, Documents, Images and Multimeadia.")]
        public bool ShowSearchOptions
        {
            get
            {
                // The type dropdown appears only when this is true and SearchFor is all. Any fixed
                // type hides it.
                return _showSelectType;
            }
            set
            {
                _showSelectType = value;
            }
        }

        /// <summary>
        /// The number of search results
        /// </summary>
        [Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue("0"),
        Description("The number of search results. This is a read-only property."),
        Editor(typeof(DefaultFolderIDUITypeEditor), typeof(UITypeEditor))]
        public int ResultCount
        {
            // Total from the most recent search: 0 before any search and after a failed one.
            get
            {
                return _resultCount;
            }
        }

        /// <summary>
        /// Determines if we search subfolders
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(true),
        Description("Select true if you wish to search the subfolders of the selected Folder")]
        public bool Recursive
        {
            get
            {
                return _recursive;
            }
            set
            {
                _recursive = value;
            }
        }
        /// <summary>
        /// The ID of the folder you wish to select data from. Root is 0.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue("0"),
        Description("The ID of the folder you wish to select data from. Root is 0."),
        Editor(typeof(DefaultFolderIDUITypeEditor), typeof(UITypeEditor)),
        Personalizable(),
        WebBrowsable()
        ]
        public long FolderID
        {
            get
            {
                if (_folderID == 0)
                {
                    return (0);
                }
                return _folderID;
            }
            set
            {
                // ReadAll and RaiseCallbackEvent assign this only when the posted starting folder
                // is greater than zero, so a posted 0 keeps the configured folder.
                if (_folderID != value)
                {
                    _folderID = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Do we show search box upon postback on this server control.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(true),
        Description("If this property is set to false, the search box will not be visible on PostBack.")]
        public bool ShowSearchBoxAlways
        {
            get
            {
                return _showSearchBoxAlways;
            }
            // Unlike most setters in this class, this one does not call DesignTimeFill.
            set
            {
                if (value != _showSearchBoxAlways)
                {
                    SetDirty();
                    _showSearchBoxAlways = value;
                }
            }
        }

        /// <summary>
        /// Do we show taxonomy categories .
        /// </summary>
        [Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("If this property is set to true, taxonomy categories will also be searched for the search text specified.")]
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
        /// Do we show custom summary overwriting content's teaser.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("If this property is set to true, custom summary is displayed in search results.")]
        public bool ShowCustomSummary
        {
            get
            {
                return _showCustomSummary;
            }
            set
            {
                if (value != _showCustomSummary)
                {
                    SetDirty();
                    _showCustomSummary = value;
                }
            }
        }

        /// <summary>
        /// The text of the search button if no image is specified. The default value is set to "res_srch_btn".
        /// </summary>
        [Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        TypeConverter(typeof(LocalizablePropTypeConverter)),
        DefaultValue(RES_SEARCH_BTN),
        Description("The text of the search button if no image is specified. The default value is set to \"res_srch_btn\".")]
        public string ButtonText
        {
            get
            {
                return _buttonText;
            }
            set
            {
                if (value != _buttonText)
                {
                    SetDirty();
                    _buttonText = value;
                    DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// Do we show Suggested Results
        /// </summary>
        [Bindable(true), Browsable(true), Category("Jallavik"), DefaultValue(true), Description("If this property is set to true, Suggested Results will be shown if any exist for the search terms the user entered."),
        Personalizable(),
        WebBrowsable()
        ]
        public bool ShowSuggestedResults
        {
            // Besides requesting suggestions from the provider, this makes GetHeaderToDisplay
            // append the suggested-results block after the header.
            get
            {
                return m_ShowSuggestedResults;
            }
            set
            {
                m_ShowSuggestedResults = value;
            }
        }

        /// <summary>
        /// Do we show Search Synonyms
        /// </summary>
        [Bindable(true), Browsable(true), Category("Jallavik"), DefaultValue(true), Description("If this property is set to true, Synonyms configured will be used for search."),
        Personalizable(),
        WebBrowsable()
        ]
        public bool SearchSynonyms
        {
            get
            {
                return m_SearchSynonyms;
            }
            set
            {
                m_SearchSynonyms = value;
            }
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Targets a link to "author, "_blank", "_parent", "_search", or "_self".
        /// </summary>
        [Bindable(true), Browsable(true), Category("Jallavik"), DefaultValue(EkWebControl.ItemLinkTargets._self), Description("The target attribute of the link.")]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get { return _itemLinkTarget; }
            set
            {
                SetDirty();
                _itemLinkTarget = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// Gets/sets the markup language name
        /// </summary>
        [Bindable(true), Browsable(true), Category("Jallavik"), DefaultValue(""), Description("Enter name of a markup file that manages the display of this server control."),
        Personalizable(),
        WebBrowsable()
        ]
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
        /// <summary>
        /// Choose the type of content to search. All - HTML - Documents - Images - Multimedia - Discussion Forums - Tags
        /// </summary>
        [Bindable(true), Browsable(true), Category("Jallavik"), DefaultValue(SearchDocumentType.all), Description("Choose the type of content to search. All - HTML - Documents - Images - Multimedia - Discussion Forums - Tags"),
        Personalizable(),
        WebBrowsable()
        ]
        public SearchDocumentType SearchFor
        {
            // Reassigned at run time. RaiseCallbackEvent and LoadSearch set it from posted data,
            // and RenderContents from the searchtag or searchfor query parameters.
            get { return _desSearchFor; }
            set
            {
                if (_desSearchFor != value)
                {
                    SetDirty();                    
                    _desSearchFor = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Taxonomy operator used in filtering search results by taxonomy category.
        /// </summary>
        [Bindable(true), Browsable(true), Category("Jallavik"), DefaultValue(SearchData.TaxCategoryOperator.and), Description("Taxonomy operator used in filtering search results by taxonomy category."),
        Personalizable(),
        WebBrowsable()
        ]
        public SearchData.TaxCategoryOperator TaxonomyOperator
        {
            // Only or is passed on as or; every other value becomes and in the request's
            // TaxOperator.
            get
            {
                return _taxonomyOperator;
            }
            set
            {
                if (_taxonomyOperator != value)
                {
                    SetDirty();
                    _taxonomyOperator = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// If true don't show discussion forums in search
        /// </summary>
        [Bindable(true), Browsable(true), Category("Jallavik"), DefaultValue(false), Description("If set to true Discussion Forums option does not appear in search."),
        Personalizable(),
        WebBrowsable()
        ]
        public bool DisableForumSearch
        {
            get { return _disableForumSearch; }
            set
            {
                if (_disableForumSearch != value)
                {
                    SetDirty();
                    _disableForumSearch = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Specify the order of the results. Choices are: Rank, Title, User, Date Modified and Date Created.
        /// </summary>
        [Browsable(true), Category("Jallavik"), Description("Specify the order of the results. Choices are: Rank, Title, User, DateCreated, DateModified"),
        Personalizable(),
        WebBrowsable()
        ]
        public SearchData.WebSearchOrder OrderBy
        {
            // Ignored whenever CustomOrderBy is non-empty.
            get { return _orderBy; }
            set { _orderBy = value; }
        }
        [Category("Jallavik"), DefaultValue(""), Description("Order search results by a custom property. Set this property to the friendly name of the property.")]
        public string CustomOrderBy
        {
            get { return _CustomOrderBy; }
            set { _CustomOrderBy = value; }
        }
        /// <summary>
        /// Specify the order direction of the results.
        /// </summary>
        [Browsable(true), Category("Jallavik"), TypeConverter(typeof(SortOrderTypeConverter)), Description("Specify the order direction of the results."),        
        Personalizable(),
        WebBrowsable()
        ]
        public string OrderDirection
        {
            get
            {
                return _orderDirection;
            }
            set
            {                
                if (value != _orderDirection)
                {
                    SetDirty();
                    _orderDirection = value;
                }
            }
        }

        /// <summary>
        /// an optional parameter. When there are more than one web search control in the page, need to use this property to indicate which search control is needed for instant search.
        /// </summary>
        [Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("an optional parameter to specify the div control id to display the search result")]
        public string ResultTagId
        {
            // With any value other than __ecmsearchresult, SearchDisplayUI writes no result div.
            // RenderContents' replacement of the default placeholder then finds nothing, so
            // automatic query-string results are not injected. The value is also written into the
            // paging links, the submit handlers and the ecmResultTagId hidden field.
            get
            {
                return _resultTagId;
            }
            set
            {
                if (_resultTagId != value)
                {
                    SetDirty();
                    _resultTagId = value;
                    DesignTimeFill();
                }
            }
        }

        [Browsable(false)]
        public bool IsInWorkArea
        {
            get
            {
                return _isInWorkArea;
            }
            set
            {
                if (value != _isInWorkArea)
                {
                    SetDirty();
                    _isInWorkArea = value;
                    DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// Categories returned by the provider's SearchForCategories. Utils.GetTaxonomyTreeXml
        /// turns them into tree XML together with the current selection.
        /// </summary>
        [Browsable(false)]
        public string[] TaxCategories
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
        /// Allows a developer to get results from the search control as XML.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(""), Description("Allows a developer to get results from the search control as XML.")]
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string ResultXml
        {
            // Serializes _table with DataTable.WriteXml. A search must have run first, because
            // _table stays null until then.
            get
            {
                StringWriter sw = new StringWriter();
                _table.WriteXml(sw);
                return sw.ToString();
            }
        }
        /// <summary>
        /// Allows a developer to get results from the search control as a DataTable.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(""), Description("Allows a developer to get results from the search control as a DataTable.")]
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual DataTable ResultDataTable
        {
            // Null until a search has run; each search replaces it.
            get
            {
                return _table;
            }
        }

        /// <summary>
        /// Set by each DoSearch; the request overload stores it with backslashes doubled. It is
        /// HTML-encoded in headers, URL-encoded into the 'terms' link parameter, and normalized
        /// into the XML.
        /// </summary>
        [Browsable(false)]
        public string SearchText
        {
            get
            {
                return _searchText;
            }
            set
            {
                _searchText = value;
            }
        }
        [Browsable(false)]
        public double TimeTaken
        {
            get
            {
                return _timeTaken;
            }
            set
            {
                _timeTaken = value;
            }
        }
        [Browsable(false)]
        public int StartCount
        {
            get
            {
                return _startCount;
            }
            set
            {
                _startCount = value;
            }
        }
        [Browsable(false)]
        public int EndCount
        {
            get
            {
                return _endCount;
            }
            set
            {
                _endCount = value;
            }
        }
        #endregion


        #region Properties
        /// <summary>
        /// Private wrapper over m_BasicSearchType. RaiseCallbackEvent sets it and DoSearch reads
        /// it.
        /// </summary>
        [Browsable(false)]
        private BasicSearchTypes BasicSearchType
        {
            get { return m_BasicSearchType; }
            set { m_BasicSearchType = value; }
        }
        #endregion Properties

        #region Private Members
        private BasicSearchTypes m_BasicSearchType;
        private string[] _taxCategories;
        private SearchData.TaxCategoryOperator _taxonomyOperator;
        /// <summary>
        /// Set by LoadSearch. It makes GetHiddenInputFields write the postback values, makes the
        /// request overload of DoSearch pass true to MakeTreeViewMarkUp, and stops RenderContents
        /// from running a query-string search.
        /// </summary>
        private bool _postbackSearch;
        /// <summary>
        /// True when RenderContents found a non-empty searchtag or a searchtext query parameter.
        /// The search then runs during rendering, and the text is prefilled into the keyword field.
        /// </summary>
        private bool _autoSearch;
        /// <summary>
        /// Search text taken from the query string. It is HTML-encoded wherever it is written into
        /// an input value.
        /// </summary>
        private string _tagName = string.Empty;
        /// <summary>
        /// Property filters from the advanced form, built by MakePropertyValSearch and combined
        /// with the &amp; operator. DoSearch(int, ...) runs even with empty text when this is
        /// non-null, and hands it to SearchConverter.Convert.
        /// </summary>
        private Expression advancedUIQueries = null;
        #endregion Private Members

        #region Constructors

        /// <summary>
        /// Initalization function for new class instance
        /// </summary>
        public WebSearch()
        {
            WrapTag = "Div";
            // 'None - Databind Only' is the sentinel that GetSearchDisplayText and BuildOutput
            // compare against to decide whether a custom XSLT is in use.
            _displayXsltValue = "None - Databind Only";
            m_ShowSuggestedResults = true;
            // Site is the basic type until a callback reports another. Only PageBuilder changes
            // what DoSearch sends.
            m_BasicSearchType = BasicSearchTypes.Site;
            
        }

        #endregion Constructors

        #region Rendering Elements
        /// <summary>
        /// Generate a persiste html to display in the Search Box clour 
        /// </summary>
        /// 
        private StringBuilder GetHeaderToDisplay()
        {
            // A new CultureInfo built from the current LCID gives a writable NumberFormatInfo, so
            // NumberDecimalDigits can be set; the current culture's own format may be read-only.
            // With the 'N' format this renders 0.4567 seconds as 0.46, using the culture's
            // separators.
            NumberFormatInfo nfi = new CultureInfo(CultureInfo.CurrentCulture.LCID).NumberFormat;
            nfi.NumberDecimalDigits = 2;
            StringBuilder DisplayText = new StringBuilder();
            // In markup mode nothing is written here. The views are loaded only when there are
            // results or suggestions, and the markup's outer template supplies the header text
            // later.
            if (MarkupLanguage.Length > 0)
            {
                if (_table != null && _table.Rows.Count > 0 || (m_suggestedResultTable != null && m_suggestedResultTable.Rows.Count > 0))
                {
                    _markupdata = Markup.ReadMarkup(MarkupLanguage, "WebSearch", this.Page, null);
                }
            }
            else if (_searchTemplate.Length > 0)
            {
                // A template containing 'div' renders rows as list items, so the list is opened
                // here with the control's ID.
                if (_searchTemplate.IndexOf("div") != -1)
                {
                    DisplayText.Append("<ul id=\"" + this.ID + "\">");
                }
                else
                {
                    if (_bTeaser)
                    {
                        // Teaser mode resets both item builders here. This has to happen before
                        // the row loop, which appends to _nonimgTeaserItems.
                        DisplayText.Append("<h3>Total results: " + _resultCount + "</h3>");
                        _imgTeaserItems = new StringBuilder();
                        _nonimgTeaserItems = new StringBuilder();
                    }
                }
            }
            else if (_table != null && _table.Rows.Count > 0)
            {
                // Default header, for example 'Results 1 - 10 of 25 for term.(0.46 seconds)'. The
                // label is localized and the search text is HTML-encoded.
                DisplayText = new StringBuilder();
                DisplayText.Append("<div class=\"searchResultsHeader\">");
                DisplayText.Append("<h3>");
                DisplayText.Append("<span class=\"resultslabel\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("generic results") + "</span> <span class=\"beginPageCount\">");
                DisplayText.Append(StartCount.ToString());
                DisplayText.Append("</span> - <span class=\"endPageCount\">");
                DisplayText.Append(EndCount.ToString());
                DisplayText.Append("</span> of <span class=\"totalCount\">");
                DisplayText.Append(_resultCount);
                DisplayText.Append("</span> for <span class=\"searchTerms\">");
                DisplayText.Append(System.Web.HttpUtility.HtmlEncode(SearchText));
                DisplayText.Append("</span>.");
                DisplayText.Append("(<span class=\"searchDuration\">");
                DisplayText.Append(TimeTaken.ToString("N", nfi));
                DisplayText.Append("</span> seconds)");
                DisplayText.Append("</h3>");
                DisplayText.Append("</div>");
            }

            //Compose Suggested Results display
            if (ShowSuggestedResults == true)
            {
                // Suggested results follow the header in every mode. GetSuggestedResults returns
                // an empty string when there are none.
                DisplayText.Append(GetSuggestedResults());
            }
            return DisplayText;
        }

        /// <summary>
        /// This method wil return the Print Search Template for results for Search of image type
        /// </summary>
        /// <param name="index">Index decides pattern of array - odd or even number</param>
        private string MakeImageTemplateForResults(int index)
        {
            string strImageTemplate;

            // Results alternate between two formats: each even-numbered row opens a paragraph and
            // the next odd row closes it, pairing two image results per paragraph. Placeholders:
            // {0} link attribute text, {1} title, {3} ID, {4} size, {5} date, {6} last author, {8}
            // thumbnail.
            if (index % 2 == 0)
            {
                strImageTemplate = "<p class=g><a class=l {0}\"><img src=\"{8}\" alt=\"{1}({5})\" class=\"search_result\" /></a>&nbsp;<table cellpadding=0 cellspacing=0 border=0>";
                strImageTemplate += "<tr><td class=j><font color=#008000>ID={3} Size={4} Last Author={6}</font></td></tr></table>";
            }
            else
            {
                strImageTemplate = "<a class=l {0}\"><img src=\"{8}\" alt=\"{1}({5})\" class=\"search_result\" /></a><table cellpadding=0 cellspacing=0 border=0>";
                strImageTemplate += "<tr><td class=j><font color=#008000>ID={3} Size={4} Last Author={6}</font></td></tr></table></p>";
            }
            return strImageTemplate;

        }

        /// <summary>
        /// This method wil return the Print Search Template for results for Search of non-image type
        /// </summary>
        private string MakeTemplateForResults()
        {
            // Placeholders: {0} is the link attribute text from FormatQuicklick, {1} the title,
            // {2} the summary, {3} the ID, {4} the size, {5} the date, {6} the last author and {7}
            // the file-type icon URL. The last-author span is added only for a logged-in user.
            Jallavik.Cms.UserAPI uapi = new Jallavik.Cms.UserAPI();
            StringBuilder strTemplate = new StringBuilder();
            strTemplate.Append("<h4>");
            strTemplate.Append(Environment.NewLine);
            strTemplate.Append("<img src=\"{7}\" alt=\"Result Type\" />");
            strTemplate.Append("<a title=\"{1}\" {0}\">{1}</a><span class=\"dateTime\">{5}</span>");
            strTemplate.Append(Environment.NewLine);
            strTemplate.Append("</h4>");
            strTemplate.Append(Environment.NewLine);
            strTemplate.Append("<div class=\"resultPreview\">");
            strTemplate.Append(Environment.NewLine);
            strTemplate.Append("<p>{2}<span class=\"ellipsis\">...</span></p>");
            strTemplate.Append(Environment.NewLine);
            strTemplate.Append("<div class=\"resultPreviewDetails\"> ");
            strTemplate.Append(Environment.NewLine);
            strTemplate.Append("<span class=\"resultPreviewId\">ID={3}</span>");
            strTemplate.Append(Environment.NewLine);
            strTemplate.Append("<span class=\"resultPreviewSize\">Size={4}</span>");
            if (uapi.IsLoggedIn)
            {
                strTemplate.Append(Environment.NewLine);
                strTemplate.Append("<span class=\"resultPreviewLastAuthor\">Last Author={6}</span>");
            }
            strTemplate.Append(Environment.NewLine);
            strTemplate.Append("</div>");
            strTemplate.Append(Environment.NewLine);
            strTemplate.Append("</div>");
            return strTemplate.ToString();
        }

        private string GetSuggestedResults()
        {
            StringBuilder outString = new StringBuilder();
            outString.Append(string.Empty);

            // With no suggestions the method returns an empty string.
            if (m_suggestedResultTable != null && m_suggestedResultTable.Rows.Count > 0)
            {
                // With a markup file whose third view exists, each suggestion is formatted through
                // that view's Repeater, using {6} for the link, {7} for the title and {8} for the
                // decoded teaser. The joined rows then replace [$ekrepeat] in the view's
                // OuterHtml.
                if (!String.IsNullOrEmpty(MarkupLanguage) && _markupdata != null && _markupdata.View.Length > 2 && _markupdata.View[2] != null)
                {
                    foreach (DataRow row in m_suggestedResultTable.Rows)
                    {
                        outString.Append(String.Format(_markupdata.View[2].Repeater,
                                                 string.Empty,
                                                 string.Empty,
                                                 string.Empty,
                                                 string.Empty,
                                                 string.Empty,
                                                 string.Empty,
                                                 NormalizeXml(row.ItemArray[2].ToString()),
                                                 NormalizeXml(row.ItemArray[1].ToString()),
                                                 System.Web.HttpUtility.HtmlDecode(row.ItemArray[0].ToString()), 
                                                 string.Empty, 
                                                 string.Empty, 
                                                 string.Empty, 
                                                 string.Empty, 
                                                 string.Empty, 
                                                 string.Empty,
                                                 string.Empty,
                                                 string.Empty,
                                                 string.Empty,
                                                 string.Empty
                                                        ));
                    }

                    // The builder is emptied and refilled, so it ends up holding the wrapped list
                    // rather than the bare rows.
                    string itemsHtml = outString.ToString();
                    outString.Length = 0;
                    outString.Append(_markupdata.View[2].OuterHtml.Replace("[$ekrepeat]", itemsHtml));
                }
                else
                {
                    // display the header
                    outString.Append(Environment.NewLine);
                    // Without markup, a fixed block is built: a localized header, then for each
                    // suggestion a heading link and the HTML-decoded teaser.
                    outString.Append("<div class=\"suggestedResults\">");
					outString.Append("<h3>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl suggested results header") + "</h3>");

                    DataRowCollection rows = m_suggestedResultTable.Rows;
                    for (int i = 0; i < rows.Count; i++)
                    {
                        // Columns are read by position: 0 is the teaser, 1 the title, 2 the link.
                        string teaser = rows[i].ItemArray[0].ToString();
                        string title = rows[i].ItemArray[1].ToString();
                        string link = rows[i].ItemArray[2].ToString();

                        StringBuilder result = new StringBuilder();
                        result.Append("<div class=\"resultPreview\">");
                        result.Append(Environment.NewLine);
                        result.Append("<h4>");
                        result.Append(Environment.NewLine);
                        result.Append("<a title=\"" + title + "\" href=\"" + link + "\"\">" + title + "</a>");
                        result.Append(Environment.NewLine);
                        result.Append("</h4>");
                        result.Append(Environment.NewLine);
                        result.Append(System.Web.HttpUtility.HtmlDecode(teaser));
                        result.Append(Environment.NewLine);
                        result.Append("</div>");

                        outString.Append(result.ToString());
                    }
                    outString.Append("</div>");
                }
            }

            return (outString.ToString());
        }

        /// <summary>
        /// Render the basic search options in a dropdownlist element
        /// </summary>
        /// <returns>html for search basic types</returns>
        private string GetBasicSearch()
        {

            // The preselected option comes from the query-string type during an automatic search.
            // Otherwise it comes from the ecmSearchForTypes value of the searchcookie cookie.
            string ReCall = "";
            try
            {
                if (_autoSearch == true)
                {
                    ReCall = _desSearchFor.ToString();
                }
                else
                {
                    ReCall = HttpContext.Current.Request.Cookies.Get("searchcookie")["ecmSearchForTypes"].ToString();
                }
            }
            catch (System.Exception ex)
            {
                // A missing cookie or key throws on the indexer or on ToString. The empty result
                // then selects the Site option.
                ex.ToString();
                ReCall = "";
            }
            StringBuilder strHTML = new StringBuilder();
            strHTML.Append(Environment.NewLine);
            // Each option value is a SearchDocumentType name, which RaiseCallbackEvent parses back
            // from ecmSearchForTypes. Changing the type calls EkSearch.changeSearchType with this
            // control's result ID.
            strHTML.Append("<select name=\"searchScope\" onchange=\"EkSearch.changeSearchType('" + ResultTagId + "');return true;\">");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<option id=\"scopeAll\" ");
            // Site is selected both for all and when nothing could be recalled.
            if (ReCall == "all" || ReCall == "")
            {
                strHTML.Append(" selected=\"selected\" ");
            }
			strHTML.Append("value=\"all\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl site") + "</option>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<option id=\"scopeHtml\" ");
            if (ReCall == "html")
            {
                strHTML.Append(" selected=\"selected\" ");
            }
			strHTML.Append("value=\"html\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl html") + "</option>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<option id=\"scopeDocuments\" ");
            if (ReCall == "documents")
            {
                strHTML.Append(" selected=\"selected\" ");
            }
			strHTML.Append("value=\"documents\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl documents") + "</option>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<option id=\"scopeImages\" ");
            if (ReCall == "images")
            {
                strHTML.Append(" selected=\"selected\" ");
            }
			strHTML.Append("value=\"images\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("generic images") + "</option>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<option id=\"scopeMultimedia\" ");
            if (ReCall == "multiMedia")
            {
                strHTML.Append(" selected=\"selected\" ");
            }
			strHTML.Append("value=\"multiMedia\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl multimedia") + "</option>");
            strHTML.Append(Environment.NewLine);
            // The forum option is left out when DisableForumSearch is true.
            if (DisableForumSearch == false)
            {
                strHTML.Append("<option id=\"scopeForums\" ");
                if (ReCall == "discussionForum")
                {
                    strHTML.Append(" selected=\"selected\" ");
                }
				strHTML.Append("value=\"discussionForum\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl forums") + "</option>");
                strHTML.Append(Environment.NewLine);
            }
            strHTML.Append("<option id=\"scopeTags\" ");
            if (ReCall == "tags")
            {
                strHTML.Append(" selected=\"selected\" ");
            }
			strHTML.Append("value=\"tags\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl tags") + "</option>");
			strHTML.Append(Environment.NewLine);
			strHTML.Append("<option id=\"scopePageBuilder\" ");
            if (ReCall == "pageBuilder")
            {
                strHTML.Append(" selected=\"selected\" ");
            }
			strHTML.Append("value=\"pageBuilder\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl pagebuilder search") + "</option>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("</select>");

            return strHTML.ToString();
        }

        /// <summary>
        /// Get the server html printed to browser in Advance Search mode
        /// </summary>                
        private string GetAdvancedSearch()
        {
            // The four word fields are read back by RaiseCallbackEvent under the names ecm_q,
            // ecm_epq, ecm_oq and ecm_eq, and are turned into one query by
            // SearchConverter.GetAdvancedQuery.
            StringBuilder strHTML = new StringBuilder();
            string qtip = string.Empty;
            strHTML.Append("<fieldset class=\"findResults\">");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<legend>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl advanced search find results label") + "</legend>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<ul>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<li>");
            strHTML.Append(Environment.NewLine);
            // Each label message is formatted with '<b>' and '</b>' as its {0} and {1} arguments.
            qtip = String.Format(((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl advanced search all words"), "<b>", "</b>");
            strHTML.Append("<span><label for=\"ecm_q\">" + qtip + "</label></span>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<input name=\"ecm_q\" id=\"ecm_q\" type=\"text\" onkeypress=\"return EkSearch.validateKey(event);\" class=\"stext\" value=\"\" />");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("</li><li>");
            strHTML.Append(Environment.NewLine);
            qtip = String.Format(((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl avanced search exact phrase"), "<b>", "</b>");
            strHTML.Append("<span><label for=\"ecm_epq\">" + qtip + "</label></span>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<input name=\"ecm_epq\" id=\"ecm_epq\" onkeypress=\"return EkSearch.validateKey(event);\" class=\"stext\" type=\"text\" value=\"\" />");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("</li><li>");
            strHTML.Append(Environment.NewLine);
            qtip = String.Format(((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl advanced search at least words"), "<b>", "</b>");
            strHTML.Append("<span><label for=\"ecm_oq\">" + qtip + "</label></span>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<input name=\"ecm_oq\" id=\"ecm_oq\" onkeypress=\"return EkSearch.validateKey(event);\" class=\"stext\"  type=\"text\" value=\"\" />");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("</li><li>");
            strHTML.Append(Environment.NewLine);
            qtip = String.Format(((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl advanced search without words"), "<b>", "</b>");
            strHTML.Append("<span><label for=\"ecm_eq\">" + qtip + "</label></span>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<input name=\"ecm_eq\" id=\"ecm_eq\" onkeypress=\"return EkSearch.validateKey(event);\" class=\"stext\" type=\"text\" value=\"\" />");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("</li>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("</ul>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("</fieldset>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<fieldset class=\"searchFilters\">");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<legend>" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl advanced search filter results label") + "</legend>");
            strHTML.Append(Environment.NewLine);
            // The filter list starts with only its error item. Filter rows are added in the
            // browser by EkSearch.addMeta. MakePropertyValSearch reads posted keys containing
            // ecm_MT, each paired with an ecm_MV key.
            strHTML.Append("<ul id=\"parentForFilters\"><li id=\"parentForFiltersError\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl advanced search filter results error label") + "</li></ul>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("<p><input type=\"button\" class=\"addFilter\" value=\"" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl add filter") + "\" onclick=\"EkSearch.addMeta('notinit');\" /></p>");
            strHTML.Append(Environment.NewLine);
            strHTML.Append("</fieldset>");
            strHTML.Append(Environment.NewLine);
            // The submit button validates the fields, clears any taxonomy selection, logs
            // analytics and requests page 1 for this control through __LoadSearchResult, the
            // callback wrapper written by Render.
            strHTML.Append("<input type=\"button\" class=\"advancedSubmit\" onclick=\"if (ValidateAdvancedUIFields()) { ClearTaxonomySearch(); EkSearch.LogSearchAnalytics();__LoadSearchResult(EkSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=1'); } \" name=\"ecmsubmit\" value=\"" + LocalizeString(ButtonText) + "\"  />");
            strHTML.Append(Environment.NewLine);
            return strHTML.ToString();
        }

        /// <summary>
        /// Get the hidden input fields need to be shown on browser - Hidden fields value stores the user search results/options to use them on postback. Not used for ASP.NET solution
        /// </summary>                
        private string GetHiddenInputFields(string folderID, int languageID)
        {
            // These hidden fields carry the search state that is posted back. ReadAll and
            // RaiseCallbackEvent read them by these names.
            StringBuilder strHTML = new StringBuilder();

            //InputField for Search text            
            strHTML.Append("<input type=\"hidden\" name=\"ecmsearchtext\" id=\"ecmsearchtext\" size=\"30\" maxlength=\"255\" />");
            strHTML.Append(Environment.NewLine);

            //hidden fields for Search parameters
            strHTML.Append("<input type=\"hidden\" name=\"ecmstartingfolder\" id=\"ecmstartingfolder\" value=\"" + folderID + "\" size=\"30\" maxlength=\"255\" />");
            strHTML.Append(Environment.NewLine);

            strHTML.Append("<input type=\"hidden\" name=\"ecmrecursive\" id=\"ecmrecursive\" value=\"1\" size=\"30\" maxlength=\"2048\" />");
            strHTML.Append(Environment.NewLine);

            strHTML.Append("<input type=\"hidden\" name=\"ecmsearchmode\" id=\"ecmsearchmode\" value=\"normal\" size=\"30\" maxlength=\"32\" />");
            strHTML.Append(Environment.NewLine);
            if (HttpContext.Current != null && HttpContext.Current.Request != null)
            {
                // Page key made of the current file name, the folder ID, an underscore and the
                // page size. For example, 'search.aspx' with folder 12 and page size 10 gives
                // 'search.aspx12_10'.
                strHTML.Append("<input type=\"hidden\" name=\"ecmsearchpage\" id=\"ecmsearchpage\" value=\"" + System.IO.Path.GetFileName(HttpContext.Current.Request.CurrentExecutionFilePath) + FolderID + "_" + ResultsPageSize + "\" size=\"30\" maxlength=\"32\" />");
            }
            // Side effect: an empty ButtonText is reset to the resource key before SearchDisplayUI
            // later renders the button.
            if (ButtonText.Length == 0)
            {
                ButtonText = RES_SEARCH_BTN;
            }
            if (SearchFor.ToString().Length > 0)
            {
                strHTML.Append("<input type=\"hidden\" name=\"ecmSearchForTypes\" id=\"ecmSearchForTypes\" value=\"" + SearchFor.ToString() + "\" size=\"30\" maxlength=\"32\" />");
            }
            else
            {
                strHTML.Append("<input type=\"hidden\" name=\"ecmSearchForTypes\" id=\"ecmSearchForTypes\" value=\"all\" size=\"30\" maxlength=\"32\" />");
            }

            //Basic search tag - only fires when the search box is not shown.
            if ((DesignTime == false) && ShowSearchBoxAlways == false)
            {
                // Reached only when the visible box is not rendered: GetSearchBox writes a text
                // input named ecmBasicKeywords when the box is shown, so exactly one field carries
                // that name. An automatic search prefills the HTML-encoded query-string text.
                if (_autoSearch == true)
                {
                    strHTML.Append("<input type=\"hidden\" name=\"ecmBasicKeywords\" id=\"ecmBasicKeywords\" value=\"" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(_tagName) + "\" />");
                }
                else
                {
                    strHTML.Append("<input type=\"hidden\" name=\"ecmBasicKeywords\" id=\"ecmBasicKeywords\" />");
                }
            }
 
            strHTML.Append("<input type=\"hidden\" name=\"ecmDefaultAdvText\" id=\"ecmDefaultAdvText\" value=\"" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl advanced search header") + "\" />");  
            strHTML.Append("<input type=\"hidden\" name=\"ecmShowTaxCategory\" id=\"ecmShowTaxCategory\" value=\"" + ShowCategories.ToString() + "\" size=\"30\" maxlength=\"32\" />");
            strHTML.Append("<input type=\"hidden\" name=\"ecmTaxonomySearch\" id=\"ecmTaxonomySearch\" />");

            // Before LoadSearch has run, the postback and category fields are written empty. After
            // it, ecmpostbacksearch is 'true', the selected categories are echoed with backslashes
            // doubled, and ecmsearchui reports whether the box is shown.
            if (!_postbackSearch)
            {
                strHTML.Append("<input type=\"hidden\" name=\"ecmpostbacksearch\" id=\"ecmpostbacksearch\" size=\"30\" maxlength=\"32\" />");
                strHTML.Append("<input type=\"hidden\" name=\"ecmSelTaxCategory\" id=\"ecmSelTaxCategory\" />");
            }
            else
            {
                strHTML.Append("<input type=\"hidden\" name=\"ecmpostbacksearch\" id=\"ecmpostbacksearch\" size=\"30\" maxlength=\"32\" value = \"true\"/>");
                if (_searchCategories.Length > 0)
                {
                    strHTML.Append("<input type=\"hidden\" name=\"ecmSelTaxCategory\" id=\"ecmSelTaxCategory\" size=\"50\" maxlength=\"255\" value = \"" + EncodeJavascriptString(_searchCategories) + "\" />");
                }
                else
                {
                    strHTML.Append("<input type=\"hidden\" name=\"ecmSelTaxCategory\" id=\"ecmSelTaxCategory\" />");
                }
                if (ShowSearchBoxAlways == true)
                {
                    strHTML.Append("<input type=\"hidden\" name=\"ecmsearchui\" id=\"ecmsearchui\" size=\"30\" maxlength=\"32\" value = \"true\"/>");
                }
                else
                {
                    strHTML.Append("<input type=\"hidden\" name=\"ecmsearchui\" id=\"ecmsearchui\" size=\"30\" maxlength=\"32\" value = \"false\"/>");
                }
            }          
            // The result tag ID and the localized advanced-search messages are exposed for the
            // client script.
            strHTML.Append("<input type=\"hidden\" name=\"ecmResultTagId\" id=\"ecmResultTagId\" value =\"" + ResultTagId + "\"/>");
            strHTML.Append("<input type=\"hidden\" name=\"ecmSearchAnalytics\" id=\"ecmSearchAnalytics\" />");
            strHTML.Append("<input type=\"hidden\" name=\"ecmUnaryNotUnSupported\" id=\"ecmUnaryNotUnSupported\" value = \"" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl advanced unary not unsupported") + "\" />");
            strHTML.Append("<input type=\"hidden\" name=\"ecmMultipleWithoutWordErrorMsg\" id=\"ecmMultipleWithoutWordErrorMsg\" value = \"" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl advanced multiple without word errormsg") + "\" />");
            if ((DesignTime == false))
            {
                // '1' tells the client script that an automatic query-string search ran during
                // rendering.
                strHTML.Append("<input type=\"hidden\" name=\"ecmBasicAutotagSearch\" id=\"ecmBasicAutoTagSearch\" value=\"" + ((_autoSearch == true) ? "1" : "0") + "\" />");
            }
            return strHTML.ToString();
        }

        /// <summary>
        /// Get the html need to be printed in WebSearch control for search UI
        /// </summary>        
        private string GetSearchBox(string folderID, int languageID)
        {
            // These defaults apply when TextBoxSize or MaxCharacters is zero or less.
            int nLen = 30;  // default size for text box size
            int nMax = 50;  // default size for text box max

            CheckAdvanced();

            if (TextBoxSize > 0)
            {
                nLen = TextBoxSize;
            }
            if (MaxCharacters > 0)
            {
                nMax = MaxCharacters;
            }
            StringBuilder strHTML = new StringBuilder();
            // The visible keyword box is not rendered in design time or when ShowSearchBoxAlways
            // is false. An automatic search prefills it with the HTML-encoded query-string text.
            if ((DesignTime == false) && ShowSearchBoxAlways == true)
            {
                strHTML.Append("<input class=\"basicSearchTerms\" type=\"text\" onkeypress=\"return EkSearch.validateKey(event);\" maxlength=\"" + nMax + "\" size=\"" + nLen + "\" name=\"ecmBasicKeywords\" id=\"ecmBasicKeywords\" value=\"" + ((_autoSearch == true) ? Jallavik.Cms.Common.EkFunctions.HtmlEncode(_tagName).ToString() : string.Empty) + "\" />");
            }
            // The type dropdown is added only when a fixed type has not been configured.
            if (ShowSearchOptions == true && SearchFor == SearchDocumentType.all)
            {
                strHTML.Append(GetBasicSearch());
            }
            // Search Button
            if (ShowSearchBoxAlways == true)
            {
                // Both button kinds clear taxonomy, log analytics and request page 1;
                // RenderContents later prefixes '__ecmcurrentpage' with this control's ID. The
                // image button also returns false, so the form is not submitted.
                if (ButtonImgSrc.Length > 0)
                {
                    strHTML.Append("<input class=\"basicSearchSubmit\" type=\"image\" onclick=\"ClearTaxonomySearch();EkSearch.LogSearchAnalytics();__LoadSearchResult(EkSearch.getArguements(),'__ecmcurrentpage=1');return false;\" src=\"" + ButtonImgSrc + "\" name=\"ecmsubmit\" title=\"" + LocalizeString(ButtonText) + "\" />");
                }
                else
                {
                    strHTML.Append("<input class=\"basicSearchSubmit\" type=\"button\" onclick=\"ClearTaxonomySearch();EkSearch.LogSearchAnalytics();__LoadSearchResult(EkSearch.getArguements(),'__ecmcurrentpage=1');\" name=\"ecmsubmit\" value=\"" + LocalizeString(ButtonText) + "\" />");
                }
            }
            // The category toggle and fieldset start hidden, with an empty divTreePane inside.
            if (ShowCategories == true)
            {
                strHTML.Append("<p id=\"JallavikCategorySearchToggle\" style=\"display:none;cursor:pointer;cursor:hand\" onclick=\"JallavikToggleCategorySearch();\">Filter by Category</p>");
                strHTML.Append(Environment.NewLine);
                strHTML.Append("<fieldset id=\"JallavikCategorySearch\" style=\"display:none;\">");
                strHTML.Append(Environment.NewLine);
                strHTML.Append("<legend>");
                strHTML.Append("Categories");
                strHTML.Append(Environment.NewLine);
                strHTML.Append("</legend>");
                strHTML.Append(Environment.NewLine);
                strHTML.Append(Environment.NewLine);
                strHTML.Append("<div id =\"divCategory\">");
                strHTML.Append(Environment.NewLine);
                strHTML.Append("<div id =\"divTreePane\">");                
                strHTML.Append(Environment.NewLine);
                strHTML.Append("</div>");
                strHTML.Append(Environment.NewLine);
                strHTML.Append("</div>");
                strHTML.Append(Environment.NewLine);
                strHTML.Append("</fieldset>");               
            }
            strHTML.Append("<div id=\"LoadingLabel\">&nbsp;</div>");
            return strHTML.ToString();
        }
        #endregion Rendering Elements

        #region Content Language
        /// <summary>
        /// Sets the content language to the control's language ID.
        /// </summary>
        private void SetContentLanguage()
        {
            // Override content language
            if (LanguageID != 0)
            {
                // The API's current language is saved so that ResetContentLanguage can restore it.
                // With LanguageID 0 the else branch keeps the API language and copies it to the
                // support API.
                m_LangIDBak = ((CommonApiBase)Connection.api).ContentLanguage;
                ((CommonApiBase)Connection.api).ContentLanguage = LanguageID;
            }
            else
            {
                ((CommonApiBase)Connection.api).ContentLanguage = ((CommonApiBase)Connection.api).ContentLanguage;
                ((CommonApiBase)Connection.apiSupport).ContentLanguage = ((CommonApiBase)Connection.api).ContentLanguage;
            }
        }
        /// <summary>
        /// Resets the content language to the language before it was set the
        /// the language ID.
        /// </summary>
        private void ResetContentLanguage()
        {
            // Restores only when a language was saved; a saved value of 0 counts as nothing saved.
            if (m_LangIDBak != 0)
            {
                ((CommonApiBase)Connection.api).ContentLanguage = m_LangIDBak;
            }
        }
        #endregion Content Language

        #region utitlity methods

        /// <summary>
        /// Sets QuickLink in lowercase letter with modiflcation for rawsearchtype property
        /// </summary>
        /// <param name="QuickLink">QuickLink string</param>
        private string filterQuickLink(string QuickLink)
        {
            // The whole link is lowercased, and then a searchtype query parameter is renamed to
            // rawsearchtype, with the '?' form checked first. For example,
            // '/p.aspx?id=1&SearchType=x' becomes '/p.aspx?id=1&rawsearchtype=x'.
            string FilteredQuickLink = QuickLink.ToLower();
            if (FilteredQuickLink.IndexOf("?searchtype=") >= 0)
                FilteredQuickLink = FilteredQuickLink.Replace("?searchtype=", "?rawsearchtype=");
            else if (FilteredQuickLink.IndexOf("&searchtype=") >= 0)
                FilteredQuickLink = FilteredQuickLink.Replace("&searchtype=", "&rawsearchtype=");
            return FilteredQuickLink;
        }

        /// <summary>
        /// Returns a link for a library item or a content item.
        /// </summary>
        private string GetLink(int contentType, long contentId, int contentLanguage, bool isLibraryItem, long folderId)
        {
            string Link = "";
            if (isLibraryItem)
            {
                // Library items link to the library view when library data exists for the content
                // ID, and otherwise fall back to the content view.
                LibraryData DC = Connection.GetLibraryDataByContentID(contentId);
                if (DC != null)
                    Link = _appPath + "library.aspx?action=ViewLibraryItem&id=" + DC.Id + "&parent_id=" + DC.ParentId + "&folder=" + DC.ParentId + "&backpage=history";
                else
                    Link = _appPath + "content.aspx?action=View" + "&LangType=" + contentLanguage + "&id=" + contentId + "&backpage=history";
            }
            else
            {
                // Forms open the form view, discussion topics open the folder's category view with
                // ContType=13, and everything else opens the content view. All links start at the
                // application path.
                if (contentType == (int)(ContentType.Forms))       // Is a form.
                {
                    Link = _appPath + "cmsform.aspx?action=ViewForm" + "&LangType=" + contentLanguage + "&form_id=" + contentId + "&backpage=history";
                }
                else if (contentType == (int)(ContentType.Topic))     // Is a discussion forum
                {
                    Link = _appPath + "content.aspx?id=" + folderId.ToString() + "&action=ViewContentByCategory&LangType=" + contentLanguage.ToString() + "&ContType=13&contentid=" + contentId.ToString();
                }
                else // Is content.
                {
                    Link = _appPath + "content.aspx?action=View" + "&LangType=" + contentLanguage + "&id=" + contentId + "&backpage=history";
                }
            }

            return (Link);
        }

       
        /// <summary>
        ///Check whether the advanced search is enable or not. If it is enable do the selected records maintainance.
        /// </summary>
        private bool CheckAdvanced()
        {
                // Returns true only inside a client callback whose __CALLBACKPARAM, parsed as a
                // query string, has ecmsearchmode=advanced.
                if (HttpContext.Current != null && HttpContext.Current.Request != null && HttpContext.Current.Request.Form != null && HttpContext.Current.Request.Form["__CALLBACKID"] != null && HttpContext.Current.Request.Form["__CALLBACKID"] != "")
                {
                    NameValueCollection PostBackData = new NameValueCollection();                    
                    PostBackData = System.Web.HttpUtility.ParseQueryString(HttpContext.Current.Request.Form["__CALLBACKPARAM"]);
                    if (PostBackData["ecmsearchmode"] == "advanced")
                    {
                        return true;
                    }
                }
            return false;
        }

        /// <summary>
        /// Converts each table row into a SearchResponseData entry for CreateXml, but only in
        /// custom XSLT mode.
        /// </summary>
        private void MakeSearchResponseData()
        {
            Jallavik.Cms.WebSearch.SearchData.SearchResponseData searchResponseData = new Jallavik.Cms.WebSearch.SearchData.SearchResponseData();

            string summary;
            string link;
            string justLink;
            if (_customXslt)
            {
                _searchResponseList = new List<Jallavik.Cms.WebSearch.SearchData.SearchResponseData>();
                for (int i = 0; i < _table.Rows.Count; i++)
                {
                    // Rows without a ContentID64 are skipped, as in the render loop.
                    if (false == Convert.IsDBNull(_table.Rows[i]["ContentID64"]))
                    {
                        int contType = (int)_table.Rows[i]["ContentType"];
                        link = "";
                        justLink = "";
                        summary = "";

                        // Only the bare URL that FormatQuicklick returns in justLink is stored, as
                        // QuickLink.
                        FormatQuicklick(i, ref link, ref justLink, ref summary);
                        // FilePath is the lowercased physical path with the site root replaced by
                        // '/', backslashes turned into slashes and '.txt' removed. For example,
                        // '<root>\docs\a.pdf.txt' becomes '/docs/a.pdf'.
                        searchResponseData.FilePath = _table.Rows[i]["Path"].ToString().ToLower().Replace(this.Page.Server.MapPath("/").ToLower(), "/").Replace("\\", "/").Replace(".txt", "");
                        searchResponseData.ContentID = (long)_table.Rows[i]["ContentID64"];
                        searchResponseData.ContentLanguage = (int)_table.Rows[i]["ContentLanguage"];                        
                        searchResponseData.ContentType = (int)_table.Rows[i]["ContentType"];
                        searchResponseData.FolderID = (long)_table.Rows[i]["FolderID64"];
                        if (false == Convert.IsDBNull(_table.Rows[i]["DocLastAuthor"]))
                        {
                            searchResponseData.LastAuthor = _table.Rows[i]["DocLastAuthor"].ToString();
                        }
                        // CMSSize must hold a boxed Int32; it is unboxed as an int and then
                        // widened to long, and any other boxed type makes the cast throw.
                        searchResponseData.Size = (long)(Int32)_table.Rows[i]["CMSSize"];
                        if (false == Convert.IsDBNull(_table.Rows[i]["EDescription"]))
                        {
                            searchResponseData.Summary = (string)_table.Rows[i]["EDescription"];
                        }
                        if (false == Convert.IsDBNull(_table.Rows[i]["DocTitle"]))
                        {
                            searchResponseData.Title = (string)_table.Rows[i]["DocTitle"];
                        }
                        if (false == Convert.IsDBNull(_table.Rows[i]["TaxCategory"]))
                        {
                            searchResponseData.Category = _table.Rows[i]["TaxCategory"].ToString();
                        }
                        searchResponseData.QuickLink = justLink;
                        if (false == Convert.IsDBNull(_table.Rows[i]["Characterization"]))
                        {
                            // Discussion and blog-comment rows pass true to GetDisplaySummary;
                            // other rows pass false.
                            if ((int)ContentType.Discussion == contType || (int)ContentType.BlogComment == contType)
                            {
                               searchResponseData.Characterization = GetDisplaySummary((string)_table.Rows[i]["Characterization"], i, true);
                            }
                            else
                            {
                                searchResponseData.Characterization = GetDisplaySummary((string)_table.Rows[i]["Characterization"], i, false);
                            }
                        }

                        // The date columns are cast directly, so they must hold DateTime values
                        // and not DBNull.
                        searchResponseData.DateCreated = (DateTime)_table.Rows[i]["DateCreated"];
                        searchResponseData.DateModified = (DateTime)_table.Rows[i]["DateModified"];
                        searchResponseData.ImageIcon = GetImageForFile(_table.Rows[i]["FileName"].ToString(), searchResponseData.ContentType, _table.Rows[i]["Path"].ToString().ToLower());
                        _searchResponseList.Add(searchResponseData);
                        // A new object is created for the next row, so each list entry is a
                        // separate instance.
                        searchResponseData = new Jallavik.Cms.WebSearch.SearchData.SearchResponseData();
                    }
                }
            }
        }

        private string GenerateAssetLink(string assetDir, string qLink)
        {
            // Absolute URLs, recognized by '://', are returned unchanged. Relative image paths get
            // the asset directory prefix. Other relative paths also get that prefix, except that
            // the site path is used when the redirector is on and the extension equals its managed
            // extension.
            string s = qLink;
            if ((qLink.IndexOf("://") == -1))
            {
                if (IsImage(System.IO.Path.GetExtension(qLink)))
                {
                    s = assetDir + qLink;
                }
                else if (IsRedirectorOn() && (RedirectorExt().ToLower() == System.IO.Path.GetExtension(qLink).ToLower()))
                {
                    s = _sitePath + qLink;
                }
                else
                {
                    s = assetDir + qLink;
                }
            }
            return s;
        }
        /// <summary>
        /// Get search results using SearchProvider for incoming Postback.
        /// </summary>
        private void ReadAll()
        {            
            try
            {
                // Runs only outside design time, and only for a postback as CheckForPostback
                // defines it.
                if (DesignTime == false)
                {                    
                    bool isPostBack = false;

                    // Try to see if is post.
                    try
                    {
                        isPostBack = CheckForPostback();
                    }
                    catch (Exception)
                    {
                        isPostBack = false;
                    }
                    if (isPostBack)
                    {
                        NameValueCollection PostBackData = new NameValueCollection();

                        PostBackData = System.Web.HttpContext.Current.Request.Form;

                        // An empty ecmsearchtext with a posted keyword field means a basic search.
                        // The posted starting folder replaces FolderID only when it is positive,
                        // and then page 1 is searched.
                        if (PostBackData["ecmsearchtext"] == "" && PostBackData["ecmBasicKeywords"] != null)
                        {
                            if (PostBackData["ecmstartingfolder"] != null)
                            {
                                long folderId = System.Convert.ToInt64(PostBackData["ecmstartingfolder"]);
                                if (folderId > 0)
                                {
                                    FolderID = folderId;
                                }
                            }                            
                            DoSearch(1, PostBackData["ecmBasicKeywords"], PostBackData["ecmSearchForTypes"]);
                        }
                        else if (PostBackData["ecmsearchtext"] != "")
                        {
                            // Otherwise the hidden ecmsearchtext value is searched for page 1.
                            DoSearch(1, PostBackData["ecmsearchtext"], PostBackData["ecmSearchForTypes"]);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Failures, including a non-numeric starting folder, are stored in _Error instead
                // of being thrown.
                _Error = e.ToString();
            }
        }

        private bool CheckForPostback()
        {
            bool bIsPostBack = false;
            bool isPost = false;

            // Determines if this current request, is a post-back to the page.            
            try
            {
                // A request counts as a post when ASP.NET reports a postback or the form has an
                // ecmBasicKeywords key. If __ekSearchPost is present, it must equal '1'; if it is
                // absent, any post qualifies. Any exception yields false.
                if (this.Page.IsPostBack)
                {
                    isPost = true;
                }
                else if (this.Page.Request.Form.HasKeys() == true && this.Page.Request.Form["ecmBasicKeywords"] != null)
                {
                    isPost = true;
                }

                if (isPost == true)
                {
                    if (this.Page.Request.Form["__ekSearchPost"] != null)
                    {
                        if (this.Page.Request.Form["__ekSearchPost"].ToString() == "1")
                        {
                            bIsPostBack = true;
                        }
                    }
                    else
                    {
                        bIsPostBack = true;
                    }                    
                }
            }
            catch (Exception)
            {
                bIsPostBack = false;
            }
            return (bIsPostBack);
        }

        private string StripHtmlTags(string inText)
        {
            // Removes each '<' together with everything up to the nearest '>', across newlines.
            // For example, 'a <b>x</b> c' becomes 'a x c'. A '<' with no later '>' stays.
            return Regex.Replace(inText, "<(.|\\n)*?>", string.Empty);
        }

        /// <summary>
        /// This method will limit a passed in Text to certain No. of characters, and add 
        /// appropriate [...] if the text is truncated.
        /// f-->fully supported option
        /// </summary>
        private string LimitStringLength(string inText, int maxChars, bool enableElipsis)
        {
            // Truncates the visible text to maxChars while keeping every tag. The input is split
            // into chunks: the text before the first '<' as one piece, then each tag, then the
            // words after that tag, each carrying its leading space.
            StringBuilder str = new StringBuilder();
            ArrayList chunks = new ArrayList();

            string strFinal = "";
            bool bTruncated = false;
            int i;
            int nLocLeft;
            int nAdded = 0;

            // A maxChars of zero or less returns the input unchanged.
            if (maxChars > 0)
            {
                // add the split chars first
                string[] tmp = inText.Split('<');
                // For '<b>Hi</b> there friend' the chunks are '', '<b>', 'Hi', '</b>', ' there'
                // and ' friend'.
                for (i = 0; i <= tmp.GetUpperBound(0); i++)
                {
                    string ss = tmp[i] as string;
                    if (i > 0)
                    {
                        // A piece with no '>', meaning an unclosed '<', produces no chunk, so its
                        // text is left out of the result.
                        int nRight = ss.IndexOf(">");
                        if (-1 < nRight)
                        {
                            // add the "<" back, since we split these
                            chunks.Add("<" + ss.Substring(0, nRight + 1));
                            // if something left add it
                            if (0 < ss.Length)
                            {
                                // add the middle and end
                                string[] split = ss.Substring(nRight + 1).Split(' ');
                                // if something add (sanity value = 0)
                                if (0 < split[0].Length)
                                {
                                    chunks.Add(split[0]);
                                }
                                // then re-add the split's
                                for (nLocLeft = 1; nLocLeft <= split.GetUpperBound(0); nLocLeft++)
                                {
                                    // re add the " "
                                    chunks.Add(" " + split[nLocLeft]);
                                }
                            }
                        }
                    }
                    else
                    {
                        // Text before the first tag stays one chunk and is not split into words,
                        // so untagged input is cut mid-word: 'Hello world' with a limit of 5
                        // becomes 'Hello...'.
                        chunks.Add(ss);
                    }
                }

                // now start collabsing them for figure out
                for (i = 0; i < chunks.Count; i++)
                {
                    // get the temp as string, since some string functions can't use the direct
                    string temp = chunks[i] as string;
                    // skip looking at chars that are part of a big block '<.+>'
                    if (-1 < temp.IndexOf("<"))
                    {
                        str.Append(temp);
                    }
                    else if (bTruncated == false)
                    {
                        // check if we are done
                        if ((nAdded + temp.Length) < maxChars)
                        {
                            // A chunk is taken whole only while the running count stays strictly
                            // below maxChars. With a limit of 8, 'Hi' brings the count to 2;
                            // adding ' there' (6) would reach 8, so truncation starts there. The
                            // result is '<b>Hi</b>...', because tags are still appended after the
                            // cut.
                            str.Append(temp);
                            nAdded += temp.Length;
                        }
                        else
                        {
                            // we are done
                            bTruncated = true;
                            // gap the bit off the end as allowed
                            if (nAdded < maxChars)
                            {
                                // Only the first chunk that does not fit can contribute a partial
                                // piece, and only when it is longer than the space left. In the
                                // example ' there' is exactly 6 with 6 left, so nothing of it is
                                // added.
                                if ((temp.Length) > maxChars - nAdded)
                                {
                                    // order of these args to SubString() are start and length.  
                                    str.Append(temp.Substring(0, maxChars - nAdded));
                                }
                            }
                        }
                    }
                }
                // going to cut off of the end, so add the ...
                if (bTruncated && enableElipsis)
                {
                    // The ellipsis is added only when something was cut and the caller asked for
                    // it.
                    str.Append("...");
                }
                strFinal = str.ToString();
            }
            else
            {
                // we will just take the whole thing...,not removal on something
                strFinal = inText;
            }
            str = null;
            return (strFinal);
        }
        /// <summary>
        /// Register CSS.
        /// </summary>
        private void AddCssLink()
        {
            HtmlLink css = new HtmlLink();
            if (m_Stylesheet != string.Empty)
            {
                // An explicit stylesheet is resolved to a client URL and registered under a key
                // made by replacing '/', '\', ':' and '?' with '_'. For example, '/css/s.css'
                // gives the key '_css_s.css'.
                string sStyle = this.ResolveUrl(m_Stylesheet);
                string sKey = sStyle.Replace("/", "_").Replace("\\", "_").Replace(":", "_").Replace("?", "_");
                RegisterStylesheet(sStyle, sKey);
            }
            else
            {
                RegisterStylesheet(Cms.API.Css.ManagedStyleSheet.Search);
            }
            // The tree-view stylesheet is added whenever categories are shown.
            if (ShowCategories == true)
            {
                RegisterStylesheet(Cms.API.Css.ManagedStyleSheet.TreeView);
            }
        }


        /// <summary>
        /// Turns the advanced filter pairs into search expressions, and extends cacheKey with a
        /// readable form of each filter; RaiseCallbackEvent passes its search text as cacheKey.
        /// Posted keys containing ecm_MT hold the property name, and the matching value sits under
        /// the same key with MT replaced by MV. Blank values are ignored.
        /// </summary>
        private void MakePropertyValSearch(NameValueCollection PostBackData, ref string cacheKey)
        {
            // Filters left from an earlier call on this instance are discarded first.
            advancedUIQueries = null; 

            string metaText;
            string metaValue;
            string MetaMetaId;

            long lMetaValue;

            Expression recExpression = null;

            foreach (string PostBackKeyName in PostBackData.AllKeys)
            {
                if (PostBackKeyName.IndexOf("ecm_MT") >= 0)
                {
                    metaText = PostBackData[PostBackKeyName];
                    // For example, 'ecm_MT3' is paired with 'ecm_MV3'; every 'MT' in the key is
                    // replaced.
                    MetaMetaId = PostBackKeyName.Replace("MT", "MV");
                    metaValue = PostBackData[MetaMetaId];

                    if (metaValue.Trim() != "")
                    {
                        switch (metaText)
                        {
                            case "@datecreatedA":
                                // The format hint text is treated as no value.
                                if (metaValue != "Format:YYYY/MM/DD")
                                {
                                    DateTime dateCreatedA;
                                    // A failed parse leaves DateTime.MinValue, whose ToFileTime
                                    // throws; the -1 marker then skips the expression. The cache
                                    // key still receives the -1.
                                    DateTime.TryParse(metaValue, out dateCreatedA);
                                    long lDateCreatedA = -1;
                                    
                                    try
                                    {
                                        lDateCreatedA = dateCreatedA.ToFileTime();
                                    }
                                    catch
                                    {
                                        lDateCreatedA = -1;
                                    }

                                    if (lDateCreatedA != -1)
                                    {
                                        // Without an operator, the 'A' date fields mean on or
                                        // after and the 'B' fields mean on or before; with an
                                        // operator, the filter becomes an equality test. Each call
                                        // to CheckOperatorExists may rewrite metaValue by
                                        // reference.
                                        if (!CheckOperatorExists(ref metaValue))
                                            recExpression = new GreaterThanOrEqualsExpression(SearchContentProperty.DateCreated, dateCreatedA);
                                        else
                                            recExpression = new EqualsExpression(SearchContentProperty.DateCreated, dateCreatedA);
                                        // Each new expression is combined with the earlier ones by
                                        // &.
                                        advancedUIQueries = (advancedUIQueries == null) ? recExpression : advancedUIQueries & recExpression;
                                    }

                                    // The first filter starts the key, for example 'DateCreated>'
                                    // followed by the file time; later filters are appended as '
                                    // AND ( ... ) '. The key uses '>' and '<' even though the
                                    // expressions are inclusive.
                                    if (cacheKey == "")
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            cacheKey = SearchContentProperty.DateCreated.ToString() + ">" + lDateCreatedA + " ";
                                        else
                                            cacheKey = SearchContentProperty.DateCreated.ToString() + "=" + lDateCreatedA + " ";
                                    }
                                    else
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            cacheKey += " AND ( " + SearchContentProperty.DateCreated.ToString() + ">" + lDateCreatedA + " ) ";
                                        else
                                            cacheKey += " AND ( " + SearchContentProperty.DateCreated.ToString() + "=" + lDateCreatedA + " ) ";
                                    }
                                }
                                break;

                            case "@datecreatedB":
                                if (metaValue != "Format:YYYY/MM/DD")
                                {
                                    DateTime dateCreatedB;
                                    DateTime.TryParse(metaValue, out dateCreatedB);

                                    long lDateCreatedB = -1;
                                    try
                                    {
                                        lDateCreatedB = dateCreatedB.ToFileTime();
                                    }
                                    catch
                                    {
                                        lDateCreatedB = -1;
                                    }

                                    if (lDateCreatedB != -1)
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            recExpression = new LessThanOrEqualsExpression(SearchContentProperty.DateCreated, dateCreatedB);
                                        else
                                            recExpression = new EqualsExpression(SearchContentProperty.DateCreated, dateCreatedB);
                                        advancedUIQueries = (advancedUIQueries == null) ? recExpression : advancedUIQueries & recExpression;
                                    }

                                    if (cacheKey == "")
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            cacheKey = SearchContentProperty.DateCreated.ToString() + "<" + lDateCreatedB + " ";
                                        else
                                            cacheKey = SearchContentProperty.DateCreated.ToString() + "=" + lDateCreatedB + " ";
                                    }
                                    else
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            cacheKey += " AND ( " + SearchContentProperty.DateCreated.ToString() + "<" + lDateCreatedB + " ) ";
                                        else
                                            cacheKey += " AND ( " + SearchContentProperty.DateCreated.ToString() + "=" + lDateCreatedB + " ) ";

                                    }
                                }
                                break;

                            case "@datemodifiedA":
                                if (metaValue != "Format:YYYY/MM/DD")
                                {
                                    DateTime dateModifiedA;
                                    DateTime.TryParse(metaValue, out dateModifiedA);
                                    long lDateModifiedA = -1;
                                    try
                                    {
                                        lDateModifiedA = dateModifiedA.ToFileTime();
                                    }
                                    catch
                                    {
                                        lDateModifiedA = -1;
                                    }

                                    if (lDateModifiedA != -1)
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            recExpression = new GreaterThanOrEqualsExpression(SearchContentProperty.DateModified, dateModifiedA);
                                        else
                                            recExpression = new EqualsExpression(SearchContentProperty.DateModified, dateModifiedA);
                                        advancedUIQueries = (advancedUIQueries == null) ? recExpression : advancedUIQueries & recExpression;
                                    }

                                    if (cacheKey == "")
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            cacheKey = SearchContentProperty.DateModified.ToString() + ">" + lDateModifiedA + " ";
                                        else
                                            cacheKey = SearchContentProperty.DateModified.ToString() + "=" + lDateModifiedA + " ";
                                    }
                                    else
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            cacheKey += " AND ( " + SearchContentProperty.DateModified.ToString() + ">" + lDateModifiedA + " ) ";
                                        else
                                            cacheKey += " AND ( " + SearchContentProperty.DateModified.ToString() + "=" + lDateModifiedA + " ) ";
                                    }
                                }
                                break;

                            case "@datemodifiedB":
                                if (metaValue != "Format:YYYY/MM/DD")
                                {
                                    DateTime dateModifiedB;
                                    DateTime.TryParse(metaValue, out dateModifiedB);
                                    long lDateModifiedB = -1;
                                    try
                                    {
                                        lDateModifiedB = dateModifiedB.ToFileTime();
                                    }
                                    catch
                                    {
                                        lDateModifiedB = -1;
                                    }

                                    if (lDateModifiedB != -1)
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            recExpression = new LessThanOrEqualsExpression(SearchContentProperty.DateModified, dateModifiedB);
                                        else
                                            recExpression = new EqualsExpression(SearchContentProperty.DateModified, dateModifiedB);
                                        advancedUIQueries = (advancedUIQueries == null) ? recExpression : advancedUIQueries & recExpression;
                                    }

                                    if (cacheKey == "")
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            cacheKey = SearchContentProperty.DateModified.ToString() + "<" + lDateModifiedB + " ";
                                        else
                                            cacheKey = SearchContentProperty.DateModified.ToString() + "=" + lDateModifiedB + " ";
                                    }
                                    else
                                    {
                                        if (!CheckOperatorExists(ref metaValue))
                                            cacheKey += " AND ( " + SearchContentProperty.DateModified.ToString() + "<" + lDateModifiedB + " ) ";
                                        else
                                            cacheKey += " AND ( " + SearchContentProperty.DateModified.ToString() + "=" + lDateModifiedB + " ) ";
                                    }
                                }
                                break;

                            case "@cmssize":
                                // The size must parse as a whole number as typed. A value such as
                                // '10K' fails here, leaves lMetaValue at 0 and adds no expression,
                                // but the key is still extended below.
                                if (long.TryParse(metaValue, out lMetaValue))
                                {
                                    if (!CheckOperatorExists(ref metaValue))
                                        recExpression = new GreaterThanOrEqualsExpression(SearchContentProperty.Size, lMetaValue);
                                    else
                                        recExpression = new EqualsExpression(SearchContentProperty.Size, lMetaValue);
                                    advancedUIQueries = (advancedUIQueries == null) ? recExpression : advancedUIQueries & recExpression;
                                }

                                // The first size filter writes lMetaValue into the key; later size
                                // filters write the rewritten metaValue text.
                                if (cacheKey == "")
                                {
                                    if (!CheckOperatorExists(ref metaValue))
                                        cacheKey = SearchContentProperty.Size.ToString() + ">" + lMetaValue + " ";
                                    else
                                        cacheKey = SearchContentProperty.Size.ToString() + "=" + lMetaValue + " ";
                                }
                                else
                                {
                                    if (!CheckOperatorExists(ref metaValue))
                                        cacheKey += " AND ( " + SearchContentProperty.Size.ToString() + ">" + metaValue + " ) ";
                                    else
                                        cacheKey += " AND ( " + SearchContentProperty.Size.ToString() + "=" + metaValue + " ) ";
                                }
                                break;

                            case "@docauthor":
                                // An author value containing '*' becomes a starts-with keyword
                                // match; anything else becomes a contains match. The key uses the
                                // form 'Author:value'.
                                if (metaValue.Contains("*"))
                                    recExpression = new KeywordExpression(SearchContentProperty.Author, metaValue, KeywordMode.SearchStartsWith);
                                else
                                    recExpression = new ContainsExpression(SearchContentProperty.Author, metaValue);
                                advancedUIQueries = (advancedUIQueries == null) ? recExpression : advancedUIQueries & recExpression;

                                if (cacheKey == "")
                                    cacheKey = " " + SearchContentProperty.Author.ToString() + ":" + metaValue + " ";
                                else
                                    cacheKey += " AND ( " + SearchContentProperty.Author.ToString() + ":" + metaValue + " ) ";
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Looks for the first operator from CiQuery.operators inside propVal. If one is found,
        /// quotes are removed, the text after the operator becomes the value with a K suffix turned
        /// into bytes, and propVal is rebuilt as the part through the operator, a space and that
        /// value; true is returned. Otherwise quotes are removed, the K conversion is tried on the
        /// whole value, and false is returned.
        /// </summary>
        private bool CheckOperatorExists(ref string propVal)
        {
            int val = 0;
            bool isValueCheck = false;
            string FinalVal;
            for (int i = 0; i < CiQuery.operators.Length; i++)
            {
                int index = propVal.IndexOf(CiQuery.operators[i]);
                if (index >= 0)
                {
                    propVal = propVal.Replace("\"", "");
                    FinalVal = propVal.Substring(index + CiQuery.operators[i].Length);
                    // In this branch the K and k letters are removed even when the rest does not
                    // parse. '10K' becomes 10240, because K counts as 1024.
                    if (FinalVal.IndexOf("K", 0, StringComparison.InvariantCultureIgnoreCase) >= 0)
                    {
                        FinalVal = FinalVal.Replace("K", "");
                        FinalVal = FinalVal.Replace("k", "");
                        if (Int32.TryParse(FinalVal, out val))
                        {
                            val = val * 1024;
                            FinalVal = val.ToString();
                        }
                    }
                    isValueCheck = true;
                    propVal = propVal.Substring(0, index + CiQuery.operators[i].Length) + " " + FinalVal;
                    // The operator is kept and the value follows after one space, so an operator
                    // followed by '2K' ends up as that operator, a space and '2048'.
                    return true;
                }
            }
            if (!isValueCheck)
            {
                propVal = propVal.Replace("\"", "");
                // Without an operator, the value changes only when it parses after K and k are
                // dropped: '4k' becomes '4096', while 'abcK' stays as it is.
                if (propVal.IndexOf("K", 0, StringComparison.InvariantCultureIgnoreCase) >= 0)
                {
                    if (Int32.TryParse(propVal.Replace("K", "").Replace("k", ""), out val))
                    {
                        val = val * 1024;
                        propVal = val.ToString();
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// This method will do the search using search provider, using the provide input value.
        /// </summary>
        /// <param name="currentPage">Search result current page index.</param>
        /// <param name="searchText">String to search on.</param>
        /// <param name="searchFor">What to search for possible values (content, library, all, forums)</param>
        /// <returns>Number of records searched</returns>
        private int DoSearch(int currentPage, string searchText, string searchFor)
        {
            // Runs one search for the given page and text, leaves the results in _table,
            // m_suggestedResultTable, _resultCount and TimeTaken, and returns the total. It
            // searches only when the text is non-empty or advanced filters exist. Any exception
            // sets the count to 0, stores the exception text in _Error and logs it.
            try
            {
                NameValueCollection PostBackData = new NameValueCollection();

                PostBackData = System.Web.HttpContext.Current.Request.Form;
                SearchText = searchText;
                // A null searchText throws here and is caught below, giving a count of 0.
                if (SearchText.Length > 0 || advancedUIQueries != null)
                {
                    _searchFor = searchFor;
                    // The raw search text is the cache key for the total count. A cached total is
                    // loaded first and is overwritten once the search returns.
                    string cacheKeyForResultCount = searchText;
                    if (Context.Cache[cacheKeyForResultCount] != null)
                    {
                        _resultCount = (int)Context.Cache[cacheKeyForResultCount];
                    }
                    Int64 currentUserID = 0;
                    
                    // The request runs as the current user, taken from the API's request
                    // information.
                    currentUserID = ((CommonApiBase)Connection.api).RequestInformationRef.UserId;
                    DateTime dt = DateTime.UtcNow;
                    SearchData.ProviderSearchData requestData = new SearchData.ProviderSearchData();
                    requestData.CurrentPage = currentPage;
                    requestData.FolderId = FolderID;
                    requestData.LanguageId = LanguageID;
                    requestData.SearchText = searchText;
                    requestData.UserId = currentUserID;
                    requestData.Recursive = Recursive;
                    if (CustomOrderBy == "")
                        requestData.OrderBy = (WebSearchOrder)OrderBy;
                    else
                        requestData.CustomOrderBy = CustomOrderBy;
                    requestData.IsInWorkarea = IsInWorkArea;
                    requestData.CustomDirs = CustomSearch;
                    requestData.MultipleFolders = MultipleFolders;
                    // 'Ascending' (any case) or 'asc' gives ASC. Everything else, including the
                    // default 'Descending', gives DESC.
                    if (OrderDirection.ToLower() == ((WebSearchOrderByDirection)WebSearchOrderByDirection.Ascending).ToString().ToLower() ||
                        OrderDirection.ToLower() == "asc")
                    {
                        requestData.OrderDirection = "ASC";
                    }
                    else
                    {
                        requestData.OrderDirection = "DESC";
                    }

                    requestData.PageSize = ResultsPageSize;
                    if (Jallavik.Cms.WebSearch.Manager.Provider.PageSize != ResultsPageSize)
                    {
                        requestData.PageSize = ResultsPageSize;
                    }

                    // all leaves the request's SearchFor as it was created; any specific type is
                    // sent.
                    if (_desSearchFor != SearchDocumentType.all)
                    {
                        requestData.SearchFor = _desSearchFor;
                    }

                    // Only the PageBuilder basic type changes the kind of object searched.
                    if (BasicSearchType == BasicSearchTypes.PageBuilder)
                    {
                        requestData.SearchObjectType = SearchData.SearchForType.PageBuilder;
                    }

                    if (ShowSuggestedResults == true)
                    {
                        requestData.IncludeSuggestedResults = true;
                        m_suggestedResultTable = new System.Data.DataTable();
                    }
                    else
                    {
                        requestData.IncludeSuggestedResults = false;
                        m_suggestedResultTable = null;
                    }

                    if (SearchSynonyms == true)
                    {
                        requestData.SearchSynonyms = true;
                    }
                    else
                    {
                        requestData.SearchSynonyms = false;
                    }    

                    // Categories are fetched only when both flags are true. A failure there is
                    // logged, and the search continues without a tree.
                    if (ShowCategories == true && ShowSearchBoxAlways == true)
                    {
                        requestData.Category = _searchCategories;
                        try
                        {
                            TaxCategories = Jallavik.Cms.WebSearch.Manager.Provider.SearchForCategories(requestData, HttpContext.Current);
                            // The returned categories become tree XML with the current selection
                            // marked, and then tree markup that uses the taxonomy search handler.
                            _categoryXml = Utils.GetTaxonomyTreeXml(TaxCategories, _searchCategories);
                            _categoryXml = MakeTreeViewMarkUp(_categoryXml, _taxonomySrchHandler, false);
                        }
                        catch (Exception ex)
                        {
                            EkException.LogException(ex);
                        }
                    }                    

                    // The selected categories are sent whether or not the tree was built.
                    requestData.Category = _searchCategories;
                       
                    if (ShowSuggestedResults == true)
                    {
                        requestData.IncludeSuggestedResults = true;
                        m_suggestedResultTable = new System.Data.DataTable();
                    }
                    else
                    {
                        requestData.IncludeSuggestedResults = false;
                        m_suggestedResultTable = null;
                    }

                    if (SearchSynonyms == true)
                    {
                        requestData.SearchSynonyms = true;
                    }
                    else
                    {
                        requestData.SearchSynonyms = false;
                    }    
                    
                    requestData.EnablePaging = true;
                    requestData.GroupBy = "";
                    requestData.SearchText = searchText;
                    if (TaxonomyOperator == SearchData.TaxCategoryOperator.or)
                    {
                        requestData.TaxOperator = SearchData.TaxonomyOperator.or;
                    }
                    else
                    {
                        requestData.TaxOperator = SearchData.TaxonomyOperator.and;
                    }
                    if (OrderDirection.ToLower() == ((WebSearchOrderByDirection)WebSearchOrderByDirection.Ascending).ToString().ToLower() ||
                        OrderDirection.ToLower() == "asc")
                    {
                        requestData.OrderDirection = "ASC";
                    }
                    else
                    {
                        requestData.OrderDirection = "DESC";
                    }
                    if (CustomOrderBy == "")
                        requestData.OrderBy = (WebSearchOrder)OrderBy;
                    else
                        requestData.CustomOrderBy = CustomOrderBy;

                    // SearchConverter builds keyword criteria from the request plus any advanced
                    // filter expressions. The search manager runs them, and the converter turns
                    // the response back into the two tables the rendering code reads.
                    SearchConverter sc = new SearchConverter();
                    KeywordSearchCriteria searchCriteria = sc.Convert(requestData, advancedUIQueries);
                    Jallavik.Cms.Search.SearchResponseData searchResponseData = Jallavik.Cms.ObjectFactory.GetSearchManager().Search(searchCriteria);
                    _table = sc.ConvertDataTable(searchResponseData, SearchData.SearchForType.Content);
                    m_suggestedResultTable = sc.ConvertSuggestResultsDataTable(searchResponseData.SuggestedResults);
                    
                    // This is the total across all pages, not the number of rows on this page.
                    _resultCount = searchResponseData.PagingInfo.TotalRecords;

                    TimeTaken = (DateTime.UtcNow - dt).TotalSeconds;
                    // The count is added only when the key is absent, with a five-minute span
                    // passed to Add.
                    if (Context.Cache[cacheKeyForResultCount] == null)
                    {
                        Context.Cache.Add(cacheKeyForResultCount, _resultCount, new TimeSpan(0, 5, 0));
                    }
                }
            }
            catch (Exception e)
            {
                _resultCount = 0;
                _Error = e.ToString();
                EkException.LogException(e, EventLogEntryType.Error);
            }
            // After a failure this returns 0.
            return (_resultCount);
        }
        /// <summary>
        /// This method will do the search using search provider, using the provide input value.
        /// </summary>
        /// <param name="request">Search request data</param>
        /// <returns>Number of records searched</returns>
        private int DoSearch(SearchData.SearchRequestData request)
        {
            // Variant used by LoadSearch. It starts from a caller-built request, overlays the
            // control's settings, searches when there is text or there are metadata names, and
            // fills the same fields as the other overload. Exceptions set the count to 0 and store
            // the exception text in _Error, without logging.
            try
            {
                // SearchText keeps the backslash-doubled text, which is also what the provider
                // receives below, while the cache key uses the original request text.
                SearchText = EncodeJavascriptString(request.SearchText);
                if (SearchText.Length > 0 || request.MetaDataNameList.Length > 0)
                {
                    string cacheKeyForResultCount = request.SearchText;
                    if (Context.Cache[cacheKeyForResultCount] != null)
                    {
                        _resultCount = (int)Context.Cache[cacheKeyForResultCount];
                    }
                    Int64 currentUserID = 0;

                    currentUserID = ((CommonApiBase)Connection.api).RequestInformationRef.UserId;
                    DateTime dt = DateTime.UtcNow;
                    request.UserId = currentUserID;
                    // The control's folder wins only when it is not the root; with FolderID 0 the
                    // request keeps its own folder.
                    if (request.FolderID != FolderID && FolderID != 0)
                        request.FolderID = FolderID;
                    // The control can only turn recursion off. A non-recursive control makes the
                    // request non-recursive, and a recursive control leaves the request alone.
                    if (request.Recursive != Recursive && !Recursive)
                        request.Recursive = Recursive;
                    if (_desSearchFor != SearchDocumentType.all)
                    {
                        request.SearchFor = _desSearchFor;
                    } 

                    // The request always takes the control's page size, which LoadSearch has just
                    // set.
                    request.PageSize = ResultsPageSize;

                    // Folder lists flow both ways: a non-empty control list overrides the
                    // request's, and an empty control list takes the request's.
                    if (MultipleFolders.Length > 0)
                        request.MultipleFolders = MultipleFolders;
                    else if (request.MultipleFolders.Length > 0)
                        MultipleFolders = request.MultipleFolders;

                    // Unlike the other overload, a failed category lookup here is not caught
                    // locally, so it ends the whole search with a count of 0.
                    if (ShowCategories == true && ShowSearchBoxAlways == true)
                    {
                        request.Category = _searchCategories;
                        TaxCategories = Jallavik.Cms.WebSearch.Manager.Provider.SearchForCategories(request, HttpContext.Current);
                        _categoryXml = Utils.GetTaxonomyTreeXml(TaxCategories, _searchCategories);
                        _categoryXml = MakeTreeViewMarkUp(_categoryXml, _taxonomySrchHandler, _postbackSearch);
                    }

                    if (ShowSuggestedResults == true)
                    {
                        request.IncludeSuggestedResults = true;
                        m_suggestedResultTable = new System.Data.DataTable();
                    }
                    else
                    {
                        request.IncludeSuggestedResults = false;
                        m_suggestedResultTable = null;
                    }

                    if (SearchSynonyms == true)
                    {
                        request.SearchSynonyms = true;
                    }
                    else
                    {
                        request.SearchSynonyms = false;
                    }    

                    request.EnablePaging = true;
                    request.GroupBy = "";
                    request.SearchText = SearchText;
                    if (TaxonomyOperator == SearchData.TaxCategoryOperator.or)
                    {
                        request.TaxOperator = SearchData.TaxonomyOperator.or;
                    }
                    else
                    {
                        request.TaxOperator = SearchData.TaxonomyOperator.and;
                    }
                    SearchConverter sc = new SearchConverter();
                    KeywordSearchCriteria searchCriteria = sc.Convert(request);
                    Jallavik.Cms.Search.SearchResponseData searchResponseData = Jallavik.Cms.ObjectFactory.GetSearchManager().Search(searchCriteria);
                    _table = sc.ConvertDataTable(searchResponseData, SearchData.SearchForType.Content);
                    m_suggestedResultTable = sc.ConvertSuggestResultsDataTable(searchResponseData.SuggestedResults);
                    _resultCount = searchResponseData.PagingInfo.TotalRecords;
                    TimeTaken = (DateTime.UtcNow - dt).TotalSeconds;
                    if (Context.Cache[cacheKeyForResultCount] == null)
                    {
                        // Cached under the original request text, and only if absent.
                        Context.Cache.Add(cacheKeyForResultCount, _resultCount);
                    }
                }
            }
            catch (Exception e)
            {
                _resultCount = 0;
                _Error = e.ToString();
            }
            return (_resultCount);
        }

        /// <summary>
        /// Appends one result row formatted with the navigation, teaser or ordered list template.
        /// </summary>        
        private void MakeTemplateBasedDisplayText(StringBuilder _DisplayText, string link, string justLink, string strTarget, int rowIndex)
        {
            // Renders one row for the built-in templates. A template containing 'div' becomes a
            // list item with one formatted line per field, the teaser template adds a row to
            // _nonimgTeaserItems, and any other template is formatted with the title anchor,
            // summary and icon. The caller passes the attribute form of the link as link and the
            // bare URL as justLink.
            string strAltRowType = "";
            string strAltRowType2 = "";
            string s = "";
            string temp = "";
            string strImagePath = string.Empty;

            // link2 is a complete anchor on the bare URL, with the title as its text.
            string link2 = "<a href=\"" + justLink + "\">" + _table.Rows[rowIndex]["DocTitle"] + "</a>";
            int nContentType = (int)_table.Rows[rowIndex]["ContentType"];
            
            if (_searchTemplate.IndexOf("div") != -1)
            {
                _DisplayText.Append("<li>");

                // In list mode the template is formatted as name and value: {0} receives a field
                // name such as Title, Teaser or QuickLink, and {1} its value.
                _DisplayText.Append(string.Format(_searchTemplate, "Title",  _table.Rows[rowIndex]["DocTitle"]));
                if ((int)ContentType.Discussion == nContentType || (int)ContentType.BlogComment == nContentType)
                {
                    _DisplayText.Append(string.Format(_searchTemplate, "Teaser", Optional_StripHtmlTags(GetDisplaySummary(_resultSummary, rowIndex, true))));
                }
                else
                {
                    _DisplayText.Append(string.Format(_searchTemplate, "Teaser", Optional_StripHtmlTags(GetDisplaySummary(_resultSummary, rowIndex, false))));
                }
                
                _DisplayText.Append(string.Format(_searchTemplate, "QuickLink", justLink));
                _DisplayText.Append(string.Format(_searchTemplate, "HyperLink", link2));                
                _DisplayText.Append(string.Format(_searchTemplate, "DateModified",_table.Rows[rowIndex]["DateModified"]));
                // The last author is split on spaces. The first word is the first name, and a
                // last-name line appears only when there is a second word.
                string[] authArr = _table.Rows[rowIndex]["DocLastAuthor"].ToString().Split(' ');
                _DisplayText.Append(string.Format(_searchTemplate, "LastEditorFname", authArr[0]));
                if (authArr.Length > 1)
                {
                    _DisplayText.Append(string.Format(_searchTemplate, "LastEditorLname", authArr[1]));
                }
                _DisplayText.Append("</li>");
            }
            else if (_bTeaser)
            {
                if ((int)ContentType.Discussion == nContentType || (int)ContentType.BlogComment == nContentType)
                {
                    s = Optional_StripHtmlTags(GetDisplaySummary(_resultSummary, rowIndex, true));
                }
                else
                {
                    s = Optional_StripHtmlTags(GetDisplaySummary(_resultSummary, rowIndex, false));
                }
                
                // Row 0 gets 'even', row 1 'odd', and so on alternately; these values become the
                // class suffixes in _libnonimgitemsTemplate.
                strAltRowType = "odd";
                strAltRowType2 = "";
                temp = "";
                strImagePath = "";

                if ((rowIndex % 2 == 0))
                {
                    strAltRowType = "even";
                }

                // CMS content, forms, discussion rows, custom types and XML content put their
                // title link into placeholder {1}; other types use {2}.
                if (
                 IsCmsForm((int)_table.Rows[rowIndex]["ContentType"]) ||
                 IsCmsContent((int)_table.Rows[rowIndex]["ContentType"]) ||
                 ((int)ContentType.Discussion == (int)_table.Rows[rowIndex]["ContentType"]) ||
                 IsCmsCustomDocument((int)_table.Rows[rowIndex]["ContentType"]) ||
                 IsCmsCustomForm((int)_table.Rows[rowIndex]["ContentType"]) ||
                 IsCmsCustomContent((int)_table.Rows[rowIndex]["ContentType"]) ||
                 IsCmsCustomMultiMedia((int)_table.Rows[rowIndex]["ContentType"]) ||
                 IsCmsCustomImages((int)_table.Rows[rowIndex]["ContentType"]) ||
                 IsCmsXmlContent((int)_table.Rows[rowIndex]["ContentType"])
                )
                {
                    strImagePath = "<a " + link + "\">" + _table.Rows[rowIndex]["DocTitle"].ToString() + "</a>";
                }
                else
                {
                    temp = "<a " + link + "\">" + _table.Rows[rowIndex]["DocTitle"].ToString() + "</a>";
                }

                // The teaser is stripped of HTML when configured and cut to MaxTeaserLength with
                // an ellipsis. The icon comes from GetImageForFile through GetContentImage.
                _nonimgTeaserItems.Append(
                  string.Format(_libnonimgitemsTemplate,
                    strAltRowType,
                    strImagePath,
                    temp,
                    strAltRowType2,
                    LimitStringLength(Optional_StripHtmlTags(s), MaxTeaserLength, true),
                    GetContentImage(GetImageForFile(_table.Rows[rowIndex]["FileName"].ToString(), nContentType, _table.Rows[rowIndex]["Path"].ToString().ToLower()))
                  )
                );
            }
            else
            {                
                // In the remaining template mode, {0} is the title anchor, {1} the summary and {2}
                // the icon image, followed by a line break.
                if ((int)ContentType.Discussion == nContentType)
                {
                    _DisplayText.Append(string.Format(_searchTemplate, link2, GetDisplaySummary(_resultSummary, rowIndex, true), GetContentImage(GetImageForFile(_table.Rows[rowIndex]["FileName"].ToString(), nContentType, _table.Rows[rowIndex]["Path"].ToString().ToLower()))));
                }
                else
                {
                    _DisplayText.Append(string.Format(_searchTemplate, link2, GetDisplaySummary(_resultSummary, rowIndex, false), GetContentImage(GetImageForFile(_table.Rows[rowIndex]["FileName"].ToString(), nContentType, _table.Rows[rowIndex]["Path"].ToString().ToLower()))));

                }
                _DisplayText.Append("<br />");
            }
        }

        /// <summary>
        /// This method will modify the resultString for template type - Navigation and Teaser
        /// </summary>        
        private void AddTemplateFooter(ref StringBuilder _DisplayText, string outputText)
        {
            // Closes the built-in template output and puts the header in front of it; the caller's
            // builder is replaced, which is why it is passed by reference. A template containing
            // 'span' only closes the list and returns, without prepending the header.
            if (_searchTemplate.IndexOf("span") != -1)
            {
                _DisplayText.Append("</ul>");
                return;
            }
            else if (_bTeaser)
            {
                // In teaser mode, each item builder that holds text is copied into its own table.
                if (_imgTeaserItems.Length > 0)
                {
                    _DisplayText.Append("<table>");
                    _DisplayText.Append(_imgTeaserItems.ToString());
                    _imgTeaserItems.Append("</table>");
                }

                if (_nonimgTeaserItems.Length > 0)
                {
                    _DisplayText.Append("<table>");
                    _DisplayText.Append("<tr><td></td><td></td><td></td></tr>");
                    _DisplayText.Append(_nonimgTeaserItems.ToString());
                    _nonimgTeaserItems.Append("</table>");
                }
                _DisplayText.Append("</td></tr>");
            }
            _DisplayText.Append("</table>");
            // The header passed in goes before everything built so far.
            _DisplayText = new StringBuilder(outputText + _DisplayText.ToString());
        }

        /// <summary>
        /// Builds a row's link in two forms. justLink is the URL (or, for javascript links, a value
        /// shaped for an href attribute), and link is attribute text such as href="..." plus any
        /// target; strTarget returns the target attribute text. Public links come from the row's
        /// QuickLink or from linkit.aspx, workarea links come from GetLink, and a
        /// DynamicContentTemplate replaces link last.
        /// </summary>
        private void FormatQuicklick(int rowIndex, ref string link, ref string justLink, ref string strTarget)
        {
            string ss = string.Empty;
            string idType;
            int contType = (int)_table.Rows[rowIndex]["ContentType"];
            long contId = (long)_table.Rows[rowIndex]["ContentID64"];
            int htmlLanguage = (int)_table.Rows[rowIndex]["ContentLanguage"];
            // When the request has HighLightTerm set, the search text is URL-encoded into a
            // 'terms' parameter, with doubled single quotes collapsed to one.
            bool highLightTerm = ((CommonApiBase)Connection.api).RequestInformationRef.HighLightTerm;

            //Clear target field
            strTarget = "";

            // Format link target
            if (LinkTarget != EkWebControl.ItemLinkTargets._self)
            {
                // The target text is left without its closing quote, for example '
                // target="_blank'. The link formats and templates add that quote after it.
                strTarget = " target=\"" + LinkTarget.ToString();
            }

            // Forms are addressed with the 'ekfrm' link identifier; everything else uses 'id'.
            if (IsCmsForm(contType))
            {
                idType = "ekfrm";
            }
            else
            {
                idType = "id";
            }

            // Outside the workarea the link depends on the item type: CMS items, custom asset
            // types, and any other row that has a QuickLink.
            if (!IsInWorkArea)
            {
                if (IsCmsForm(contType) || IsCmsContent(contType) || IsCmsMultiMedia(contType) || IsCmsDiscussion(contType) || IsCmsXmlContent(contType))
                {
                    // A missing QuickLink, or one that already points to linkit.aspx, is replaced
                    // by a linkit.aspx link built from the content and folder IDs.
                    if (Convert.IsDBNull(_table.Rows[rowIndex]["QuickLink"]) || (_table.Rows[rowIndex]["QuickLink"] != null && _table.Rows[rowIndex]["QuickLink"].ToString().Contains("linkit.aspx")))
                    {
                        link = _appPath + "linkit.aspx?LinkIdentifier=" + idType + "&ItemID=" + (long)_table.Rows[rowIndex]["ContentID64"] + "&FolderID=" + (long)_table.Rows[rowIndex]["FolderID64"] + (highLightTerm == true ? "&terms=" + Jallavik.Cms.Common.EkFunctions.UrlEncode(SearchText.Replace("''", "'")) : "");
                    }
                    else
                    {
                        link = (string)_table.Rows[rowIndex]["QuickLink"];
                        // Terms are joined with '?' when the link has no query string yet, and
                        // with '&' otherwise.
                        if (link.IndexOf("?") == -1)
                        {
                            link = (string)_table.Rows[rowIndex]["QuickLink"] + (highLightTerm == true ? "?terms=" + Jallavik.Cms.Common.EkFunctions.UrlEncode(SearchText.Replace("''", "'")) : "");
                        }
                        else
                        {
                            link = (string)_table.Rows[rowIndex]["QuickLink"] + (highLightTerm == true ? "&terms=" + Jallavik.Cms.Common.EkFunctions.UrlEncode(SearchText.Replace("''", "'")) : "");
                        }
                    }
                    justLink = link;
                    if (strTarget == "")
                    {
                        link = "href=\"" + link + "\"";
                    }
                    else
                    {
                        link = "href=\"" + link + "\" " + strTarget;
                    }
                }
                else if (IsCmsCustomDocument(contType) || IsCmsCustomContent(contType) || IsCmsCustomForm(contType) || IsCmsCustomMultiMedia(contType) || IsCmsCustomImages(contType))
                {
                    // Custom asset types always open in a new window, and every '//' in their link
                    // becomes '/' before justLink is taken.
                    link = (string)(_table.Rows[rowIndex]["QuickLink"]);
                    if (link.IndexOf("?") == -1)
                    {
                        link = _table.Rows[rowIndex]["QuickLink"] + (highLightTerm == true ? "?terms=" + Jallavik.Cms.Common.EkFunctions.UrlEncode(SearchText.Replace("''", "'")) : "");
                    }
                    else
                    {
                        link = _table.Rows[rowIndex]["QuickLink"] + (highLightTerm == true ? "&terms=" + Jallavik.Cms.Common.EkFunctions.UrlEncode(SearchText.Replace("''", "'")) : "");
                    }
					// Replace double slashes
					link = link.Replace("//", "/");
					justLink = link;
                    link = "target=\"_blank\" href=\"" + link + "\"";
              
                }
                else if (false == Convert.IsDBNull(_table.Rows[rowIndex]["QuickLink"]))
                {
                    link = (string)_table.Rows[rowIndex]["QuickLink"];
                    // A javascript: QuickLink is rendered as href="#" with the script in onclick.
                    // With markup, justLink starts with '#"' and has no closing quote; without
                    // markup, it carries its own quotes.
                    if (((string)(_table.Rows[rowIndex]["QuickLink"])).IndexOf("javascript:") > -1)
                    {
                        strTarget = "";
                        if (MarkupLanguage.Length > 0)
                        {
                            justLink = "#\" onclick=\"" + link + ";return false";
                        }
                        else
                        {
                            justLink = "\"#\" onclick=\"" + link + ";return false\"";
                        }
                        link = "target=\"_self\" href=\"#\" onclick=\"" + link + "\";return false";
                        
                    }
                    else
                    {
                        justLink = link;
                        link = "target=\"_self\" href=\"" + link + "\"";
                    }
                    
                }
            }
            else
            {
                // Inside the workarea, library rows use the library view, and other rows use
                // GetLink's content, form or forum views, with the same target handling.
                bool isLbrary = false;

                if ((int)_table.Rows[rowIndex]["ContentType"] == (int)ContentType.Library)
                {
                    isLbrary = true;
                }

                link = GetLink(contType, (long)_table.Rows[rowIndex]["ContentID64"], (int)_table.Rows[rowIndex]["ContentLanguage"], isLbrary, (long)_table.Rows[rowIndex]["FolderID64"]);

                if (strTarget == "")
                {
                    justLink = link;
                    link = "href=\"" + link + "\"";
                }
                else
                {
                    justLink = link;
                    link = "href=\"" + link + "\" " + strTarget;
                }
            }
            // A dynamic content template overrides link, while justLink keeps the URL built above.
            if (DynamicContentTemplate != "")
            {
                link = _sitePath + this.ResolveClientUrl(DynamicContentTemplate) + "?id=" + (long)_table.Rows[rowIndex]["ContentID64"];
                link = "href=\"" + link + "\"";
            }           
        }

        private string CreateThumbnailFileName(string quicklink)
        {
            // Delegates to EkFunctions.GetThumbnailForContent for the thumbnail path of a
            // quicklink.
            return EkFunctions.GetThumbnailForContent(quicklink);
        }

        private bool IsImage(string ext)
        {
            // Compared in lower case against extensions with a leading dot, which is the form
            // Path.GetExtension returns.
            switch (ext.ToLower())
            {
                case ".bmp":
                case ".ico":
                case ".cmx":
                case ".cod":
                case ".gif":
                case ".svg":
                case ".ief":
                case ".jfif":
                case ".jpe":
                case ".jpeg":
                case ".jpg":
                case ".pbm":
                case ".pgm":
                case ".png":
                case ".pnm":
                case ".ppm":
                case ".ras":
                case ".rgb":
                case ".tif":
                case ".tiff":
                case ".xbm":
                case ".xpm":
                    return (true);
                default:
                    return (false);
            }
        }

        /// <summary>
        /// Strips HTML tags from the text when RemoveTeaserHtml is set; otherwise returns the text unchanged.
        /// </summary>
        private string Optional_StripHtmlTags(string inText)
        {
            if (RemoveTeaserHtml == true)
            {
                return StripHtmlTags(inText);
            }
            else
            {
                return inText;
            }
        }
        /// <summary>
        /// Returns the URL of the icon that matches the file type of the item.
        /// </summary>
        /// <param name="fileName">Asset name.</param>
        /// <param name="ty">Content Type</param>
        /// <param name="filepath">Path for file.</param>
        private string GetImageForFile(string fileName, int ty, string filepath)
        {
            // Icons are absolute URLs built from the request scheme, the HTTP_HOST header and the
            // ek_sitePath setting, ending in exactly one slash. Asset icons come from
            // AssetManagement/images under that root; HTML and user icons come from the ek_appPath
            // images/ui/icons folder.
            string rooturl = Page.Request.Url.Scheme + "://" + Page.Request.ServerVariables["HTTP_HOST"] +
                System.Configuration.ConfigurationManager.AppSettings["ek_sitePath"].TrimEnd('/') + "/";

            string iconFolder = rooturl + "AssetManagement/images/";
            string iconFolder2 = rooturl + System.Configuration.ConfigurationManager.AppSettings["ek_appPath"].TrimEnd('/') + "/images/ui/icons/";
            string fileExtension = "";
            string internalQLink = "";
            string qlink = "";
            // Content type 1111 always gets the users icon, whatever its file name.
            if (ty == 1111)
            {
                internalQLink =  iconFolder2 + "users.png";                
            }
            else
            {
                // For content type 7 the extension comes from the path; for other types it comes
                // from the file name. The switch matches the lowercased extension.
                if (ty == 7)
                {
                    fileExtension = GetExtensionForFileName(filepath).ToLower();
                }
                else
                {
                    fileExtension = GetExtensionForFileName(fileName).ToLower();
                }
                switch (fileExtension)
                {
                    case ".doc":
                    case ".dot":
                    case ".docx":
                    case ".dotx":
                    case ".docm":
                    case ".dotm":
                        internalQLink = iconFolder + "ms-word.png";
                        break;

                    case ".xla":
                    case ".xlc":
                    case ".xlm":
                    case ".xls":
                    case ".xlt":
                    case ".xlw":
                    case ".xlax":
                    case ".xlcx":
                    case ".xlmx":
                    case ".xlsx":
                    case ".xltx":
                    case ".xlwx":
                    case ".xlam":
                    case ".xlcm":
                    case ".xlmm":
                    case ".xlsm":
                    case ".xltm":
                    case ".xlwm":
                        internalQLink = iconFolder + "ms-excel.png";
                        break;
                    
                    case ".ppt":
                    case ".pot":
                    case ".pps":
                    case ".pptx":
                    case ".potx":
                    case ".ppsx":
                    case ".pptm":
                    case ".potm":
                    case ".ppsm":
                       internalQLink = iconFolder + "ms-powerpoint.png";
                        break;
                            
                    case ".mpp":
                    case ".mppx":                
                        internalQLink = iconFolder + "ms-project.png";
                        break;

                    case ".pub":
                        internalQLink = iconFolder + "ms-publisher.gif";
                        break;

                    case ".vsd":
                    case ".vsdx":
                        internalQLink = iconFolder + "ms-visio.png";
                        break;

                    case ".mdb":
                    case ".mdbx":
                        internalQLink = iconFolder + "ms-access.gif";
                        break;

                    case ".pubx":
                        internalQLink = iconFolder + "ms-publisher.gif";
                        break;

                    case ".odt":
                    case ".ott":
                        internalQLink = iconFolder + "ooo-writer-doc.gif";
                        break;

                    case ".oth":
                        internalQLink = iconFolder + "ooo-web-doc.gif";
                        break;
                    
                    case ".odm":
                        internalQLink = iconFolder + "ooo-master-doc.gif";
                        break;
                    
                    case ".odg":
                    case ".otg":
                        internalQLink = iconFolder + "ooo-image-doc.gif";
                        break;
                    
                    case ".odp":
                    case ".otp":
                        internalQLink = iconFolder + "ooo-impress-doc.gif";
                        break;
                    
                    case ".ods":
                    case ".ots":
                        internalQLink = iconFolder + "ooo-calc-doc.gif";
                        break;
                    
                    case ".odc":                    
                        internalQLink = iconFolder + "ooo-chart-doc.gif";
                        break;
                    
                    case ".odf":
                        internalQLink = iconFolder + "ooo-math-doc.gif";
                        break;
                    
                    case ".odb":                    
                        internalQLink = iconFolder + "ooo-empty-doc.gif";
                        break;
                    
                    case ".odi":
                        internalQLink = iconFolder + "ooo-draw-doc.gif";
                        break;                    
                    
                    case ".pdf":
                        internalQLink = iconFolder + "adobe-pdf.png";
                        break;

                    // HTML files       
                    case ".htm":
                    case ".html":
                    case ".htt":
                    case ".mhtml":
                        internalQLink =                            
                             iconFolder2 + "contentHtml.png";
                        break;

                    //image files
                    case ".bmp":
                    case ".gif":
                    case ".svg":
                    case ".jpg":
                    case ".jpeg":
                    case ".pbm":
                    case ".cmx":
                    case ".ico":
                    case ".cod":
                    case ".ief":
                    case ".jfif":
                    case ".jpe":
                    case ".pgm":
                    case ".pnm":
                    case ".ppm":
                    case ".png":
                    case ".ras":
                    case ".rgb":
                    case ".tif":
                    case ".tiff":
                    case ".xpm":
                    case ".xbm":
                    case ".xwd":
                        internalQLink = iconFolder + "Image.png";
                        break;

                    //zip or gz files
                    case ".gz":
                    case ".zip":
                        internalQLink = iconFolder + "WinZip.png";
                        break;

                    //swf files
                    case ".swf":
                        internalQLink = iconFolder + "SWF.png";
                        break;

                    //movie files
                    case ".avi":
                    case ".wmv":
                    case ".mov":
                    case ".mpa":
                    case ".mpe":
                    case ".mpeg":
                    case ".mpg":
                    case ".mpv2":
                    case ".wm":
                    case ".wvx":
                    case ".wmx":
                    case ".wmz":
                    case ".wmd":
                    case ".wax":
                    case ".wma":
                        internalQLink = iconFolder + "icon_video.png";
                        break;

                    //quicktime movie files
                    case ".qt":
                        internalQLink = iconFolder2 + "contentHtml.png";
                        break;

                    //sound files
                    case ".au":
                    case ".snd":
                    case ".mid":
                    case ".mp3":
                    case ".aif":
                    case ".aifc":
                    case ".aiff":
                    case ".wav":
                    case ".mp2":
                    case ".asf":
                    case ".mp4":
                    case ".m3u":
                    case ".asx":
                    case ".lsf":
                    case ".lsx":
                    case ".rm":
                        internalQLink = iconFolder + "icon_audio.png";
                        break;
                    
                    case ".rmi":
                    case ".ra":
                    case ".ram":
                        internalQLink = iconFolder + "rp_icon.png";
                        break;

                    //Notepad   
                    case ".txt":
                    case ".asr":
                        internalQLink = iconFolder + "ms-notepad.png";
                        break;

                    // Unknown or missing extensions get the notepad icon.
                    default:
                        internalQLink = iconFolder + "ms-notepad.png";
                        break;
                }
            }
            qlink = internalQLink;

            return (qlink);
        }

        /// <summary>
        /// Gets the file extension of a file name.
        /// </summary>
        private string GetExtensionForFileName(string fileName)
        {
            return Path.GetExtension(fileName);
        }

        /// <summary>
        /// Check if the current asset is part of form or not.
        /// </summary>
        private bool IsCmsForm(int contentType)
        {
            // These predicates compare the type number with ContentType members. The form, content
            // and XML-content checks also accept their archive variants, and the multimedia check
            // accepts archived media.
            if (((int)ContentType.Forms == contentType) || ((int)ContentType.ArchiveForms == contentType))
                return (true);
            else
                return (false);
        }
        /// <summary>
        /// Check if current content is for custom forms.
        /// </summary>
        private bool IsCmsCustomForm(int contentType)
        {
            if ((int)ContentType.CustomForm == contentType)
                return (true);
            else
                return (false);
        }

        /// <summary>
        /// Check if current content is for content.
        /// </summary>
        private bool IsCmsContent(int contentType)
        {
            return (((int)ContentType.Content == contentType) || ((int)ContentType.ArchiveContent == contentType));
        }

        /// <summary>
        /// Check if current content is for XML content.
        /// </summary>
        private bool IsCmsXmlContent(int contentType)
        {
            return (((int)ContentType.XmlContent == contentType) || ((int)ContentType.ArchiveXmlContent == contentType));
        }
        /// <summary>
        /// Check if current content is for custom content.
        /// </summary>
        private bool IsCmsCustomContent(int contentType)
        {
            if ((int)ContentType.CustomContent == contentType)
                return (true);
            else
                return (false);
        }

        /// <summary>
        /// Check if the asset belongs to multimedia/asset type. Other than Image.
        /// </summary>
        private bool IsCmsMultiMedia(int contentType)
        {
            return (((int)ContentType.ArchivedMedia == contentType) || ((int)ContentType.Media == contentType));
        }

        /// <summary>
        /// Check if current content is for custom multimedia.
        /// </summary>
        private bool IsCmsCustomMultiMedia(int contentType)
        {
            if ((int)ContentType.CustomMedia == contentType)
                return (true);
            else
                return (false);
        }
        /// <summary>
        /// Check if current content is for custom Image.
        /// </summary>
        private bool IsCmsCustomImages(int contentType)
        {
            return ((int)ContentType.CustomImages == contentType);
        }

        /// <summary>
        /// Check if the asset belongs to discussion board type.
        /// </summary>
        /// <param name="contentType">Content type number.</param>
        /// <returns>TRUE if the asset belongs to discussion board type, otherwise FALSE</returns>
        private bool IsCmsDiscussion(int contentType)
        {
            return ((int)ContentType.Topic == contentType);
        }

        /// <summary>
        /// Check if current content is for custom documents.
        /// </summary>
        private bool IsCmsCustomDocument(int contentType)
        {
            // Managed content counts as a custom document.
            if ((int)ContentType.Managed == contentType)
                return (true);
            else
                return (false);
        }

        

        /// <summary>
        /// Check if Redirector is on or not.
        /// </summary>
        /// <returns>Bool value. True if Redirector is on.</returns>
        private bool IsRedirectorOn()
        {
            // Design time always reports the redirector as off.
            if (DesignTime == false)
            {
                return (((CommonApiBase)Connection.api).RequestInformationRef.RedirectorOn);
            }
            else
            {
                return (false);
            }
        }

        /// <summary>
        /// Return file extension name for Redirector
        /// </summary>
        private string RedirectorExt()
        {
            // Design time assumes the .aspx extension.
            if (DesignTime == false)
            {
                return (((CommonApiBase)Connection.api).RequestInformationRef.RedirectorManExt);
            }
            else
            {
                return (".aspx");
            }
        }

        private bool IsAliased(long contentId, int contentLang)
        {
            return (false);
        }

        private string GetAssetAliasUrl(long contentId, int contentLang)
        {
            string ret = string.Empty;

            return (ret);
        }
        #endregion utitlity methods

        #region Helper functions

        /// <summary>
        /// Add script tag to html header. This should be used for registering external and internal java scripts.
        /// </summary>
        /// <param name="scriptType">determines if this script element is an external link or embeded in the script tags</param>
        /// <param name="scriptPathOrInnerHtml">when scriptype is 'Link' put the path to the javascript file, when type is 'Embed' put the javascript inside the script tags</param>
        private void AddScriptElementToHead(JsTypes scriptType, string scriptPathOrInnerHtml)
        {
            // Builds a script element and adds it, after a newline literal, to the page header.
            // Without a header, nothing is added to the page.
            HtmlGenericControl js = new HtmlGenericControl();
            js.TagName = "script";
            js.Attributes.Add("type", "text/javascript");
            if (scriptType == JsTypes.Link)
                js.Attributes.Add("src", scriptPathOrInnerHtml);
            else
            {
                // Embedded script is wrapped in CDATA markers that are commented out for
                // JavaScript, so the block parses both as HTML and as XHTML.
                string newLine = Environment.NewLine;
                newLine += "<!--//--><![CDATA[//><!--";
                newLine += Environment.NewLine;
                newLine += scriptPathOrInnerHtml;
                newLine += Environment.NewLine;
                newLine += "//--><!]]>";
                js.InnerHtml = newLine;
            }
            
            if (this.Page.Header != null)
            {
                this.Page.Header.Controls.Add(new LiteralControl(Environment.NewLine));
                this.Page.Header.Controls.Add(js);
            }
            else
            {
                js.ToString();
            }
        }

        private string GetDisplaySummary(string summary, int rowIndex, bool ImageTemplate)
        {
            string DisplayText;
            
            // The summary is first transformed by TransformSummaryToHTML. If that gives null or
            // empty text, non-form rows use the decoded, tag-stripped EDescription when present,
            // and otherwise the title.
            DisplayText = Jallavik.Cms.WebSearch.Utils.TransformSummaryToHTML(summary);

            if ((DisplayText == null) || ((DisplayText != null) && (DisplayText.Length <= 0)))
            {
                if ((int)_table.Rows[rowIndex]["ContentType"] != (int)ContentType.Forms && _table.Rows[rowIndex]["EDescription"] != null && _table.Rows[rowIndex]["EDescription"].ToString().Length > 0)
                {
                    DisplayText = StripHtmlTags(System.Web.HttpUtility.HtmlDecode(_table.Rows[rowIndex]["EDescription"].ToString()));
                }
                else
                {
                    DisplayText = _table.Rows[rowIndex]["DocTitle"].ToString();
                }
            }
            // Forms always show their title, whatever the summary holds.
            if ((int)_table.Rows[rowIndex]["ContentType"] == (int)ContentType.Forms)
            {
                DisplayText = _table.Rows[rowIndex]["DocTitle"].ToString();
            }
            return DisplayText;
        }

        private string EncodeJavascriptString(string str)
        {
            // Doubles backslashes only. Callers that need quotes escaped replace them separately.
            return str.Replace("\\", "\\\\");
        }

        #endregion

        #region Block of functions for Display purpose

        #region Display methods

        /// <summary>
        /// Used to Print Search results to browser in the defined format for e.g Teaser or Navigation.
        /// </summary>
        /// <returns>Search result string</returns>
        /// <remarks>
        /// DisplayText - message + footer (table tag and header)
        /// </remarks>        
        public string GetSearchDisplayText()
        {
            // Formats the current results into _DisplayText and returns the text. Custom XSLT mode
            // builds XML and returns GetDisplayString's output. Otherwise a header is built, each
            // row goes through the markup views, a built-in template or the default HTML, and the
            // pieces are joined. With no rows, the suggested results or a localized no-results
            // message are returned instead.
            string outputText="";
            string strData="";
            string strTarget = "";
            Jallavik.Cms.ContentAPI theAPI = new Jallavik.Cms.ContentAPI();
            StringBuilder DisplayText;            
            // LoadTemplate also sets _bTeaser, which GetHeaderToDisplay reads next.
            _searchTemplate = LoadTemplate();
            _DisplayText = new StringBuilder();

            // setup for commas
            NumberFormatInfo nfi = new CultureInfo(CultureInfo.CurrentCulture.LCID).NumberFormat;
            nfi.NumberDecimalDigits = 2;
            int i = 0;
            // Custom XSLT mode: DisplayXslt is not the sentinel, and neither a markup file nor a
            // built-in template applies.
            if ((DisplayXslt != "None - Databind Only") && (MarkupLanguage.Length <= 0) && (_searchTemplate.Length <= 0))
            {
                _customXslt = true;
                // Xml generation
                if (_table != null && _table.Rows.Count > 0)
                {
                    MakeSearchResponseData();
                    CreateXml();
                }
                else if (_table == null || _table.Rows.Count == 0)
                {
                    // An empty Collection is loaded so that the XSLT still has a document to
                    // transform.
                    _Doc.LoadXml("<Collection></Collection>");
                }

				_DisplayText.Append(GetDisplayString());
				
				return _DisplayText.ToString();
            }

            // The header must be built before the loop, because it loads _markupdata and creates
            // the teaser builders that the row code uses.
            DisplayText = GetHeaderToDisplay();

            // Print Data
            if (_searchTemplate.Length > 0)
            {
                // Built-in templates start with a table, which AddTemplateFooter closes.
                _DisplayText.Append("<table>");
            }
            if (_table != null && _table.Rows.Count > 0)
            {
                _hasResults = true;

                string link = "";
                string justLink = "";
                _resultSummary = "";
                for (int rowIndex = 0; rowIndex < _table.Rows.Count; rowIndex++)
                {
                    if (false == Convert.IsDBNull(_table.Rows[rowIndex]["ContentID64"]))
                    {
                        int contType = (int)_table.Rows[rowIndex]["ContentType"];
                        // The arguments are crossed: the local justLink receives FormatQuicklick's
                        // attribute form, and the local link receives its bare URL.
                        FormatQuicklick(rowIndex, ref justLink, ref link, ref strTarget);
                        if (ShowCustomSummary == true)
                        {
                            if (_table.Rows[rowIndex]["EDescription"] != null)
                            {
                                if (IsCmsForm(contType))
                                {
                                    _resultSummary = _table.Rows[rowIndex]["DocTitle"].ToString();
                                }
                                else
                                {
                                    _resultSummary = _table.Rows[rowIndex]["EDescription"].ToString();

                                    // check getting teaser from summary/description
                                    if (_resultSummary != null && _resultSummary.Length > 0 && _resultSummary.Trim().ToLower().StartsWith("summary"))
                                    {
                                        // A description starting with 'summary' loses that word:
                                        // 'Summary: text' becomes ': text'.
                                        i = _resultSummary.ToLower().IndexOf("summary");
                                        _resultSummary = _resultSummary.Remove(i, 7);
                                    }
                                }
                            }
                        }
                        else
                        {
                            // Without custom summaries the Characterization column is used; a
                            // DBNull value gives an empty string.
                            if (_table.Rows[rowIndex]["Characterization"] != null)
                                _resultSummary = _table.Rows[rowIndex]["Characterization"].ToString();
                        }

                        if (MarkupLanguage.Length > 0)
                        {                            
                            string encLink = "";

                            // CMS item types pass the link to the markup. Other types pass a site
                            // path derived from the file path, as in MakeSearchResponseData.
                            if (IsCmsForm(contType) || IsCmsContent(contType) || IsCmsMultiMedia(contType) || IsCmsDiscussion(contType) || IsCmsXmlContent(contType))
                            {
                                encLink = link;
                            }
                            else
                            {                               
                                encLink = _table.Rows[rowIndex]["Path"].ToString().ToLower().Replace(this.Page.Server.MapPath("/").ToLower(), "/").Replace("\\", "/").Replace(".txt", "");
                            }
                            
                            // Image searches use the second markup view. Its placeholders are {5}
                            // target, {6} link, {7} title, {8} summary, {9} ID, {10} size, {11}
                            // date, {12} and {13} first and last name, {15} thumbnail, {16}
                            // derived link, {17} type and {18} folder.
                            if (_searchFor == WebSearchFor.images.ToString())
                            {                              
                                string [] authArr = _table.Rows[rowIndex]["DocLastAuthor"].ToString().Split(' ');
                                string fname = authArr[0];
                                string lname = "";
                                if (authArr.Length > 1)
                                {
                                    lname = authArr[1];
                                }
                                try{                                   
                                    // Size is rounded up to whole kilobytes: 1500 bytes gives '2
                                    // KB', and 0 bytes gives '0 KB'.
                                    strData += string.Format(_markupdata.View[1].Repeater, new object[] { "",
                                                                                        "",
                                                                                        "",
                                                                                        "",
                                                                                        "",
                                                                                        LinkTarget.ToString(),
                                                                                        link,
                                                                                        _table.Rows[rowIndex]["DocTitle"].ToString(),
                                                                                        GetDisplaySummary(_resultSummary, rowIndex, false),
                                                                                        _table.Rows[rowIndex]["ContentID64"],
                                                                                        Math.Ceiling(((int)(_table.Rows[rowIndex]["CMSSize"])) / 1024.0d).ToString() + " KB",
                                                                                        (DateTime)_table.Rows[rowIndex]["DateModified"],
                                                                                        fname,
                                                                                        lname,
                                                                                        "",
                                                                                        CreateThumbnailFileName(_table.Rows[rowIndex]["QuickLink"].ToString()),
                                                                                        encLink,
                                                                                        contType,
                                                                                        (long)_table.Rows[rowIndex]["FolderId64"]
                                                                                      });
                                }
                                catch 
                                {
                                    // A template whose placeholders do not match makes
                                    // string.Format throw, and the whole output becomes this error
                                    // message.
                                    strData = "<font color=\"red\">Incorrect format of image template in ekml file</font>";
                                    _DisplayText = new StringBuilder(strData);
                                    return _DisplayText.ToString();
                                }
                            }
                            else
                            {
                                // Other searches use the first markup view. It also fills {14}
                                // with an icon image tag and {19} with the short modification
                                // date.
                                string img = "<img border=\"0\" src=\"" + GetImageForFile(_table.Rows[rowIndex]["FileName"].ToString(), contType, _table.Rows[rowIndex]["Path"].ToString().ToLower()) + "\" />&nbsp;";
                                string [] authArr = _table.Rows[rowIndex]["DocLastAuthor"].ToString().Split(' ');
                                string fname = authArr[0];
                                string lname = "";
                                if (authArr.Length > 1)
                                {
                                    lname = authArr[1];
                                }
                                try
                                {
                                    if (contType == (int)ContentType.Discussion || contType == (int)ContentType.BlogComment)
                                    {
                                        strData += string.Format(_markupdata.View[0].Repeater, new object[] { "",
                                                                                        "",
                                                                                        "",
                                                                                        "",
                                                                                        "",
                                                                                        LinkTarget.ToString(),
                                                                                        link,
                                                                                        _table.Rows[rowIndex]["DocTitle"].ToString(),
                                                                                        GetDisplaySummary(_resultSummary, rowIndex, true),
                                                                                        _table.Rows[rowIndex]["ContentID64"],
                                                                                        Math.Ceiling(((int)(_table.Rows[rowIndex]["CMSSize"])) / 1024.0d).ToString() + " KB",
                                                                                        (DateTime)_table.Rows[rowIndex]["DateModified"],
                                                                                        fname,
                                                                                        lname,
                                                                                        img,
                                                                                        "",
                                                                                        encLink,
                                                                                        contType,
                                                                                        (long)_table.Rows[rowIndex]["FolderId64"],
                                                                                        ((DateTime)_table.Rows[rowIndex]["DateModified"]).ToShortDateString()
                                                                                      });
                                    }
                                    else
                                    {
                                        strData += string.Format(_markupdata.View[0].Repeater, new object[] { "",
                                                                                        "",
                                                                                        "",
                                                                                        "",
                                                                                        "",
                                                                                        LinkTarget.ToString(),
                                                                                        link,
                                                                                        _table.Rows[rowIndex]["DocTitle"].ToString(),
                                                                                        GetDisplaySummary(_resultSummary, rowIndex, false),
                                                                                        _table.Rows[rowIndex]["ContentID64"],
                                                                                        Math.Ceiling(((int)(_table.Rows[rowIndex]["CMSSize"])) / 1024.0d).ToString() + " KB",
                                                                                        (DateTime)_table.Rows[rowIndex]["DateModified"],
                                                                                        fname,
                                                                                        lname,
                                                                                        img,
                                                                                        "",
                                                                                        encLink,
                                                                                        contType,
                                                                                        (long)_table.Rows[rowIndex]["FolderId64"],
																						((DateTime)_table.Rows[rowIndex]["DateModified"]).ToShortDateString()
                                                                                      });
                                    }
                                }
                                catch
                                {
                                    strData = "<font color=\"red\">Incorrect template format in ekml file</font>";
                                    _DisplayText = new StringBuilder(strData);
                                    return _DisplayText.ToString();
                                }
                            }
                        }
                        else if (_searchTemplate.Length > 0)
                        {
                            // The locals are crossed again, so MakeTemplateBasedDisplayText
                            // receives the attribute form as link and the bare URL as justLink.
                            MakeTemplateBasedDisplayText( _DisplayText, justLink, link, strTarget, rowIndex);

                        }
                        else
                        {
                            if (_searchFor == WebSearchFor.images.ToString())
                            {
                                // Default HTML for image searches uses the paired even and odd
                                // templates.
                                outputText = MakeImageTemplateForResults(rowIndex);
                                strData += string.Format(outputText,
                                                        justLink,
                                                        _table.Rows[rowIndex]["DocTitle"].ToString(),
                                                        GetDisplaySummary(_resultSummary, rowIndex, false),
                                                        _table.Rows[rowIndex]["ContentID64"],
                                                        Math.Ceiling(((int)(_table.Rows[rowIndex]["CMSSize"])) / 1024.0d).ToString() + " KB",
                                                        (DateTime)_table.Rows[rowIndex]["DateModified"],
                                                        _table.Rows[rowIndex]["DocLastAuthor"],
                                                        GetImageForFile(_table.Rows[rowIndex]["FileName"].ToString(), contType, _table.Rows[rowIndex]["Path"].ToString().ToLower()),
                                                        CreateThumbnailFileName(_table.Rows[rowIndex]["QuickLink"].ToString())
                                                        );
                            }
                            else
                            {
                                outputText = MakeTemplateForResults();
                                if (contType == (int)ContentType.Discussion || contType == (int)ContentType.BlogComment)
                                {
                                    strData += string.Format(outputText,
                                                        justLink,
                                                        _table.Rows[rowIndex]["DocTitle"].ToString(),
                                                        GetDisplaySummary(_resultSummary, rowIndex, true),
                                                        _table.Rows[rowIndex]["ContentID64"],
                                                        Math.Ceiling(((int)(_table.Rows[rowIndex]["CMSSize"])) / 1024.0d).ToString() + " KB",
                                                        (DateTime)_table.Rows[rowIndex]["DateModified"],
                                                        _table.Rows[rowIndex]["DocLastAuthor"],
                                                        GetImageForFile(_table.Rows[rowIndex]["FileName"].ToString(), contType,_table.Rows[rowIndex]["Path"].ToString().ToLower()),
                                                        CreateThumbnailFileName(_table.Rows[rowIndex]["QuickLink"].ToString())
                                                        );
                                }
                                else
                                {
                                    strData += string.Format(outputText,
                                                        justLink,
                                                        _table.Rows[rowIndex]["DocTitle"].ToString(),
                                                        GetDisplaySummary(_resultSummary, rowIndex, false),
                                                        _table.Rows[rowIndex]["ContentID64"],
                                                        Math.Ceiling(((int)(_table.Rows[rowIndex]["CMSSize"])) / 1024.0d).ToString() + " KB",
                                                        (DateTime)_table.Rows[rowIndex]["DateModified"],
                                                        _table.Rows[rowIndex]["DocLastAuthor"],
                                                        GetImageForFile(_table.Rows[rowIndex]["FileName"].ToString(), contType,_table.Rows[rowIndex]["Path"].ToString().ToLower()),
                                                        CreateThumbnailFileName(_table.Rows[rowIndex]["QuickLink"].ToString())
                                                        );
                                    // Rows whose QuickLink goes to downloadasset.aspx also get a
                                    // comment link that opens showcontent.aspx for the item in a
                                    // popup window.
                                    if(_table.Rows[rowIndex]["QuickLink"] != DBNull.Value && ((string)(_table.Rows[rowIndex]["QuickLink"]).ToString()).ToLower().Contains("downloadasset.aspx"))
                                    {
                                       strData += "<div>";
                                       strData += "<a href=\"#\" onclick=\"javascript:void window.open('"+((CommonApi)Connection.api).ApplicationPath+"showcontent.aspx?id="+_table.Rows[rowIndex]["ContentID64"]+"','showcontent','toolbar=0,location=0,directories=0,status=0,menubar=0,scrollbars=1,resizable=1,width=700,height=600')\" ><img src=\""+((CommonApi)Connection.api).ApplicationPath+"images/application/community/comment_add.gif\" border=0 alt=\"" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("btn comment add") + "\"></img></a>";
                                       strData += "</div>";
                                    }
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // Without rows the method returns early, with either a results header and the
                // suggestions, or the no-results message containing the HTML-encoded search text.
                if (m_suggestedResultTable != null && m_suggestedResultTable.Rows.Count > 0)
                {
                    strData = strData + "<div class=\"searchResultsHeader\">" + Environment.NewLine;
                    strData = strData + "<h3>" + Environment.NewLine;
                    strData = strData + "<span class=\"resultslabel\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("generic results") + "</span>" + Environment.NewLine;
                    strData = strData + "</h3>" + Environment.NewLine;
                    strData = strData + "</div>" + Environment.NewLine;
                    strData += GetSuggestedResults();
                }
                else
                {
                    strData = string.Format(((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl search no results"), System.Web.HttpUtility.HtmlEncode(SearchText));
                }
                _DisplayText = new StringBuilder(strData);
                return _DisplayText.ToString();
            }

            // In markup mode the outer view receives {0} start, {1} end, {2} HTML-encoded search
            // text, {3} total and {4} time, and [$ekrepeat] is replaced by the header followed by
            // the rows.
            if (MarkupLanguage.Length > 0)
            {                
                string strTemp = "";
                if (_searchFor == WebSearchFor.images.ToString())
                {
                    strTemp = string.Format(_markupdata.View[1].OuterHtml, new object[] {StartCount.ToString(), 
                                                        EndCount.ToString(), 
                                                        System.Web.HttpUtility.HtmlEncode(SearchText), 
                                                        _resultCount,
                                                        TimeTaken.ToString("N", nfi),
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        ""
                    });
                    
                }
                else
                {
                    strTemp = string.Format(_markupdata.View[0].OuterHtml, new object[] {StartCount.ToString(), 
                                                        EndCount.ToString(), 
                                                        System.Web.HttpUtility.HtmlEncode(SearchText), 
                                                        _resultCount,
                                                        TimeTaken.ToString("N", nfi),
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        "",
                                                        ""
                    });
                }
                strTemp = strTemp.Replace("[$ekrepeat]", DisplayText + strData);
                _DisplayText.Append(strTemp);
            }            
            else if (_searchTemplate.Length > 0)
            {
                AddTemplateFooter(ref _DisplayText, DisplayText.ToString());
            }
            else
            {
                // In default mode the output is the header followed by the row HTML.
                strData = DisplayText + strData;
                _DisplayText = new StringBuilder(strData);
            }
            return _DisplayText.ToString();
        }

        #region Public Methods

        #region Basic/Advanced Search methods

        /// <summary>
        /// Do page search base on search data.
        /// </summary>
        /// <param name="searchReqData">Parameter object.</param>
        /// <returns>Match result count.</returns>
        public int LoadSearch(Jallavik.Cms.WebSearch.SearchData.SearchRequestData searchReqData)
        {
            // Runs a search from caller-supplied request data, renders the results and page bar
            // into Text, and returns the total. The page size is the request's when it is positive
            // and otherwise the provider's. _postbackSearch is set so that the hidden fields
            // reflect a completed search.
            int pageCount = 1;
            string result = "";
            searchReqData.LanguageID = LanguageID;
            int resultcount = 0;
            int curPageSize = Jallavik.Cms.WebSearch.Manager.Provider.PageSize;
            if (searchReqData.PageSize > 0)
            {
                if (searchReqData.PageSize != curPageSize)
                    curPageSize = searchReqData.PageSize;
            }
            ResultsPageSize = curPageSize;            
            _postbackSearch = true;
            // The selected categories and the type are taken from the request before searching.
            if (searchReqData.Category.Length >= 0)
            {
                _searchCategories = searchReqData.Category;                
            }
            if (searchReqData.SearchFor != SearchFor)
            {
                SearchFor = searchReqData.SearchFor;
            }
            _searchFor = SearchFor.ToString().ToLower();
            resultcount = DoSearch(searchReqData);
            // When categories are shown, a deferred script that loads the taxonomy tree is
            // appended to Text after the results.
            if (ShowCategories == true && ShowSearchBoxAlways == true)
                result = result + "<script type=\"text/javascript\" defer=\"true\">if (typeof(EkSearch)!='undefined') EkSearch.loadTaxonomy('" + _categoryXml.Replace("'", "\\'") + "','control=" + ResultTagId + "&__ecmcurrentpage=1'); </script>";

            // The page count is the total divided by the page size, rounded up: 25 results with
            // size 10 give 3 pages.
            if (resultcount > 0 && curPageSize > 0)
            {
                if ((resultcount % curPageSize) == 0)
                {
                    pageCount = (int)(resultcount / curPageSize);
                }
                else
                {
                    pageCount = (int)(resultcount / curPageSize) + 1;
                }
            }
            // _currentPage is not taken from the request here; it keeps its current value, which
            // is 1 unless something changed it.
            if (_currentPage == 0)
                _currentPage = 1;
            // For page 3 of 25 results with size 10, StartCount is 21 and EndCount is 25.
            StartCount = ((_currentPage - 1) * curPageSize + 1);
            if (resultcount > (_currentPage * curPageSize))
            {
                EndCount = (int)(_currentPage * curPageSize);
            }
            else
            {
                EndCount = resultcount;
            }

            GetSearchDisplayText();
            if (pageCount > 1)
            {
                StringBuilder s = new StringBuilder();
                StringBuilder s2 = new StringBuilder();
                // Shows a window of page numbers around the current page. With fewer than 10
                // pages, all are shown. Otherwise pages up to 5 show 1 to 10, and later pages show
                // current−5 to current+5 shifted back into range: with 20 pages and page 18, the
                // window 13–23 becomes 10–20.
                int nPagesToShow = 10;
                int nLeftOverSpace = 1;
                if (pageCount < 10)
                {
                    nLeftOverSpace = 1;
                    nPagesToShow = pageCount;
                }
                else
                {
                    if (_currentPage > 5)
                    {
                        nLeftOverSpace = _currentPage - 5;
                        nPagesToShow = _currentPage + 5;
                    }
                    else if (_currentPage > 1)
                    {
                        nLeftOverSpace = 1;
                        nPagesToShow = nLeftOverSpace + 9;
                    }
                    int nTempShift = 0;
                    if (nPagesToShow > pageCount)
                    {
                        nTempShift = nPagesToShow - pageCount;
                        nPagesToShow = pageCount;
                        nLeftOverSpace = nLeftOverSpace - nTempShift;
                    }

                    if (nLeftOverSpace < 1)
                    {
                        nTempShift = 1 - nLeftOverSpace;
                        nLeftOverSpace = 1;
                        nPagesToShow = nPagesToShow + nTempShift;
                        if (nPagesToShow > pageCount)
                        { nPagesToShow = pageCount; }
                    }
                }
                // Each link reads the category tree selection and then calls __LoadSearchResult
                // with this control's ID and the target page.
                s2.Append("<div id=\"navbar\"><ul class=\"jallavikPaging\">");
                if (_currentPage > 1)
                {
                    s2.Append("<li class=\"previous\"><a href=\"#\" onclick=\"EkSearch.ReadCategoryFromTree();__LoadSearchResult(EkSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=" + ((int)_currentPage - 1).ToString() + "');return false;\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("previous") + "&nbsp;</a></li>");
                }
                for (int i = nLeftOverSpace; i <= nPagesToShow; i++)
                {
                    if (_currentPage == i)
                    {
                        s2.Append(@"<li class=""page"">" + i + "</li>");
                    }
                    else
                    {
                        s2.Append(@"<li class=""page""><a href=""#"" onclick=""EkSearch.ReadCategoryFromTree();__LoadSearchResult(EkSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=" + i + "');return false;\">" + i + "</a></li>");
                    }
                }
                if (_currentPage < pageCount)
                {
                    s2.Append("<li class=\"next\"><a href=\"#\" onclick=\"EkSearch.ReadCategoryFromTree();__LoadSearchResult(EkSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=" + ((int)_currentPage + 1).ToString() + "');return false;\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("next") + "</a></li>");
                }
                s2.Append("</ul></div>");

                s.Append(_DisplayText.ToString());
                s.Append(s2.ToString());
                // Text holds the results followed by the page bar.
                Text = s.ToString();
                s = null;
            }
            else
            {
                if (_DisplayText != null && _DisplayText.ToString().Length > 0)
                {
                    Text = _DisplayText.ToString();
                }
            }
            // The taxonomy script always comes last.
            Text = Text + result;
            return resultcount;
        }

        /// <summary>
        /// Return the html UI of search.
        /// </summary>
        /// <param name="supressPostRedirect">ecms parameter.</param>
        /// <returns></returns>
        public virtual string SearchDisplayUI(bool supressPostRedirect)
        {
            // Builds the search UI, hidden fields first. When the box is shown, the Basic and
            // Advanced tabs, the basic box, the hidden advanced form and the default result div
            // follow. When the box is hidden, only the wrapper and the default result div are
            // written.
            StringBuilder sSearch = new StringBuilder();
            sSearch.Append(GetHiddenInputFields(FolderID.ToString(), LanguageID));
            string s = string.Empty;

            if ((ShowSearchBoxAlways == true))
            {
                // Render the search box
                s += Environment.NewLine;
                s += "<div class=\"jallavikSearch\">";
                s += Environment.NewLine;
                //Basic AND Advanced Search Tabs
                s += "<ul class=\"searchNavigation\">";
                s += Environment.NewLine;
                s = s + "<li><a id=\"basicTermsAnchor\" class=\"selected\" href=\"#\" onclick=\"EkSearch.doBasic('normal');return false;\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl basic search") + "</a></li>";
                s += Environment.NewLine;
                if (EnableAdvancedLink)
                {
                    s = s + "<li><a id=\"advancedTermsAnchor\" href=\"#\" onclick=\"EkSearch.doAdvanced('advanced');return false;\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl advanced search") + "</a></li>";

                }
                s += "</ul>";

                //Basic AND Advanced Search inputs
                s += "<div class=\"searchWrapper\">";
                s += Environment.NewLine;
                sSearch.Append(s);
                sSearch.Append("<div id=\"basicTerms\">");
                sSearch.Append(Environment.NewLine);
                sSearch.Append(GetSearchBox(FolderID.ToString(), LanguageID));
                sSearch.Append(Environment.NewLine);
                sSearch.Append("</div>");
                sSearch.Append(Environment.NewLine);
                sSearch.Append("<div id=\"advancedTerms\" style=\"display:none\">");
                sSearch.Append(Environment.NewLine);
                sSearch.Append(GetAdvancedSearch());
                sSearch.Append(Environment.NewLine);
                sSearch.Append("</div>");
                // The result container is written only for the default ResultTagId. RenderContents
                // looks for exactly this markup to inject automatic search results.
                if (ResultTagId == "__ecmsearchresult")
                {
                    sSearch.Append("<div id=\"__ecmsearchresult\" class=\"searchResults\"> </div>");
                }
                sSearch.Append(Environment.NewLine);
                sSearch.Append("</div>");
                sSearch.Append(Environment.NewLine);
                
                sSearch.Append("</div>");
            }
            else if (!ShowSearchBoxAlways)
            {
                sSearch.Append("<div class=\"jallavikSearch\">");
                sSearch.Append("<div class=\"searchWrapper\">");
                if (ResultTagId == "__ecmsearchresult")
                {
                    sSearch.Append("<div id=\"__ecmsearchresult\" class=\"searchResults\"> </div>");
                }
                sSearch.Append("</div>");
                sSearch.Append("</div>");
            }

            return (sSearch.ToString());
        }

        #endregion

        #region ControlBase implementations

        /// <summary>
        /// Used to fill the data on the control.
        /// </summary>
        public override void Fill()
        {
            // this is use to not run fill for this control as some functions are executed second that are 
            // suppose to be ran before fill.
            _FillCount++;
            // Searches and builds output only when a property change has marked the control dirty.
            // SetClean then stops later Fill calls from repeating the work until the next change.
            if (Dirty)
            {

                CheckForNullPage();
                ReadAll();
                BuildOutput();
            }
            SetClean(); //Prevents loop by not Refilling.            
        }

        #endregion
        /// <summary>
        /// Returns the HTML as given; no wrapping element is added here.
        /// </summary>
        public override string Wrap(string Html)
        {
            return (Html);
        }

        #region Overridden Protected Methods

        /// <summary>
        ///  Creates the REsultString for Display text.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            // When Hide is true, the design-time placeholder text is written instead of the search
            // UI.
            if (Hide == false)
            {
                string outputText = string.Empty;
                if (this.DesignMode == false)
                {
                    // Unless LoadSearch has run, the query string can start a search. A non-empty
                    // searchtag searches tags for that text; otherwise searchtext searches with an
                    // optional searchfor type and folderid.
                    if (!_postbackSearch)
                    {
                        _autoSearch = false;
                        _tagName = string.Empty;
                        string defaultSearchFor = "all";                        
                        if (HttpContext.Current.Request.QueryString["searchtag"] != null)
                        {
                            _tagName = HttpContext.Current.Request.QueryString["searchtag"];
                            
                            // An empty searchtag starts nothing.
                            if (_tagName.Length > 0)
                            {
                                _autoSearch = true;
                                _desSearchFor = SearchDocumentType.tags;
                                defaultSearchFor = SearchDocumentType.tags.ToString();
                            }
                        }
                        else if (HttpContext.Current.Request.QueryString["searchtext"] != null)
                        {
                            _autoSearch = true;                           
                            _tagName = HttpContext.Current.Request.QueryString["searchtext"];
                            if(HttpContext.Current.Request.QueryString["searchfor"] != null)
                            {
                                string tmp = HttpContext.Current.Request.QueryString["searchfor"];
                                // An unknown searchfor name is ignored, and the previous type is
                                // kept.
                                try
                                {
                                    SearchDocumentType SearchType = (SearchDocumentType)Enum.Parse(typeof(SearchDocumentType), tmp);
                                    _desSearchFor = SearchType;
                                }
                                catch
                                {
                                }
                            }
                            
                           
                            if(HttpContext.Current.Request.QueryString["folderid"] != null)
                            {
                                string tmp = HttpContext.Current.Request.QueryString["folderid"];
                                int foldId = 0;
                                 // A folderid that is not a whole number, or is negative, is
                                 // ignored. A valid value is stored directly, without marking the
                                 // control dirty.
                                 if (Int32.TryParse(tmp, out foldId))
                                 {
                                    if (foldId >= 0)
                                    {
                                        _folderID = foldId;
                                        
                                    }
                                 }
                                    
                            }
                        }
                        outputText = SearchDisplayUI(false);
                        if (_autoSearch)
                        {
                            // The automatic search always shows page 1. MakePaging runs before
                            // GetSearchDisplayText because it sets StartCount and EndCount, which
                            // the header uses.
                            int resultcount = DoSearch(_currentPage, _tagName, defaultSearchFor);
                            string strPaging = MakePaging(resultcount);
                            string strData = GetSearchDisplayText();
                            string strTaxonomyTree = "";
                            if (ShowCategories == true && ShowSearchBoxAlways == true)
                            {
                                strTaxonomyTree = "<script type=\"text/javascript\" defer=\"true\">";
                                strTaxonomyTree = strTaxonomyTree + "if (typeof(EkSearch)!='undefined') EkSearch.loadTaxonomy('" + _categoryXml.Replace("'", "\\'") + "','control=" + ResultTagId + "&__ecmcurrentpage=1'); ";
                                strTaxonomyTree += "</script>";
                            }
                            strData = strData + strTaxonomyTree;
                            if ((strData != null) && (strData.Length > 0))
                            {
                                // Results and paging are injected by replacing the exact empty
                                // result div that SearchDisplayUI writes for the default
                                // ResultTagId.
                                outputText = outputText.Replace("<div id=\"__ecmsearchresult\" class=\"searchResults\"> </div>", "<div id=\"__ecmsearchresult\" class=\"searchResults\">" + strData + strPaging + "</div>");
                            }
                        }
                    }
                    else 
                    {
                        outputText = SearchDisplayUI(false);
                    }
                }
                else
                {
                    StringBuilder s = new StringBuilder();
                    s.Append("<p><a href=\"#\" style=\"padding:.25em;border:1px solid blue;\">Basic Search</a><a href=\"#\" style=\"padding:.25em;border:1px solid blue;\">Advanced Search</a></p>");
                    s.Append("<p><input type=\"text\"><input type=\"button\" value=\"Search\"></p>");
                    outputText = s.ToString();
                }                
                // Every '__ecmcurrentpage' is prefixed with 'control=' and this control's ID, and
                // validateKey gets the ID as a second argument, so callbacks and key checks name
                // this control when several are on a page.
                writer.Write(outputText.Replace("__ecmcurrentpage", "control=" + ResultTagId + "&amp;__ecmcurrentpage").Replace("EkSearch.validateKey(event)", "EkSearch.validateKey(event,'" + ResultTagId +"')"));
            }
            else
            {
                writer.Write(DesignTimeParse("WebSearch[FolderID=" + FolderID.ToString() + "]"));

            }
            base.RenderContents(writer);
        }

        protected override void OnInit(EventArgs e)
        {
            DoInitFill = false; // prevent base from calling Fill() in Init
            if ((this.DesignMode == false))
            {
                // Outside design mode the stylesheets and jQuery are registered during Init,
                // before any rendering.
                AddCssLink();
                RegisterJQueryScript();
            }
            base.OnInit(e);
        }

        protected override void Render(HtmlTextWriter writer)        
        {
            // GetCallbackEventReference returns the script call that sends 'args' to
            // RaiseCallbackEvent and passes the result to EkSearchResult.displayResult, or an
            // error to EkSearchResult.displayError.
            string retvalue = Page.ClientScript.GetCallbackEventReference(this, "args", "EkSearchResult.displayResult", "context", "EkSearchResult.displayError", false);
            // __LoadSearchResult shows the loading message for this control's result element, puts
            // the context string (control and page) in front of the arguments, and then makes the
            // callback.
            writer.Write("<script type=\"text/javascript\"><!--//--><![CDATA[//><!--" + Environment.NewLine + "function __LoadSearchResult(args,context){ShowLoadingMessage(\"" + ResultTagId.ToString().Trim() + "\"); args=context+\"&\"+args;" + retvalue + "}" + Environment.NewLine + "//--><!]]></script>");
            // Client scripts are written from the application path's java folder; the tree-view
            // plugin is added only when categories are shown.
            writer.Write("<script type=\"text/javascript\" src=\"" + _appPath + "java/newsearch.js\"></script>");
            writer.Write("<script type=\"text/javascript\" src=\"" + _appPath + "java/determineoffice.js\"></script>");

            //plugin javascript
            writer.Write("<script type=\"text/javascript\" src=\"" + _appPath + "java/plugins/string/jallavik.string.js\"></script>");
            if (ShowCategories == true)
                writer.Write("<script type=\"text/javascript\" src=\"" + _appPath + "java/plugins/treeview/jallavik.treeview.js\"></script>");


            // Sets EkSearch.imagepath to the application's images/application folder.
            writer.Write("<script type=\"text/javascript\"><!--//--><![CDATA[//><!--" + Environment.NewLine + "EkSearch.imagepath = \"" + _appPath + "images/application\";" + Environment.NewLine + "//--><!]]></script>");     
            base.Render(writer);
        }

        /// <summary>
        /// Override virtual method from base (Jallavik)
        /// </summary>
        protected override void BuildOutput()
        {
            // Builds Text during Fill. It writes the search UI when Text is empty and this is
            // either not a postback or the box is always shown; on a postback it then appends the
            // formatted results.
            _isPostBack = false;
            if ((DesignTime == false))
            {
                // Try to see if is post. 
                try
                {
                    _isPostBack = CheckForPostback();
                }
                catch (Exception)
                {
                }
            }
            // Nothing is rebuilt when Text already holds content.
            if (Text.Trim() == string.Empty)
            {
                Text = string.Empty;
                
                if (_isPostBack == false || ShowSearchBoxAlways)
                {
                    try
                    {
                        string outputText = string.Empty;
                        if ((this.DesignMode == false))
                        {
                            outputText = SearchDisplayUI(false);
                        }
                        else
                        {
                            StringBuilder _StringBuilder = new StringBuilder();
                            _StringBuilder.Append("<p><a href=\"#\" style=\"padding:.25em;border:1px solid blue;\">Basic Search</a><a href=\"#\" style=\"padding:.25em;border:1px solid blue;\">Advanced Search</a></p>");
                            _StringBuilder.Append("<p><input type=\"text\"><input type=\"button\" value=\"Search\"></p>");
                            outputText = _StringBuilder.ToString();
                        }


                        // Empty UI output, a WsDneException, a null reference or any other
                        // exception all fall back to the design-time placeholder; only the general
                        // case records _Error.
                        if (outputText.Trim() != string.Empty)
                        {
                            Text = outputText.Trim();
                        }
                        else
                        {
                            Text = DesignTimeParse("SearchBlock[FolderID=" + FolderID + "]");

                        }
                    }
                    catch (WsDneException)
                    {
                        Text = DesignTimeParse("SearchBlock[FolderID=" + FolderID + "]");

                    }
                    catch (NullReferenceException)
                    {
                        Text = DesignTimeParse("SearchBlock[FolderID=" + FolderID + "]");
                    }
                    catch (Exception e)
                    {
                        Text = DesignTimeParse("SearchBlock[FolderID=" + FolderID + "]");
                        _Error = e.ToString();
                    }

                }
                if (_isPostBack)
                {
                    string outputdesplay = string.Empty;

                    // Template output already built in _DisplayText is reused. Otherwise XML is
                    // built from the table when needed, and GetDisplayString produces the output.
                    if ((_DisplayText != null) && (_DisplayText.ToString().Length > 0) && (_searchTemplate.Length > 0))
                    {
                        outputdesplay = _DisplayText.ToString();
                    }
                    else
                    {
                        if (_table != null)
                        {
                            // XML is built only when the document is still empty.
                            if (_table.Rows.Count > 0 && XmlDoc.InnerXml == "")
                            {
                                if ((DisplayXslt != "None - Databind Only") && (MarkupLanguage.Length <= 0) && (_searchTemplate.Length <= 0))
                                {
                                    _customXslt = true;
                                }
                                MakeSearchResponseData();
                                CreateXml();

                            }
                            else if (_table.Rows.Count == 0)
                            {
                                _Doc.LoadXml("<Collection></Collection>");
                            }
                        }                        
                        // Text is saved and restored around GetDisplayString, so anything that
                        // call does to Text cannot replace the UI already there.
                        string outText = Text;
                        outputdesplay = GetDisplayString();
                        Text = outText;                        
                    }

                    // Without results only the error text is appended, after a line break.
                    if (_hasResults == false)
                    {
                        if (_Error != "")
                        {
                            Text = Text + "<br />" + _Error;
                        }
                    }
                    else
                    {
                        Text = Text + outputdesplay;
                    }
                }
            }
            
        }

        protected override string LoadTemplate()
        {
            // Compares DisplayXslt with the XsltTypeConverter's standard values by position. The
            // second value selects the navigation template, the third the teaser template and the
            // fourth the ordered-list template, which leaves _bTeaser unchanged. Any other value
            // clears _bTeaser and returns an empty template.
            XsltTypeConverter xtc = new XsltTypeConverter();
            TypeConverter.StandardValuesCollection myCol = new TypeConverter.StandardValuesCollection(xtc.GetStandardValues());

            if (myCol[1].ToString() == DisplayXslt)
            {
                _bTeaser = false;
                return _navigationTemplate;
            }
            if (myCol[2].ToString() == DisplayXslt)
            {
                _bTeaser = true;
                return _teaserTemplate;
            }
            if (myCol[3].ToString() == DisplayXslt)
            {
                return _orderedlistTemplate;
            }

            _bTeaser = false;
            return "";

        }

        protected override void CreateXml()
        {
            try
            {
                // Builds the XML document: a Collection with SuggestedResults, TotalResults,
                // StartCount, EndCount, TimeTaken and SearchText, then one Content element for
                // each entry in _searchResponseList. Text values pass through NormalizeXml.
                // Failures are stored in _Error.
                if (_table.Rows.Count > 0)
                {
                    // Xml generation                    
                    StringBuilder sbSearchResponseData = new StringBuilder();
                    StringBuilder sb = new StringBuilder();

                    if (m_suggestedResultTable != null && m_suggestedResultTable.Rows.Count > 0)
                    {
                        DataRowCollection rows = m_suggestedResultTable.Rows;
                        for (int i = 0; i < m_suggestedResultTable.Rows.Count; i++)
                        {
                            // Suggested teasers are HTML-decoded, optionally stripped of tags, and
                            // truncated the same way as result teasers.
                            sbSearchResponseData.Append("<SuggestedResult>");
                            sbSearchResponseData.Append("<Title>" + NormalizeXml(m_suggestedResultTable.Rows[i].ItemArray[1].ToString()) + "</Title>");
                            sbSearchResponseData.Append("<QuickLink>" + NormalizeXml(m_suggestedResultTable.Rows[i].ItemArray[2].ToString()) + "</QuickLink>");
                            sbSearchResponseData.Append("<Teaser>" + NormalizeXml(LimitStringLength(Optional_StripHtmlTags(System.Web.HttpUtility.HtmlDecode(m_suggestedResultTable.Rows[i].ItemArray[0].ToString())), MaxTeaserLength, true)) + "</Teaser>");
                            sbSearchResponseData.Append("</SuggestedResult>");
                        }
                    }
                    sb.Append("<Collection>");
                    sb.Append("<SuggestedResults>");
                    if (sbSearchResponseData.ToString().Length > 0)
                    {
                        sb.Append(sbSearchResponseData.ToString());
                    }
                    sb.Append("</SuggestedResults>");
                    sb.Append("<TotalResults>");
                    sb.Append(_resultCount.ToString());
                    sb.Append("</TotalResults>");
                    sb.Append("<StartCount>");
                    sb.Append(StartCount.ToString());
                    sb.Append("</StartCount>");
                    sb.Append("<EndCount>");
                    sb.Append(EndCount.ToString());
                    sb.Append("</EndCount>");
                    NumberFormatInfo nfi;
                    nfi = new CultureInfo(CultureInfo.CurrentCulture.LCID).NumberFormat;
                    nfi.NumberDecimalDigits = 2;
                    sb.Append("<TimeTaken>");
                    sb.Append(TimeTaken.ToString("N", nfi));
                    sb.Append("</TimeTaken>");
                    sb.Append("<SearchText>");
                    sb.Append(NormalizeXml(SearchText.ToString()));
                    sb.Append("</SearchText>");
                    foreach (Jallavik.Cms.WebSearch.SearchData.SearchResponseData data in _searchResponseList)
                    {
                        sb.Append("<Content>");
                        sb.Append("<ID>" + data.ContentID + "</ID>");
                        sb.Append("<Type>" + GetEnumFromValue(data.ContentType) + "</Type>");
                        sb.Append("<Title>" + NormalizeXml(data.Title.ToString()) + "</Title>");
                        sb.Append("<QuickLink>" + NormalizeXml(data.QuickLink.ToString()) + "</QuickLink>");

                        // Forms get an empty Teaser element.
                        if (IsCmsForm(data.ContentType))
                        {
                            sb.Append("<Teaser></Teaser>");
                        }
                        else
                        {
                            sb.Append("<Teaser>" + NormalizeXml(LimitStringLength(Optional_StripHtmlTags(System.Web.HttpUtility.HtmlDecode(data.Summary.ToString())), MaxTeaserLength, true)) + "</Teaser>");
                            
                        }
                        // Dates are converted from UTC to the user's time zone.
                        sb.Append("<DateModified>"+Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(data.DateModified,((CommonApiBase)CommonApi.Current).RequestInformationRef.UserTimeZone)+"</DateModified>");
                        // LastAuthor must not be null here; its first two space-separated words
                        // become the first and last name.
                        string[] authArr = data.LastAuthor.ToString().Split(' ');
                        sb.Append("<LastEditorFname>" + authArr[0] + "</LastEditorFname>");
                        if (authArr.Length > 1)
                        {
                            sb.Append("<LastEditorLname>" + authArr[1] + "</LastEditorLname>");
                        }
                        sb.Append("<FolderID>" + (data.FolderID).ToString() + "</FolderID>");
                        sb.Append("<Highlight>" + NormalizeXml(SearchText) + "</Highlight>");
                        sb.Append("<DateCreated>"+Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(data.DateCreated, ((CommonApiBase)CommonApi.Current).RequestInformationRef.UserTimeZone) + "</DateCreated>");
                        sb.Append("<Characterization>" + NormalizeXml(data.Characterization) + "</Characterization>");

                        // FilePath carries the QuickLink for CMS item types and the derived file
                        // path for other types.
                        if (IsCmsForm(data.ContentType) || IsCmsContent(data.ContentType) || IsCmsMultiMedia(data.ContentType) || IsCmsDiscussion(data.ContentType) || IsCmsXmlContent(data.ContentType))
                        {
                            sb.Append("<FilePath>" + NormalizeXml(data.QuickLink) + "</FilePath>");
                        }
                        else
                        {
                            sb.Append("<FilePath>" + NormalizeXml(data.FilePath) + "</FilePath>");
                        }
                        sb.Append("<LibraryTypeID>0</LibraryTypeID>");
                        sb.Append("<Icon><FileName>" + data.ImageIcon + "</FileName></Icon>");
                        // CMSSize is the raw byte count.
                        sb.Append("<CMSSize>" + (data.Size).ToString() + "</CMSSize>");
                        sb.Append("</Content>");
                    }
                    sb.Append("</Collection>");
                    
                    _Doc.LoadXml(sb.ToString());
                }
                else if(_table.Rows.Count == 0)
                {
                    
                    _Doc.LoadXml("<Collection></Collection>");
                }
            }                
            catch (Exception e)
            {
                _Error = e.ToString();
            }
        }
        private string GetEnumFromValue(int enumVal)
        {
           string enumName ="";
            // Maps the numeric content type to the name written into the XML Type element. 101,
            // 104 and 10 all give Assets, and any unlisted number gives Content.
            switch(enumVal)
            {
                case 1:
                enumName = "Content";
                break;
                case 2:
                enumName = "Forms";
                break;
                case 7:
                enumName = "Library";
                break;
                case 104:
                enumName = "Assets";
                break;
                case 101:
                enumName = "Assets";
                break;
                case 9:
                enumName = "NonImageLibrary";
                break;
                case 99:
                enumName = "NonLibraryContent";
                break;
                case 98:
                enumName = "NonLibraryForms";
                break;
                case 10:
                enumName = "Assets";
                break;
                case 14:
                enumName = "Smart Form";
                break;
                case 3:
                enumName = "Archive Content";
                break;
                case 4:
                enumName = "Archive Forms";
                break;
                case 12:
                enumName = "Archive Media";
                break;
                case 13:
                enumName = "BlogComments";
                break;
                default:
                enumName = "Content";
                break;
            }
            return enumName;
        }
        /// <summary>
        /// Used by RenderContents' automatic search. It always treats the current page as 1, sets
        /// StartCount and EndCount, and returns the page bar, or an empty string when there is one
        /// page or no result. The window arithmetic is the same as in LoadSearch.
        /// </summary>
        protected string MakePaging(int record_count)
        {
            string result = string.Empty;
            if (record_count > 0)
            {
                int pageCount;
                int curPageSize = ResultsPageSize;
                pageCount = 1;
                _currentPage = 1;
                if (record_count > 0)
                {
                    if (curPageSize > 0)
                    {
                        if ((record_count % curPageSize) == 0)
                        {
                            pageCount = (int)(record_count / curPageSize);
                        }
                        else
                        {
                            pageCount = (int)(record_count / curPageSize) + 1;
                        }
                    }
                }
                if (_currentPage == 0)
                    _currentPage = 1;
                // With page 1, StartCount is 1 and EndCount is the page size, or the total when
                // that is smaller.
                StartCount = ((_currentPage - 1) * curPageSize + 1);
                if (record_count > (_currentPage * curPageSize))
                {
                    EndCount = (int)(_currentPage * curPageSize);
                }
                else
                {
                    EndCount = record_count;
                }

                if (pageCount > 1)
                {
                    StringBuilder s2 = new StringBuilder();
                    int nPagesToShow = 10;
                    int nLeftOverSpace = 1;
                    if (pageCount < 10)
                    {
                        nLeftOverSpace = 1;
                        nPagesToShow = pageCount;
                    }
                    else
                    {
                        if (_currentPage > 5)
                        {
                            nLeftOverSpace = _currentPage - 5;
                            nPagesToShow = _currentPage + 5;
                        }
                        else if (_currentPage > 1)
                        {
                            nLeftOverSpace = 1;
                            nPagesToShow = nLeftOverSpace + 9;
                        }
                        int nTempShift = 0;
                        if (nPagesToShow > pageCount)
                        {
                            nTempShift = nPagesToShow - pageCount;
                            nPagesToShow = pageCount;
                            nLeftOverSpace = nLeftOverSpace - nTempShift;
                        }

                        if (nLeftOverSpace < 1)
                        {
                            nTempShift = 1 - nLeftOverSpace;
                            nLeftOverSpace = 1;
                            nPagesToShow = nPagesToShow + nTempShift;
                            if (nPagesToShow > pageCount)
                            { nPagesToShow = pageCount; }
                        }
                    }
                    s2.Append("<div id=\"navbar\"><ul class=\"jallavikPaging\">");
                    if (_currentPage > 1)
                    {
                        s2.Append(@"<li class=""previous""><a href=""#"" onclick=""EkSearch.ReadCategoryFromTree();__LoadSearchResult(EkSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=" + ((int)_currentPage - 1).ToString() + @"');return false;"">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("previous") + "&nbsp;</a></li>");
                    }
                    for (int i = nLeftOverSpace; i <= nPagesToShow; i++)
                    {
                        if (_currentPage == i)
                        {
                            s2.Append(@"<li class=""page"">" + i + "</li>");
                        }
                        else
                        {
                            s2.Append(@"<li class=""page""><a href=""#"" onclick=""EkSearch.ReadCategoryFromTree();__LoadSearchResult(EkSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=" + i + "');return false;\">" + i + "</a></li>");
                        }
                    }
                    if (_currentPage < pageCount)
                    {
                        s2.Append(@"<li class=""next""><a href=""#"" onclick=""EkSearch.ReadCategoryFromTree();__LoadSearchResult(EkSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=" + ((int)_currentPage + 1).ToString() + "');return false;\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("next") + "</a></li>");
                    }
                    s2.Append("</ul></div>");
                    result = s2.ToString();

                    s2 = null;
                }
            }
            return (result);
        }

        #endregion

        #endregion Methods
       #region ICallbackEventHandler members
        /// <summary>
        /// ASP.NET calls this after RaiseCallbackEvent in the same callback request; it returns the
        /// HTML and script built there.
        /// </summary>
        public string GetCallbackResult()
        {
            return _callbackresult;
        }

        /// <summary>
        /// Handles a client callback from __LoadSearchResult. The argument string is parsed as a
        /// query string holding the control, the page and the form values. The method builds the
        /// query from the basic or advanced fields, runs DoSearch, and stores the results, the page
        /// bar and a trailing script in _callbackresult.
        /// </summary>
        public void RaiseCallbackEvent(string eventArgs)
        {
            _callbackresult = "";
            int pageCount = 1;
            _currentPage = 1;
            NameValueCollection PostBackData = new NameValueCollection();
            PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);
            // A missing page converts to 0, which is turned into 1 before paging.
            _currentPage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
            // A missing or zero starting folder converts to 0 and keeps the current FolderID.
            long startingFolderId = Convert.ToInt64(PostBackData["ecmstartingfolder"]);
            string strCookieSearch = "";
            if (startingFolderId > 0)
            {
                FolderID = startingFolderId;
            }
            int resultcount = 0;
            string searchText="";
            string outerText="";
            string notText="";
            string orText="";
            string innerText="";
            // Advanced mode joins the four word fields into one query through GetAdvancedQuery.
            // MakePropertyValSearch then appends the property filters to that query text and
            // builds the filter expressions.
            if (PostBackData["ecmsearchmode"] == "advanced")
            {
                if (PostBackData["ecm_q"].Trim() != "")
                {
                    outerText = PostBackData["ecm_q"].Trim();

                }
                if (PostBackData["ecm_epq"].Trim() != "")
                {
                    // The exact-phrase field is stored untrimmed.
                    innerText = PostBackData["ecm_epq"];
                }
                if (PostBackData["ecm_oq"].Trim() != "")
                {
                    orText = PostBackData["ecm_oq"].Trim();

                }
                if (PostBackData["ecm_eq"].Trim() != "")
                {
                    notText = PostBackData["ecm_eq"].Trim();

                }


                searchText = new SearchConverter().GetAdvancedQuery(outerText, notText, orText, innerText);
                MakePropertyValSearch(PostBackData, ref searchText);

                // The advanced query is also written back into the search box through
                // EkSearch.SetSearchBox, with backslashes doubled and the text HTML-encoded.
                strCookieSearch = "<script type=\"text/javascript\" defer=\"true\">EkSearch.SetSearchBox('" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(EncodeJavascriptString(searchText)) + "');";
            }
            else
            {
                // Basic mode prefers the hidden ecmsearchtext and falls back to the keyword field
                // when it is empty.
                if (PostBackData["ecmsearchtext"] == "")
                {
                    searchText = PostBackData["ecmBasicKeywords"].Trim(); 
                }
                else
                {
                    searchText = PostBackData["ecmsearchtext"].Trim();
                }
                // A query containing #filename, in any case, is rewritten by Utils.FixFileName.
                if (searchText.IndexOf("#filename", 0, StringComparison.InvariantCultureIgnoreCase) >= 0)
                {
                    searchText = Jallavik.Cms.WebSearch.Utils.FixFileName(searchText).Trim();
                }
                strCookieSearch = "<script type=\"text/javascript\" defer=\"true\">";
            }
            // For the cookie script, each '<' gets a following space, single quotes become &#39;
            // and backslashes are doubled.
            string strEncSrch = searchText;
            if (searchText.Contains("<"))
            {
                strEncSrch = searchText.Replace("<", "< ");
            }
            strCookieSearch = strCookieSearch + "if (typeof(EkSearch)!='undefined') EkSearch.SetPostBackCookie('" + EncodeJavascriptString(strEncSrch.Replace("'", "&#39;")) + "', '" + (_currentPage).ToString() + "'); ";

            if (_currentPage == 1 && Context.Cache[searchText] == null)
            {
                Context.Cache.Remove(searchText);
            }
            // The page size is the provider's unless the control's size is something other than 10
            // and differs from it.
            int curPageSize = Jallavik.Cms.WebSearch.Manager.Provider.PageSize;
            if (_pageSize != 10)
            {
                if (_pageSize != curPageSize)
                {
                    curPageSize = _pageSize;
                }
            }            
            ResultsPageSize = curPageSize;
            // The posted type name selects SearchFor and the matching basic type; unmatched types
            // fall back to Site.
            SearchFor = (SearchDocumentType)Utils.StringToEnum(typeof(SearchDocumentType), PostBackData["ecmSearchForTypes"].Trim());
            switch (SearchFor)
            {
                case SearchDocumentType.all:
                    BasicSearchType = BasicSearchTypes.Site;
                    break;
                case SearchDocumentType.html:
                    BasicSearchType = BasicSearchTypes.HTML;
                    break;
                case SearchDocumentType.documents:
                    BasicSearchType = BasicSearchTypes.Documents;
                    break;
                case SearchDocumentType.images:
                    BasicSearchType = BasicSearchTypes.Images;
                    break;
                case SearchDocumentType.multiMedia:
                    BasicSearchType = BasicSearchTypes.Multimedia;
                    break;
                case SearchDocumentType.tags:
                    BasicSearchType = BasicSearchTypes.Tags;
                    break;
                case SearchDocumentType.pageBuilder:
                    BasicSearchType = BasicSearchTypes.PageBuilder;
                    break;
                default:
                    BasicSearchType = BasicSearchTypes.Site;
                    break;
            }
           
            // A posted category selection replaces the current one; an absent or empty value
            // clears it.
            if (PostBackData["ecmSelTaxCategory"] != null && PostBackData["ecmSelTaxCategory"].Length > 0)
            {
                _searchCategories = PostBackData["ecmSelTaxCategory"];
            }
            else
            {
                _searchCategories = "";
            }
            // DoSearch receives the raw posted type string, which becomes _searchFor for the
            // image-layout checks.
            resultcount = DoSearch(_currentPage, searchText, PostBackData["ecmSearchForTypes"]);
            if (ShowCategories == true && ShowSearchBoxAlways == true)
                strCookieSearch = strCookieSearch + "if (typeof(EkSearch)!='undefined') EkSearch.loadTaxonomy('" + _categoryXml.Replace("'", "\\'") + "','control=" + ResultTagId + "&__ecmcurrentpage=1'); ";
            // When the page reported analytics, the script tells the client to clear them.
            if (PostBackData["ecmSearchAnalytics"] != null && PostBackData["ecmSearchAnalytics"].ToString() == "1")
            {
                strCookieSearch += "if (typeof(EkSearch)!='undefined') EkSearch.ClearSearchAnalytics(); ";
            }
            strCookieSearch += "</script>";

            // The page count, StartCount and EndCount follow the same arithmetic as LoadSearch: 25
            // results of size 10 on page 2 give 3 pages and rows 11 to 20.
            if (resultcount > 0 && curPageSize > 0)
            {
                if (resultcount % curPageSize == 0)
                {
                    pageCount = (int)(resultcount / curPageSize);
                }
                else
                {
                    pageCount = (int)(resultcount / curPageSize) + 1;
                }
            }
            if (_currentPage == 0)
                _currentPage = 1;
            StartCount = ((_currentPage - 1) * curPageSize + 1);
            if (resultcount > (_currentPage * curPageSize))
            {
                EndCount = (int)(_currentPage * curPageSize);
            }
            else
            {
                EndCount = resultcount;
            }

            GetSearchDisplayText();
            if (pageCount > 1)
            {
                StringBuilder s = new StringBuilder();
                StringBuilder s2 = new StringBuilder();
                int nPagesToShow = 10;
                int nLeftOverSpace = 1;
                if (pageCount < 10)
                {
                    nLeftOverSpace = 1;
                    nPagesToShow = pageCount;
                }
                else
                {
                    if (_currentPage > 5)
                    {
                        nLeftOverSpace = _currentPage - 5;
                        nPagesToShow = _currentPage + 5;
                    }
                    else if (_currentPage > 1)
                    {
                        nLeftOverSpace = 1;
                        nPagesToShow = nLeftOverSpace + 9;
                    }
                    int nTempShift = 0;
                    if (nPagesToShow > pageCount)
                    {
                        nTempShift = nPagesToShow - pageCount;
                        nPagesToShow = pageCount;
                        nLeftOverSpace = nLeftOverSpace - nTempShift;
                    }

                    if (nLeftOverSpace < 1)
                    {
                        nTempShift = 1 - nLeftOverSpace;
                        nLeftOverSpace = 1;
                        nPagesToShow = nPagesToShow + nTempShift;
                        if (nPagesToShow > pageCount)
                        { nPagesToShow = pageCount; }
                    }
                }
                s2.Append("<div id=\"navbar\"><ul class=\"jallavikPaging\">");
                if (_currentPage > 1)
                {

                    s2.Append(@"<li class=""previous""><a href=""#"" onclick=""EkSearch.ReadCategoryFromTree();__LoadSearchResult(EkSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=" + ((int)_currentPage - 1).ToString() + @"');return false;"">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("previous") + "&nbsp;</a></li>");
                }
                for (int i = nLeftOverSpace; i <= nPagesToShow; i++)
                {
                    if (_currentPage == i)
                    {
                        s2.Append(@"<li class=""page"">" + i + "</li>");
                    }
                    else
                    {
                        s2.Append(@"<li class=""page""><a href=""#"" onclick=""EkSearch.ReadCategoryFromTree();__LoadSearchResult(EkSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=" + i + "');return false;\">" + i + "</a></li>");
                    }
                }
                if (_currentPage < pageCount)
                {
                    s2.Append(@"<li class=""next""><a href=""#"" onclick=""EkSearch.ReadCategoryFromTree();__LoadSearchResult(EkSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=" + ((int)_currentPage + 1).ToString() + "');return false;\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("next") + "</a></li>");
                }
                s2.Append("</ul></div>");

                s.Append(_DisplayText.ToString());
                s.Append(s2.ToString());
                // With more than one page the result is the rows followed by the page bar.
                _callbackresult = s.ToString();
                s = null;
            }
            else
            {
                if (_DisplayText != null && _DisplayText.ToString().Length > 0)
                {
                    _callbackresult = _DisplayText.ToString();
                }
            }
            // The script block is always appended after the HTML.
            _callbackresult += strCookieSearch;
        }
        #endregion
        #endregion
        #endregion
    }
}
