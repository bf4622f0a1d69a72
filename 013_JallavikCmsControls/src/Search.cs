/*
 * Provides an ASP.NET search control that renders the CMS search form and, on a search postback or
 * a client callback, runs a full-text search and shows the hits. A request is built from the
 * posted values (GetSearchRequest) and adjusted by the control's own settings
 * (OverrideFormValues). DoSearch then calls the web-search provider through
 * MakeSearchResponseData, fills the row table behind the data-binding interfaces, and, for a
 * built-in template, writes the result HTML itself; otherwise CreateXml turns the hits into XML
 * for XSLT display. Fill runs ReadAll before BuildOutput, so the search state is ready before Text
 * is composed, and with EnableAjax the results come back through RaiseCallbackEvent with paging.
 */
namespace Jallavik.Cms.Controls
{
    using System.Drawing.Design;
    using System;
    using System.Collections;
    using System.Collections.Specialized;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.ComponentModel;
    using System.Xml;
    using System.Data;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.WebSearch;
    using CustomSearchItem = Jallavik.Cms.WebSearch.SearchData.MetaData;
    using SearchData = Jallavik.Cms.WebSearch.SearchData;

    /// <summary>
    /// This control is used to Search for Content in the Jallavik Content Management
    /// System.  There are many ways to customize both how the search runs (i.e. What content
    /// types to search, the content's folder depth, etc.) and the presentation of the results.
    /// </summary>
    /// <remarks>
    /// 
    /// To change the template for your Search Results, edit your XSLT file.
    /// There are multiple templates within your XSLT file: <para>
    /// 1) ecmNavigation  - Use this for a simple link with just a title to the content.</para>
    /// <para>
    /// 2) ecmSummary - Use this for a list of links to your content along with the content's summary.</para>
    /// <para>
    /// 3) ecmSummaryPlusImage - Use this for a list of links to your content along with the content's summary and image. 
    /// When doing a search and using this template, you should specify a folder path, where there are images,
    /// for the search to look in.  The search will resolve your image by setting FolderId and converting it to 
    /// the content id, and then search for an image with an id of ECMId.bmp</para> 
    /// <para>
    /// 4) ecmTeaser - Use this for a list of links to your content along with the content's teaser.  The teaser is similar to a summary in that
    /// it outlines what the content is about; however, it is traditionally shorter than an actual summary.</para>
    /// <para>
    /// 5) ecmTeaserWithImages - Use this for a list of links to your content along with the content's teaser and image.
    /// When doing a search and using this template, you should specify a folder path, where there are images,
    /// for the search to look in.  The search will resolve your image by setting FolderId and converting it to 
    /// the content id, and then search for an image with an id of ECMId.bmp. 
    /// Within your XSLT file there is an include file "TeaserWithImages.xsl" (see below). Within that file there is a template, "displayTeasers" which
    /// relies on several different parameters.  You may need to edit these to fit the format for your images and path of your images.
    /// </para>
    /// </remarks>
    [DefaultProperty("FolderID")]    
    [ToolboxData("<{0}:Search runat=server></{0}:Search>")]
    [Obsolete]        
    [ToolboxItemFilter("Jallavik.Cms.Controls.Search", ToolboxItemFilterType.Prevent)]
    public class Search : EkXsltBase, IEnumerator, IEnumerable, IListSource, System.Web.UI.IDataSource, ICallbackEventHandler
    {
        #region Data Members
        /// <summary>
        /// Width, in characters, of the search text box
        /// </summary>
        private int _TextBoxSize = 0;

        /// <summary>
        /// Maximum number of characters to allow in the search text box
        /// </summary>
        private int _MaxCharacters = 50;

        /// <summary>
        /// Path to an image to use for <i>Search</i> button (or empty string, if not used)
        /// </summary>
        private string _ButtonImgSrc = "";

        /// <summary>
        /// Text to use for <i>Search</i> button, if button image was not used
        /// </summary>
        private string _ButtonText = "res_srch_btn";

        /// <summary>
        /// Horizontal or vertical arrangement of the search text box and its button
        /// </summary>
        private EkWebControl.DisplayFormat _Display = EkWebControl.DisplayFormat.Vertical;

        /// <summary>
        /// Message to display when no items match the query criteria
        /// </summary>
        private string _EmptyResultMsg = "res_srch_nohits";

        /// <summary>
        /// If this property is set to false, the search box will not be visible on PostBack.  This is to allow
        /// for cases in which you wish for the user to think they are still on the form they entered search
        /// terms in.
        /// </summary>
        private bool _ShowSearchBoxAlways = true;
        /// <summary>
        /// Folder to search for items
        /// </summary>
        private string _FolderPath = "";
        /// <summary>
        /// Search entire folder tree, or just the specified folder
        /// </summary>
        private bool _Recursive = true;
        /// <summary>
        /// Type of searching : default "AllWords" (i.e., match all words, "AndWords")
        /// </summary>
        private SearchTypes _SearchType = SearchTypes.AndWords;
        /// <summary>
        /// Order that items should be found
        /// </summary>
        private SearchOrder _OrderBy = SearchOrder.Title;
        /// <summary>
        /// Order direction that items should be found
        /// </summary>
        private string _OrderDirection = "Ascending";
        /// <summary>
        /// Search is created with this DisplayPath by default
        /// </summary>
        private string _action = string.Empty;
        /// <summary>
        /// Display the link that makes the advanced properties visible. If false, then the search control is forced to
        /// only display the basic full text search box.
        /// </summary>
        private bool _EnableAdvancedLink = true;
        /// <summary>
        /// Disable the "Content" checkbox entirely
        /// </summary>
        private bool _EnableContentBtn = true;
        /// <summary>
        /// Include content in the search results
        /// </summary>
        private bool _EnableContent = true;
        /// <summary>
        /// Disable the "Forms" checkbox entirely
        /// </summary>
        private bool _EnableFormsBtn = true;
        /// <summary>
        /// Include forms in the search results
        /// </summary>
        private bool _EnableForms = true;
        /// <summary>
        /// Disable the "DMS Assets" checkbox entirely
        /// </summary>
        private bool _EnableDMSAssetsBtn = true;
        /// <summary>
        /// Include DMS asset in the search results
        /// </summary>
        private bool _EnableDMSAssets = true;
        /// <summary>
        /// Define non-default folders to display
        /// </summary>
        private string _TargetFolderDescriptionList = "";
        /// <summary>
        /// Display the extended search properties checkbox and set of properties.
        /// (This is a link that makes the extended search properties visible.)
        /// </summary>
        private bool _ShowExtendedSearch = true;
        /// <summary>
        /// Word/phrase to use for the Content-Group legend title
        /// </summary>
        private string _ContentFieldsetLegend = "Content Items: ";
        /// <summary>
        /// Word/phrase to use for the Library-Group legend title
        /// </summary>
        private string _LibraryFieldsetLegend = "Library Items: ";
        /// <summary>
        /// Word/phrase to use for the Folder-Group legend title
        /// </summary>
        private string _FolderFieldsetLegend = "Folder Descriptions: ";
        /// <summary>
        /// Remove HTML from search-result teaser(s)
        /// </summary>
        private bool _bRemoveTeaserHtml = true;
        /// <summary>
        /// Maximum number of to return with search-results teaser(s)
        /// </summary>
        private int _nMaxTeaserLength = 100;
        /// <summary>
        /// Indicates whether content-group search-category checkbox for content-group should be displayed
        /// </summary>
        private bool _EnableContentFieldset = false;
        /// <summary>
        /// Indicates whether content-group search-category checkbox for library-group should be displayed
        /// </summary>
        private bool _EnableLibraryFieldset = false;
        /// <summary>
        /// Indicates whether content-group search-category checkbox for folder-group should be displayed
        /// </summary>
        private bool _EnableFolderFieldset = false;
        /// <summary>
        /// Resulting data in a database rowset format
        /// </summary>
        private ContentItem _Item = new ContentItem();
        /// <summary>
        /// Result search results 
        /// </summary>
        private Jallavik.Cms.Common.SearchContentItem[] result;
        /// <summary>
        /// Index counter into <c>_Item.Tables[0].Rows</c>
        /// </summary>
        private int index = 0;
        /// <summary>
        /// Used to specify if this page is post back
        /// </summary>
        public bool IsPostBack = false;
        /// <summary>
        /// Used the show a ContentDate next to a search result.
        /// </summary>
        private bool _ShowDate;
        /// <summary>
        /// Text to search for
        /// </summary>
        private string _SearchText;
        /// <summary>
        /// Valid values: "1", 1, "true", true, "yes"
        /// </summary>
        private bool _PreviewMode;
        /// <summary>
        /// Template chosen by LoadTemplate on each DoSearch. When it is empty, DoSearch builds no
        /// HTML and the display falls back to the XSLT path through GetDisplayString. A value
        /// containing "div" selects the list layout.
        /// </summary>
        private string _searchTemplate = "";
        /// <summary>
        /// Raw value behind MaxResults. The getter replaces zero with the provider page size at run
        /// time, but MakeSearchResponseData passes this raw field as the provider page size, so
        /// zero reaches the provider unchanged on that path.
        /// </summary>
        private int _MaxResults;
        private bool _AllowFragments;
        /// <summary>
        /// Each Btn/value pair works the same way: the Btn flag goes to SearchBlock to decide
        /// whether the checkbox is shown, and when the Btn flag is false OverrideFormValues writes
        /// the value flag into the request in place of whatever was posted.
        /// </summary>
        private bool _EnableLibImagesBtn;
        private bool _EnableLibImages;
        private bool _EnableLibFilesBtn;
        private bool _EnableLibFiles;
        private bool _EnableLibHyperlinksBtn;
        private bool _EnableLibHyperlinks;
        private bool _EnableArchivedBtn;
        private bool _EnableArchived;
        /// <summary>
        /// Set by DoSearch to true when the last search returned at least one item and to false
        /// when it returned none. LoadSearch and BuildOutput read it to choose between the results
        /// and the empty-result message.
        /// </summary>
        private bool HasResults = false;
        /// <summary>
        /// Content language saved by SetContentLanguage before it switches to LanguageID.
        /// ResetContentLanguage restores it only when it is non-zero, so zero means nothing was
        /// saved.
        /// </summary>
        private int m_LangIDBak;
        /// <summary>
        /// Request of the most recent DoSearch. CreateXml reads the search text, search type and
        /// fragment flag from it for every Content element, so DoSearch must run before XML is
        /// built from results.
        /// </summary>
        private SearchAssetRequest _searchRequest;

        /// <summary>
        /// True when LoadTemplate picked the teaser template. DoSearch then sorts hits into image
        /// rows and other rows and emits them as two separate tables.
        /// </summary>
        private bool _bTeaser;
        // this is the data to display for search when enhanced UI is not used
        // can be teaser, ecmNavigation or ecmSummary
        private StringBuilder _imgTeaserItems;
        /// <summary>
        /// Both builders are created only in teaser mode, at the start of DoSearch, and are joined
        /// into _DisplayText after the loop, images first.
        /// </summary>
        private StringBuilder _nonimgTeaserItems;
        /// <summary>
        /// Passed to SearchBlock; false gives only the basic text box without search types or
        /// folder choices.
        /// </summary>
        private bool _ShowSearchOptions = false; // display the basic text box. No search types or more UI.

        //html for images. To be used with teaser. Allows side by side comparison to teaser.
        private string _libimgitemsTemplate = "<tr><td colspan=\"2\"></td></tr><tr><td colspan=\"2\">" +
                                              "<hr/></td></tr><tr><td colspan=\"2\"></td></tr><tr>" +
                                              " <td class=\"search_result_image_cell\" width=\"10%\">" +
                                              "<a target=\"_blank\" href=\"{0}DisplayResult.aspx?libid={1}\">  " +
                                              "<img src=\"{2}\" alt=\"{3}\" class=\"search_result\" /> </a> </td>" +
                                              "<td align=\"Left\" valign=\"top\">{4} </td> </tr>";

        // html for library non-images.To be used with teaser. Allows side by side comparison to teaser.
        private string _libnonimgitemsTemplate = "<tr class=\"search_result_{0}row\"><td align=\"left\" valign=\"top\" class=\"search_result_{0}row\">" +
                                                 "{5}{1}{2}{3}</td> <td align=\"left\" valign=\"top\" class=\"search_result_{0}row\"></td>" +
                                                 " <td align=\"left\" valign=\"top\" class=\"search_result_{0}row\">{4}</td></tr>" +
                                                 "<tr><td colspan=\"3\" align=\"left\" valign=\"top\" class=\"search_result_{0}row\">  " +
                                                 "<br />   </td>  </tr>";

        /// <summary>
        /// Zero means the id is not resolved yet: the FolderID getter then either returns 0 for the
        /// root path or looks the id up from FolderPath.
        /// </summary>
        private long _FolderID = (long)0;
        
        /// <summary>
        /// Output of RaiseCallbackEvent, handed to the client by GetCallbackResult; ASP.NET calls
        /// RaiseCallbackEvent first and GetCallbackResult second within one callback.
        /// </summary>
        private string _callbackresult = string.Empty;
        /// <summary>
        /// One-based page number for the Ajax pager, read from the __ecmcurrentpage callback
        /// argument and copied into SearchAssetRequest.CurrentPage.
        /// </summary>
        private int _currentPage = 1;

        /// <summary>
        /// Link target for result links. The _self value writes no target attribute in DoSearch,
        /// and _blank stops RenderContents from writing the hidden Ajax storage input.
        /// </summary>
        private EkWebControl.ItemLinkTargets _itemLinkTarget = EkWebControl.ItemLinkTargets._self;
        /// <summary>
        /// Client id of the element that receives Ajax results. Left at this default,
        /// RenderContents writes an empty div with this id itself; any other id must be supplied by
        /// the page. The id is also sent as control=&lt;id&gt; in each callback.
        /// </summary>
        private string _ResultTagId = "__ecmsearchresult";
        /// <summary>
        /// Backs EnableAjax. It switches RenderContents between rendering results on the server and
        /// rendering only the callback-driven form, and makes Render emit the __LoadSearchResult
        /// script.
        /// </summary>
        private bool _EnableCallBackHandler = true;
        /// <summary>
        /// Stylesheet path relative to the site root; AddCssLink adds a link element only when this
        /// is non-empty.
        /// </summary>
        private string m_Stylesheet = string.Empty;
        #endregion

        #region Constructor
        /// <summary>
        /// Sets the base wrapper tag to Div; the Wrap override further down returns the HTML
        /// unchanged.
        /// </summary>
        public Search()
        {            
            WrapTag = "Div";            
        }
        #endregion

        #region Properties

        ///<summary>
        ///The Path of the page you wish to post search results.
        ///(NOTE: The search control MUST exists on the posting page.)
        ///</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("#")]
        [Description("The Path of the page you wish to post search results. (NOTE: The search control MUST exists on the posting page.) ")]
        public string PostResultsAt
        {
            // SearchDisplayUI trims this value and replaces it with "#" when it is empty or when
            // redirecting is suppressed, and that replacement is stored back into the property.
            get
            {
                return (_action);
            }
            set
            {
                _action = value;
            }
        }

        ///<summary>Folder to search for items</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("")]
        [Browsable(false)]
        [Description("The Path of the folder you wish to start the search. Root starts at \"\\\".")]
        [Editor(typeof(DefaultFolderIDUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string FolderPath
        {
            get
            {
                return (_FolderPath);
            }
            set
            {
                _FolderPath = value;
            }
        }

        ///<summary>Folder to search for items</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("0")]
        [Browsable(true)]
        [Description("The folder at which the search begins. The starting folder need not be the root folder. The Recursive property determines if the search examines this folder’s subfolders.")]
        [Editor(typeof(DefaultFolderIDUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public long FolderID
        {
            get
            {
                // A zero id together with the path "\" means the root folder, so 0 is returned
                // without a lookup.
                if ((0 == this._FolderID) && ("\\" == this.FolderPath.Trim()))
                {
                    return (0);
                }
                // Otherwise a zero id is looked up once from FolderPath through the connection.
                // Storing it through the setter marks the control dirty and refreshes the
                // designer, and FolderPath is cleared so a stored non-zero id is returned directly
                // from then on.
                if (0 == this._FolderID)
                {
                    long folderId = Connection.GetFolderID(this.FolderPath);
                    this.FolderID = folderId;
                    this.FolderPath = string.Empty;
                    return (this._FolderID);
                }
                return (this._FolderID);
            }
            set
            {
                // Only a real change marks the control dirty and refreshes the designer view, so
                // assigning the same id does not force another Fill pass.
                if (this._FolderID != value)
                {
                    this._FolderID = value;
                    SetDirty();
                    this.DesignTimeFill();
                }
            }
        }

        ///<summary>
        ///If this property is set to false, the search box will not be visible on PostBack.  
        ///This is to allow for cases in which you wish for the user to think they are still on 
        ///the form they entered search terms in.
        ///</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("If this property is set to false, the search box will not be visible on PostBack.")]
        public bool ShowSearchBoxAlways
        {
            get
            {
                return (_ShowSearchBoxAlways);
            }
            set
            {
                _ShowSearchBoxAlways = value;
            }
        }

        ///<summary>Search entire folder tree, or just the specified folder</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Select true if you wish to search the subfolders of the selected Folder")]
        public bool Recursive
        {
            get
            {
                return (_Recursive);
            }
            set
            {
                _Recursive = value;
            }
        }

        ///<summary>
        ///Display the link that makes the advanced properties visible.
        ///If false, then the search control is forced to only display the basic full text search box.
        ///</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to display the link that makes the advanced properties visible.")]
        public bool EnableAdvancedLink
        {
            get
            {
                return (_EnableAdvancedLink);
            }
            set
            {
                _EnableAdvancedLink = value;
            }
        }

        ///<summary>Display "Content" checkbox in search form, if EnableContentFieldset not set-or-set-to-false</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(false)]
        [Description("Set to true to wrap the Content-Group in a fieldset border.")]
        public bool EnableContentFieldset
        {
            get
            {
                return (_EnableContentFieldset);
            }
            set
            {
                _EnableContentFieldset = value;
            }
        }

        ///<summary>Legend-text to display, if EnableContentFieldset set-to-true</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("Content Items: ")]
        [Description("The Legend-text to display, for the Content-Group fieldset.")]
        public string ContentFieldsetLegend
        {
            get
            {
                return (_ContentFieldsetLegend);
            }
            set
            {
                _ContentFieldsetLegend = value;
            }
        }

        ///<summary>Disable "Content" checkbox in search form</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to display the Content check box (false to hide, but still use).")]
        public bool EnableContentBtn
        {
            // When this is false, OverrideFormValues copies EnableContent into the request, so the
            // configured value wins over whatever the form posted for content. The Forms, DMS
            // asset and library pairs below follow the same rule.
            get
            {
                return (_EnableContentBtn);
            }
            set
            {
                _EnableContentBtn = value;
            }
        }

        ///<summary>Include content in the search results</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to include Content items in the search results.")]
        public bool EnableContent
        {
            get
            {
                return (_EnableContent);
            }
            set
            {
                _EnableContent = value;
            }
        }

        ///<summary>Disable "Forms" checkbox in search form</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to display the Forms check box (false to hide, but still use).")]
        public bool EnableFormsBtn
        {
            get
            {
                return (_EnableFormsBtn);
            }
            set
            {
                _EnableFormsBtn = value;
            }
        }

        ///<summary>Include forms in the search results</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to include Form items in the search results.")]
        public bool EnableForms
        {
            get
            {
                return (_EnableForms);
            }
            set
            {
                _EnableForms = value;
            }
        }

        ///<summary>Disable "DMS Assets" checkbox in search form</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to display the DMS-Asset check box (false to hide, but still use).")]
        public bool EnableDMSAssetsBtn
        {
            get
            {
                return (_EnableDMSAssetsBtn);
            }
            set
            {
                _EnableDMSAssetsBtn = value;
            }
        }

        ///<summary>Include DMS assets in the search results</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to include DMS-Asset items in the search results.")]
        public bool EnableDMSAssets
        {
            get
            {
                return (_EnableDMSAssets);
            }
            set
            {
                _EnableDMSAssets = value;
            }
        }

        ///<summary>Use fieldset around library checkboxes</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(false)]
        [Description("Set to true to wrap the Library-Group in a fieldset border.")]
        public bool EnableLibraryFieldset
        {
            get
            {
                return (_EnableLibraryFieldset);
            }
            set
            {
                _EnableLibraryFieldset = value;
            }
        }

        ///<summary>Legend-text to display, if EnableLibraryFieldset set-to-true</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("Library Items: ")]
        [Description("The Legend-text to display, for the Library-Group fieldset.")]
        public string LibraryFieldsetLegend
        {
            get
            {
                return (_LibraryFieldsetLegend);
            }
            set
            {
                _LibraryFieldsetLegend = value;
            }
        }

        ///<summary>Disable "Library-Images" checkbox in search form</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to display the Library-Images check box (false to hide, but still use).")]
        public bool EnableLibImagesBtn
        {
            get
            {
                return (_EnableLibImagesBtn);
            }
            set
            {
                _EnableLibImagesBtn = value;
            }
        }

        ///<summary>Include library images in the search results</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to include Library-Image items in the search results.")]
        public bool EnableLibImages
        {
            get
            {
                return (_EnableLibImages);
            }
            set
            {
                _EnableLibImages = value;
            }
        }

        ///<summary>Disable "Library-Files" checkbox in search form</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to display the Library-Files check box (false to hide, but still use).")]
        public bool EnableLibFilesBtn
        {
            get
            {
                return (_EnableLibFilesBtn);
            }
            set
            {
                _EnableLibFilesBtn = value;
            }
        }

        ///<summary>Include library files in the search results</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to include Library-File items in the search results.")]
        public bool EnableLibFiles
        {
            get
            {
                return (_EnableLibFiles);
            }
            set
            {
                _EnableLibFiles = value;
            }
        }

        ///<summary>Disable "Library-Hyperlinks" checkbox in search form</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to display the Library-Hyperlinks check box (false to hide, but still use).")]
        public bool EnableLibHyperlinksBtn
        {
            get
            {
                return (_EnableLibHyperlinksBtn);
            }
            set
            {
                _EnableLibHyperlinksBtn = value;
            }
        }

        ///<summary>Include library hyperlinks in the search results</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Set to true to include Library-Hyperlink items in the search results.")]
        public bool EnableLibHyperlinks
        {
            get
            {
                return (_EnableLibHyperlinks);
            }
            set
            {
                _EnableLibHyperlinks = value;
            }
        }

        ///<summary>Disable "Archived" checkbox in search form</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(false)]
        [Description("Set to true to display the Archived check box (false to hide, but still use).")]
        public bool EnableArchivedBtn
        {
            // When this is false, EnableArchived sets the archived flags, but only for the
            // content, form and asset types that the request already searches.
            get
            {
                return (_EnableArchivedBtn);
            }
            set
            {
                _EnableArchivedBtn = value;
            }
        }

        ///<summary>Include archived items in the search results (when EnableArchivedBtn set-to-false)</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(false)]
        [Description("Set to true to include Archived items in the search results.")]
        public bool EnableArchived
        {
            get
            {
                return (_EnableArchived);
            }
            set
            {
                _EnableArchived = value;
            }
        }

        ///<summary>Use fieldset around folder-descriptions checkboxes</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(false)]
        [Description("Set to true to wrap the Folder-Descriptions in a fieldset border.")]
        public bool EnableFolderFieldset
        {
            get
            {
                return (_EnableFolderFieldset);
            }
            set
            {
                _EnableFolderFieldset = value;
            }
        }

        ///<summary>Legend-text to display, if EnableFolderFieldset set-to-true</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("Folder Descriptions: ")]
        [Description("The Legend-text to display, for the Folder-Descriptions fieldset.")]
        public string FolderFieldsetLegend
        {
            get
            {
                return (_FolderFieldsetLegend);
            }
            set
            {
                _FolderFieldsetLegend = value;
            }
        }

        ///<summary>Comma-delimited string of folder descriptions</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("")]
        [Browsable(false)]
        [Obsolete("This attribute has been deprecated and is no longer supported as of version 6.1")]
        [Description("An optional comma-delimited string of folder descriptions, which allows the user to override which folders to search: For example, set to 'Health Care=1,News=0' to search only folders with description containing 'Health Care', by default.")]
        public string TargetFolderDescriptionList
        {
            get
            {
                return (_TargetFolderDescriptionList);
            }
            set
            {
                _TargetFolderDescriptionList = value;
            }
        }

        ///<summary>Optional search-result formatting parameter specifying to remove all HTML from each content-items' teaser/summary</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("An optional search-result formatting parameter that removes all HTML from each content-items' teaser/summary before sending it to the browser.")]
        public bool RemoveTeaserHtml
        {
            // Read by Optional_StripHtmlTags, which the teasers on the built-in template paths
            // pass through; CreateXml strips tags from teasers whatever this is set to.
            get
            {
                return (_bRemoveTeaserHtml);
            }
            set
            {
                _bRemoveTeaserHtml = value;
            }
        }

        ///<summary>Optional search-result formatting parameter specifying maximum length of content items' teaser/summary</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(100)]
        [Description("An optional search-result formatting parameter that limits the length of any returned content items' teaser/summary (or not truncate if set to zero).")]
        public int MaxTeaserLength
        {
            // Cut length for teasers in the teaser layout. Zero or less makes LimitStringLength
            // return the text uncut. CreateXml uses a fixed 100 instead.
            get
            {
                return (_nMaxTeaserLength);
            }
            set
            {
                _nMaxTeaserLength = value;
            }
        }

        ///<summary>Maximum number of characters to allow in the search text box</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(50)]
        [Description("The maximum number of characters the user can enter in the search box.")]
        public int MaxCharacters
        {
            get
            {
                return (_MaxCharacters);
            }
            set
            {
                // Only a changed value marks the control dirty and refreshes the designer; the
                // same pattern is used by the other display setters below.
                if (value != this._MaxCharacters)
                {
                    SetDirty();
                    this._MaxCharacters = value;
                    DesignTimeFill();
                }
            }
        }

        ///<summary>Width, in characters, of the search text box</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(0)]
        [Description("The width of the search box, in characters.")]
        public int TextBoxSize
        {
            get
            {
                return (_TextBoxSize);
            }
            set
            {
                if (value != this._TextBoxSize)
                {
                    SetDirty();
                    this._TextBoxSize = value;
                    DesignTimeFill();
                }
            }
        }

        ///<summary>Message to show when no items match the query criteria</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("res_srch_nohits")]
        [TypeConverter(typeof(LocalizablePropTypeConverter))]
        [Description("Optional: The return message if the search returns no hits. The default value is set to \"res_srch_noHits\".")]
        public string EmptyResultMsg
        {
            get
            {
                return (_EmptyResultMsg);
            }
            set
            {
                if (this._EmptyResultMsg != value)
                {
                    this._EmptyResultMsg = value;
                }
            }
        }

        ///<summary>Path to an image to use for <i>Search</i> button</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("")]
        [Description("Optional: The path to the image you wish to use for the button.")]
        public string ButtonImgSrc
        {
            get
            {
                return (_ButtonImgSrc);
            }
            set
            {
                if (this._ButtonImgSrc != value)
                {
                    SetDirty();
                    this._ButtonImgSrc = value;
                    DesignTimeFill();
                }
            }
        }

        ///<summary>Text to use for <i>Search</i> button, if button image was not used</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("res_srch_btn")]
        [TypeConverter(typeof(LocalizablePropTypeConverter))]
        [Description("The text of the search button if no image is specified. The default value is set to \"res_srch_btn\".")]
        public string ButtonText
        {
            get
            {
                return (_ButtonText);
            }
            set
            {
                if (value != this._ButtonText)
                {
                    SetDirty();
                    this._ButtonText = value;
                    DesignTimeFill();
                }																					
            }
        }

        ///<summary>Horiztonal or vertical arrangement of the search text box and its button</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(0)]
        [Description("The display format of the image - horizontal or vertical.")]
        public EkWebControl.DisplayFormat Display
        {
            get
            {
                return (_Display);
            }
            set
            {
                if (this._Display != value)
                {
                    SetDirty();
                    this._Display = value;
                    DesignTimeFill();
                }
            }
        }

        ///<summary>Limit maximum number of results to return</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(0)]
        [Description("The total number of results to display. If set to zero, unlimited results will be set.")]
        public int MaxResults
        {
            get
            {
                if (DesignTime)
                {
                    // At design time the raw value is shown, so zero stays visible as unlimited.
                    // At run time zero is replaced by the provider's page size, which
                    // RaiseCallbackEvent then divides by to count pages.
                    return (_MaxResults);
                }
                else
                {
                    if (_MaxResults == 0)
                        return Jallavik.Cms.WebSearch.Manager.Provider.PageSize;
                    else
                        return (_MaxResults);
                }
            }
            set
            {
                // Negative values are ignored and the previous value is kept; zero is accepted.
                if (value >= 0)
                    _MaxResults = value;
            }
        }

        ///<summary>Select to display the publication date on each search result.</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(false)]
        [Description("Select true if you wish to display the publication date on each search result.")]
        public bool ShowDate
        {
            get
            {
                return (_ShowDate);
            }
            set
            {
                _ShowDate = value;
            }
        }

        ///<summary>Text to search for</summary>
        [Browsable(false)]
        public string SearchText
        {
            get
            {
                return (_SearchText);
            }
            set
            {
                _SearchText = value;
            }
        }

        ///<summary>Valid values: "1", 1, "true", true, "yes"</summary>
        [Browsable(false)]
        private bool PreviewMode
        {
            get
            {
                return (_PreviewMode);
            }
            set
            {
                _PreviewMode = value;
            }
        }

        ///<summary>Type of searching : default "AllWords" (i.e., match all words, "AndWords")</summary>
        [Browsable(false)]
        public SearchTypes SearchType
        {
            get
            {
                return (_SearchType);
            }
            set
            {
                _SearchType = value;
            }
        }

        ///<summary>Order that items should be found</summary>
        [Category("Jallavik")]
        [Browsable(true)]
        [Description("Specify the order of the results. Choices are: Title, Id, DateCreated, DateModified, UserId, LastEditorLname, LastEditorFname.")]
        public SearchOrder OrderBy
        {
            get
            {
                // Converted by ConvtSearchOrderBy; any value without a mapping there sorts by
                // title.
                return (_OrderBy);
            }
            set
            {
                _OrderBy = value;
            }
        }

        ///<summary>Order direction that items should be found</summary>
        [Category("Jallavik")]
        [Description("Specify the order direction of the results.")]
        [TypeConverter(typeof(SortOrderTypeConverter))]
        public string OrderDirection
        {
            get
            {
                // Only the exact string "Ascending" gives ascending order in both GetSearchRequest
                // overloads; any other value, including one that differs only in case, gives
                // descending.
                return (_OrderDirection);
            }
            set
            {
                if (value != this._OrderDirection)
                {
                    SetDirty();
                    this._OrderDirection = value;
                }
            }
        }

        ///<summary>Indicates if the user can search in the fragments of the content</summary>
        [Browsable(false)]
        public bool AllowFragments
        {
            get
            {
                return (_AllowFragments);
            }
            set
            {
                _AllowFragments = value;
            }
        }

        ///<summary>
        ///Display the extended search properties checkbox and set of properties.  
        ///(This is a link that makes the extended search properties visible.)
        ///</summary>
        [Category("Jallavik")]
        [Description("Set to true to allow a user to search via the metadata type: Searchable Property.")]
        public bool ShowExtendedSearch
        {
            get
            {
                return (_ShowExtendedSearch);
            }
            set
            {
                _ShowExtendedSearch = value;
            }
        }

        ///<summary>Optional parameter to specify the div control id to display the search result.</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("")]
        [Description("An optional parameter to specify the div control id to display the search result.")]
        public string ResultTagId
        {
            get
            {
                return this._ResultTagId;
            }
            set
            {
                if (this._ResultTagId != value)
                {
                    SetDirty();
                    this._ResultTagId = value;
                    DesignTimeFill();
                }
            }
        }

        ///<summary>Use Ajax callback handler to process search result.</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(true)]
        [Description("Enables Ajax type of search. Ajax provides a quicker response time because the client only loads the results not the whole page.")]
        public bool EnableAjax
        {
            get
            {
                return this._EnableCallBackHandler;
            }
            set
            {
                if (this._EnableCallBackHandler != value)
                {
                    SetDirty();
                    this._EnableCallBackHandler = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The user is able to choose folders via a series of dropdowns. This option (if set to
        /// false) hides the dropdowns.
        /// </summary>
        [Category("Jallavik")]
        [Description("Specify True to show search options. Set to False to see a very basic UI.")]
        public bool ShowSearchOptions
        {
            get
            {
                return this._ShowSearchOptions;
            }
            set
            {
                if (this._ShowSearchOptions != value)
                {
                    SetDirty();
                    this._ShowSearchOptions = value;
                    DesignTimeFill();
                }
            }
        }

        ///<summary>Target attribute of the link</summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(Jallavik.Cms.Controls.EkWebControl.ItemLinkTargets._self)]
        [Description("The target attribute of the link.")]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get
            {
                return (_itemLinkTarget);
            }
            set
            {
                // Unlike the other setters here, this one marks the control dirty even when the
                // value has not changed.
                SetDirty();
                this._itemLinkTarget = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// css file relative to site root;
        /// use to generate link
        /// </summary>
        [Description("Specify the style sheet relative to site root. Leave blank for default.")]
        [Category("Jallavik")]
        [Bindable(true)]
        [TypeConverter(typeof(System.ComponentModel.StringConverter))]
        public string Stylesheet
        {
            get
            {
                return this.m_Stylesheet;
            }
            set
            {
                this.m_Stylesheet = value;
            }
        }

        [Browsable(true)]
        [Bindable(true)]
        [Description("Determines whether or not to display an icon next to your navigation lists. "+
                     "NOTE: ONLY WORKS WITH ecmSummary AND ecmTeaser.") ]
        [DefaultValue(false)]
        [Category("Jallavik")]
        public bool IncludeIcons
        {
            get { return _IncludeIcons; }
            set { _IncludeIcons = value;}
        }

        #endregion

        #region Functions

        /// <summary>
        /// Modify content language
        /// Set Langage ID for search box and search result part
        /// For search box part, explicitly switch to status 1033 (or the current content language)
        /// For search result part, switch to the passed in Language id   
        /// </summary>
        private void SetContentLanguage()
        {
            // A non-zero LanguageID is applied to the API after the current language is saved in
            // m_LangIDBak. With zero, the API's own language is assigned back to it and copied to
            // the support API, so both use the same language.
            if (0 != this.LanguageID)
            {
                this.m_LangIDBak = ((Jallavik.Cms.CommonApiBase)Connection.api).ContentLanguage;
                ((Jallavik.Cms.CommonApiBase)Connection.api).ContentLanguage = this.LanguageID;
            }
            else
            {
                ((Jallavik.Cms.CommonApiBase)Connection.api).ContentLanguage = ((Jallavik.Cms.CommonApiBase)Connection.api).ContentLanguage;
                ((Jallavik.Cms.CommonApiBase)Connection.apiSupport).ContentLanguage = ((Jallavik.Cms.CommonApiBase)Connection.api).ContentLanguage;
            }
        }

        /// <summary>
        /// Set Content Language back to the default or 1033
        /// </summary>
        private void ResetContentLanguage()
        {
            // Restores only when SetContentLanguage saved a language; with LanguageID zero nothing
            // was saved, so the current language stays as it is.
            if (0 != this.m_LangIDBak)
            {
                ((Jallavik.Cms.CommonApiBase)Connection.api).ContentLanguage = this.m_LangIDBak;
            }
        }
        /// <summary>The icon of a search hit, by its content type (and asset file).</summary>
        private string GetContentImage(Jallavik.Cms.Common.SearchContentItem item)
        {
            // Wraps the hit's content type and asset info in a ContentBase so that the ContentBase
            // overload can choose the icon.
            ContentBase content = new ContentBase();
            content.ContentType = item.ContentType;
            content.AssetInfo = item.AssetInfo;
            return GetContentImage(content);
        }

        private Jallavik.Cms.Common.EkEnumeration.SearchOrderBy ConvtSearchOrderBy (SearchOrder orderby)
        {
            // Maps the control's order enum to the API's. Title, and any value not listed, fall
            // through to Title.
            switch (orderby)
            {
                case SearchOrder.DateCreated:
                    return Jallavik.Cms.Common.EkEnumeration.SearchOrderBy.DateCreated;
                    
                case SearchOrder.DateModifed:
                    return Jallavik.Cms.Common.EkEnumeration.SearchOrderBy.DateModified;
                    
                case SearchOrder.Id:
                    return Jallavik.Cms.Common.EkEnumeration.SearchOrderBy.Id;
                    
                case SearchOrder.LastEditorFname:
                    return Jallavik.Cms.Common.EkEnumeration.SearchOrderBy.LastEditorFname;

                case SearchOrder.LastEditorLname:
                    return Jallavik.Cms.Common.EkEnumeration.SearchOrderBy.LastEditorLname;

                case SearchOrder.UserID:
                    return Jallavik.Cms.Common.EkEnumeration.SearchOrderBy.UserId;

                default:
                    return Jallavik.Cms.Common.EkEnumeration.SearchOrderBy.Title;
            }
        }          

        private SearchAssetRequest GetSearchRequest()
        {
            // Starts from an empty request so that the caller still gets an object if building
            // from the form throws; the error text then goes to _Error and the settings below are
            // skipped.
            SearchAssetRequest searchRequest = new SearchAssetRequest();
            try
            {
                // Here the form helper receives a null collection, while the callback overload
                // passes the parsed callback arguments. The control's folder, depth, order,
                // language and result limit are then laid over the returned request.
                searchRequest = Jallavik.Cms.CustomFields.Populate_AssetRequestObjectFromForm((NameValueCollection)null);
                // At run time MaxResults reads as the provider page size when the property is
                // zero.
                searchRequest.MaxNumber = MaxResults;    
                searchRequest.FolderID = FolderID;
                searchRequest.isWorkareaSearch = false;
                searchRequest.Recursive = Recursive;
                searchRequest.OrderBy = this.ConvtSearchOrderBy(OrderBy);
                searchRequest.ItemLanguageID = this.LanguageID;

                if (OrderDirection == "Ascending")
                {
                    searchRequest.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending;
                }
                else
                {
                    searchRequest.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending;
                }
            }
            catch (Exception ex)
            {
                this._Error = ex.ToString();
            }
            return searchRequest;
        }

        private Jallavik.Cms.Common.SearchAssetRequest OverrideFormValues(Jallavik.Cms.Common.SearchAssetRequest searchRequest)
        {
            // Each type flag is forced only when its checkbox is turned off, so a visible checkbox
            // keeps the user's choice and a hidden one applies the configured value. Example:
            // EnableFormsBtn false with EnableForms true searches forms although the form offered
            // no choice.
            if (!EnableContentBtn)
            {
                searchRequest.SearchContent = EnableContent;
            }
            
            if (!EnableDMSAssetsBtn)
            {
                searchRequest.SearchAssets = EnableDMSAssets;
            }
            if (!EnableFormsBtn)
            {
                searchRequest.SearchForms = EnableForms;
            }
            if (!EnableLibFilesBtn)
            {
                searchRequest.SearchLibraryFiles = EnableLibFiles;
            }
            if (!EnableLibHyperlinksBtn)
            {
                searchRequest.SearchLibraryHyperlinks = EnableLibHyperlinks;
            }
            if (!EnableLibImagesBtn)
            {
                searchRequest.SearchLibraryImages = EnableLibImages;
            }
            
            // The archived flags are set after the type flags above, so they follow the final
            // choice of types. Example: with EnableArchived true, content searched and forms not,
            // SearchContentArchived becomes true and SearchFormsArchived keeps whatever the form
            // set.
            if (!EnableArchivedBtn)
            {
                if (searchRequest.SearchAssets)
                {
                    searchRequest.SearchAssetsArchived = EnableArchived;
                }
                if (searchRequest.SearchContent)
                {
                    searchRequest.SearchContentArchived = EnableArchived;
                }
                if (searchRequest.SearchForms)
                {
                    searchRequest.SearchFormsArchived = EnableArchived;
                }
            }
            return (searchRequest);
        }
        private string filterQuickLink(string QuickLink)
        {
            // Lower-cases the whole link and renames a searchtype parameter to rawsearchtype, so
            // the SearchType that DoSearch appends is the only one by that name. Example:
            // "Page.aspx?SearchType=1" becomes "page.aspx?rawsearchtype=1". When the "?" form is
            // present, only it is renamed; otherwise the "&" form is.
            string ql = QuickLink.ToLower();

            if (ql.IndexOf("?searchtype=") >= 0)
            {
                ql = ql.Replace("?searchtype=", "?rawsearchtype=");
            }
            else if (ql.IndexOf("&searchtype=") >= 0)
            {
                ql = ql.Replace("&searchtype=", "&rawsearchtype=");
            }
            return ql;
        }
        private bool quickLinkHasTerms(string QuickLink)
        {
            // Matching "?terms=" or "&terms=" counts only a parameter actually named terms, not
            // one that merely ends in those letters such as "myterms=". The match is
            // case-sensitive.
            if ((QuickLink.IndexOf("?terms=") >= 0) || (QuickLink.IndexOf("&terms=") >= 0))
            {
                return true;
            }
            return false;
        }
        private bool quickLinkHasFrag(string QuickLink)
        {
            // Same test as quickLinkHasTerms, for the fragment parameter.
            if ((QuickLink.IndexOf("?fragment=") >= 0) || (QuickLink.IndexOf("&fragment=") >= 0))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Called to load search and display the results
        /// </summary>
        public void LoadSearch(ekSearchConfig SearchReq)
        {
            // Builds the request from an ekSearchConfig rather than from the posted form, runs
            // DoSearch, and writes the optional search box followed by either the results or the
            // empty-result message straight into Text.
            String sRetOptions = String.Empty;

            SearchAssetRequest searchRequest = new SearchAssetRequest();

            searchRequest.AllowFragments = SearchReq.AllowFragments;

            // A non-blank FolderPath wins over FolderID: the id is set to -1 so the path is used.
            // Otherwise the control's FolderID applies, which may itself be looked up from the
            // control's own FolderPath.
            if (SearchReq.FolderPath != null && SearchReq.FolderPath.Trim() != string.Empty)
            {
                searchRequest.FolderID = -1; // must reset, if we expect FolderPath to work
                searchRequest.FolderPath = SearchReq.FolderPath;
            }
            else
            {
                searchRequest.FolderID = this.FolderID;
            }
            
            searchRequest.MaxNumber = SearchReq.MaxResults;
            searchRequest.OrderBy = this.ConvtSearchOrderBy(SearchReq.OrderBy);
            // The config's OrderDirection is cast straight to the API enum, so its numeric values
            // must line up with that enum.
            searchRequest.OrderByDirection = (EkEnumeration.OrderByDirection)SearchReq.OrderDirection;
            searchRequest.Recursive = SearchReq.Recursive;
            searchRequest.SearchText = SearchReq.SearchText;
            searchRequest.ItemLanguageID = this.LanguageID;

            // Both words and numeric codes are accepted: "and" or "1" gives all words, "exact" or
            // "2" exact phrase, "none" gives None, and "or" or any other string, null included,
            // gives OrWords.
            switch (SearchReq.SearchType)
            {
                case "and":
                    searchRequest.SearchType = Jallavik.Cms.Common.EkEnumeration.SearchTypes.AndWords;
                    break;
                case "1":
                    searchRequest.SearchType = Jallavik.Cms.Common.EkEnumeration.SearchTypes.AndWords;
                    break;
                case "exact":
                    searchRequest.SearchType = Jallavik.Cms.Common.EkEnumeration.SearchTypes.ExactPhrase;
                    break;
                case "2":
                    searchRequest.SearchType = Jallavik.Cms.Common.EkEnumeration.SearchTypes.ExactPhrase;
                    break;
                case "none":
                    searchRequest.SearchType = Jallavik.Cms.Common.EkEnumeration.SearchTypes.None;
                    break;
                case "or":
                default:
                    searchRequest.SearchType = Jallavik.Cms.Common.EkEnumeration.SearchTypes.OrWords;
                    break;
            }
            
            // The content and document flags come from disable switches and are inverted. Library
            // searching is turned on and advanced search off whatever the config says, and one
            // archived setting applies to content, forms and assets alike.
            searchRequest.SearchContent = !SearchReq.searchContentDisable;
            searchRequest.SearchAssets = !SearchReq.searchDocsDisable;
            searchRequest.SearchLibrary = true;
            searchRequest.AdvancedSearch = false;
            searchRequest.SearchForms = SearchReq.EnableForms;
            searchRequest.SearchLibraryFiles = SearchReq.EnableLibFiles;
            searchRequest.SearchLibraryHyperlinks = SearchReq.EnableLibHyperlinks;
            searchRequest.SearchLibraryImages = SearchReq.EnableLibImages;
            searchRequest.SearchContentArchived = SearchReq.EnableArchived;
            searchRequest.SearchFormsArchived = SearchReq.EnableArchived;
            searchRequest.SearchAssetsArchived = SearchReq.EnableArchived;
            searchRequest.isWorkareaSearch = false;

            DoSearch(ref searchRequest);

            // The box is rendered with redirect suppressed, which makes SearchDisplayUI pass
            // PostResultsAt as "#".
            if (this.ShowSearchBoxAlways)
            {
                sRetOptions = this.SearchDisplayUI(true);
            }
            // HasResults was just set by DoSearch; with no hits, the localized empty message
            // follows the box after a line break.
            if (!this.HasResults)
            {
                sRetOptions += "<br/>" + this.LocalizeString(this.EmptyResultMsg);
            }
            else
            {
                sRetOptions += GetDisplayString();
            }
            this.Text = sRetOptions;
        }

        private void DoSearch(ref Jallavik.Cms.Common.SearchAssetRequest searchRequest)
        {
            // Holds the query tail appended to each link in the default layout.
            string QString = "";
            try
            {
                // Stored for CreateXml, which reads the search text, type and fragment flag from
                // it.
                this._searchRequest = searchRequest;
                this.result = MakeSearchResponseData(ref searchRequest, this.Language);
                // The row table is cleared on each search so rows from an earlier search on this
                // control do not remain.
                this._Item.Tables[0].Clear();
                Jallavik.Cms.ContentAPI m_refContentApi = new Jallavik.Cms.ContentAPI();  
                // MakeSearchResponseData returns an empty array rather than null when nothing
                // matched or the search failed; a failure leaves its message in _Error.
                if (this.result.Length > 0)
                {
                    this.HasResults = true;

                    int iRecordsAffected = this.result.Length;
                    // LoadTemplate also sets _bTeaser, so it must run before the layout is chosen
                    // below.
                    this._searchTemplate = LoadTemplate();
                    _DisplayText = new StringBuilder();
                    if (this._searchTemplate.Length > 0)
                    {
                        // Any template containing "div" uses the list layout. This is tested
                        // before teaser mode, so that substring takes precedence over _bTeaser.
                        if (this._searchTemplate.IndexOf("div") != -1)
                        {
                            _DisplayText.Append("<ul id=\"" + this.ID + "\">");
                        }
                        else if (this._bTeaser)
                        {
                            _DisplayText.Append("<table border=\"0\" cellspacing=\"2\" cellpadding=\"2\" width=\"100%\">");
                            // The total-count row appears when Ajax is off, or with Ajax when
                            // MaxResults reads zero; otherwise RaiseCallbackEvent writes the count
                            // together with the pager.
                            if (!this.EnableAjax || (this.EnableAjax && this.MaxResults == 0))
                            {
                                _DisplayText.Append("<tr><td colspan=\"2\">Total results: " + iRecordsAffected + "</td></tr>");
                            }
                            _DisplayText.Append("<tr><td colspan=\"2\">");

                            // seperate into images and documents
                            this._imgTeaserItems = new StringBuilder();
                            this._nonimgTeaserItems = new StringBuilder();
                        }
                        else
                        {
                            _DisplayText.Append("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width=\"100%\">");
                        }
                    }
                    string library_filename;
                    string content_filename;

                    string alternatingClass = "";
                    string teaser;
                    string sTarget = "";
                    int iAlternatingCnt = 1;
                    String contentUrl = "";

                    // One DataRow per hit feeds the data-binding interfaces, whether or not any
                    // HTML is built for it.
                    for (int i = 0; i < iRecordsAffected; i++)
                    {
                        DataRow dr = this._Item.Tables[0].NewRow();
                        sTarget = "";
                        // Example: LinkTarget _blank gives ' target="_blank"'. A QuickLink
                        // containing "javascript:" gets no target attribute at all.
                        if (this.LinkTarget != EkWebControl.ItemLinkTargets._self)
                        {
                            sTarget = " target=\"" + this.LinkTarget.ToString() + "\"";
                        }
                        if (result[i].QuickLink.ToLower().IndexOf("javascript:") > -1)
                        {
                            sTarget = "";
                        }

                        dr["DateModified"] = result[i].DateModified.Value;
                        // An empty date string leaves the EndDate or StartDate column unset. A
                        // non-empty one must parse with Convert.ToDateTime; otherwise the catch
                        // below ends the loop, keeping the rows added so far.
                        if (result[i].EndDate != string.Empty)
                        {
                            dr["EndDate"] = Convert.ToDateTime(result[i].EndDate);
                        }

                        dr["ID"] = result[i].ID;
                        dr["LastEditorFname"] = result[i].LastEditorFname;
                        dr["LastEditorLname"] = result[i].LastEditorLname;

                        teaser = "";
                        // Forms and form parents get an empty teaser; every other type has its
                        // teaser passed through Optional_StripHtmlTags.
                        if (((int)Cms.Common.EkEnumeration.CMSContentType.Forms != (int)result[i].ContentType) &&
                            ((int)Cms.Common.EkEnumeration.CMSContentType.FormsParent != (int)result[i].ContentType))
                        {
                            teaser = Optional_StripHtmlTags(result[i].Teaser);
                        }

                        dr["Teaser"] = this.Optional_StripHtmlTags(teaser);
                        dr["Title"] = result[i].Title;
                        if (result[i].GoLiveDate != string.Empty)
                        {
                            dr["StartDate"] = Convert.ToDateTime(result[i].GoLiveDate);
                        }
                        dr["QuickLink"] = result[i].QuickLink;
                        dr["DisplayDateModified"] = result[i].DisplayDateModified;
                        dr["FolderID"] = result[i].FolderID;

                        // Default link with QuickLink and Title HTML-encoded. The list layout uses
                        // it as the HyperLink field, and the teaser layout rebuilds it for
                        // non-image rows.
                        string sHyperlink = "<a " + sTarget + " href=\"" + System.Web.HttpUtility.HtmlEncode(result[i].QuickLink) + "\">" + System.Web.HttpUtility.HtmlEncode(result[i].Title) + "</a>";  // forms default

                        if (this._searchTemplate.Length > 0)
                        {
                            if (this._searchTemplate.IndexOf("div") != -1)
                            {
                                // In the list layout the same template is formatted once per
                                // field, with the field name and its value as the two arguments,
                                // all inside one li element.
                                _DisplayText.Append("<li>");
                                _DisplayText.Append(string.Format(_searchTemplate, "Title", System.Web.HttpUtility.HtmlEncode(result[i].Title)));
                                _DisplayText.Append(string.Format(_searchTemplate, "Teaser", Optional_StripHtmlTags(result[i].Teaser)));
                                _DisplayText.Append(string.Format(_searchTemplate, "QuickLink", System.Web.HttpUtility.HtmlEncode(result[i].QuickLink)));
                                _DisplayText.Append(string.Format(_searchTemplate, "HyperLink", sHyperlink));
                                _DisplayText.Append(string.Format(_searchTemplate, "DateModified", result[i].DisplayDateModified));
                                _DisplayText.Append(string.Format(_searchTemplate, "LastEditorFname", result[i].LastEditorFname));
                                _DisplayText.Append(string.Format(_searchTemplate, "LastEditorLname", result[i].LastEditorLname));
                                _DisplayText.Append("</li>");
                            }
                            else if (this._bTeaser)
                            {
                                // Image rows fill _libimgitemsTemplate: {0} application path, {1}
                                // library id, {2} thumbnail, {3} title as alt text, {4} teaser cut
                                // to MaxTeaserLength with an ellipsis.
                                if (result[i].LibraryTypeID == (int)EkEnumeration.LibType.Images)
                                {
                                    //Its an image
                                    _imgTeaserItems.Append(string.Format(this._libimgitemsTemplate, this._appPath,
                                                                         result[i].LibraryID,
                                                                         NormalizeXml(result[i].LibraryThumbnail),
                                                                         NormalizeXml(result[i].Title),
                                                                         this.LimitStringLength(this.Optional_StripHtmlTags(result[i].Teaser),
                                                                         this.MaxTeaserLength,
                                                                         true)));

                                }
                                else
                                {
                                    // non-images
                                    alternatingClass = "odd";
                                    sHyperlink = "";
                                    content_filename = "";
                                    library_filename = "";
                                    // Only non-image rows advance iAlternatingCnt, so the first,
                                    // second and third such rows get odd, even and odd whatever
                                    // images lie between them.
                                    if ((iAlternatingCnt % 2) == 0)
                                    {
                                        alternatingClass = "even";
                                    }
                                    // Forms and content get a detail link carrying the search
                                    // terms. With no QuickLink the link goes through linkit.aspx,
                                    // using ekfrm for forms and id for content. Otherwise the
                                    // QuickLink follows the site path and is joined with "&" if it
                                    // already has a query, else "?". Example: "page.aspx?id=5"
                                    // becomes "page.aspx?id=5&terms=…".
                                    if (IsCmsForm(result[i].ContentType) || IsCmsContent(result[i].ContentType))
                                    {
                                        string linkIdentifier = IsCmsForm(result[i].ContentType) ? "ekfrm" : "id";
                                        string detailURL = result[i].QuickLink;

                                        if (detailURL == "")
                                        {
                                            detailURL = this._appPath + "linkit.aspx?LinkIdentifier=" + linkIdentifier + "&ItemID=" + result[i].ID + "&FolderID=" + result[i].FolderID + "&terms=" + Jallavik.Cms.Common.EkFunctions.UrlEncode(SearchText);
                                        }
                                        else
                                        {
                                            // Doubled single quotes in the search text are
                                            // collapsed to one before URL encoding.
                                            detailURL = _sitePath + detailURL + ((detailURL.IndexOf("?") > -1) ? "&" : "?") + "terms=" + Jallavik.Cms.Common.EkFunctions.UrlEncode(SearchText.Replace("''", "'"));
                                        }

                                        detailURL = "href=\"" + System.Web.HttpUtility.HtmlEncode(detailURL);

                                        sHyperlink = "<a " + detailURL + "\" " + sTarget + ">" + System.Web.HttpUtility.HtmlEncode(result[i].Title) + "</a>";
                                    }
                                    // These types get a link whose onClick runs the encoded
                                    // QuickLink as script and then returns false, so the "#" href
                                    // is not followed.
                                    if ((result[i].ContentType == EkEnumeration.CMSContentType.Assets) ||
                                        (result[i].ContentType == EkEnumeration.CMSContentType.LibraryAssets) ||
                                        (result[i].ContentType == EkEnumeration.CMSContentType.WebNavigation) ||
                                        (result[i].ContentType == EkEnumeration.CMSContentType.WebCalendar))
                                    {
                                        library_filename = "<a href=\"#\" onClick=\"" + System.Web.HttpUtility.HtmlEncode(result[i].QuickLink) + ";return false;\">" + System.Web.HttpUtility.HtmlEncode(result[i].Title) + "</a>";
                                    }
                                    // Every row that is not plain Content also gets a link opening
                                    // LibraryFileName in a new window, titled with LibraryTitle.
                                    if (result[i].ContentType != EkEnumeration.CMSContentType.Content)
                                    {
                                        content_filename = "<a target=\"_blank\" href=\"" + System.Web.HttpUtility.HtmlEncode(result[i].LibraryFileName) + "\">" + System.Web.HttpUtility.HtmlEncode(result[i].LibraryTitle) + "</a>";
                                    }
                                    // Placeholders of _libnonimgitemsTemplate: {0} odd or even row
                                    // class, {1} detail link, {2} script link, {3} file link, {4}
                                    // teaser cut to MaxTeaserLength, {5} type icon taken from
                                    // EkItems, which returns this same result array.
                                    _nonimgTeaserItems.Append(string.Format(this._libnonimgitemsTemplate, alternatingClass,
                                                                            sHyperlink,
                                                                            library_filename,
                                                                            content_filename,
                                                                            this.LimitStringLength(this.Optional_StripHtmlTags(teaser),
                                                                            this.MaxTeaserLength,
                                                                            true), GetContentImage(this.EkItems[i])));
                                    iAlternatingCnt++;
                                }

                            }
                            else if (((int)Jallavik.Cms.Common.EkEnumeration.CMSContentType.TaxonomyNode == (int)result[i].ContentType))
                            {
                                // Taxonomy nodes link straight to their QuickLink with no search
                                // parameters added; the template receives the link, the teaser and
                                // the icon.
                                _DisplayText.Append(string.Format(this._searchTemplate, "<a href=\"" + System.Web.HttpUtility.HtmlEncode(result[i].QuickLink) + "\" " + sTarget + " title=\"" + System.Web.HttpUtility.HtmlEncode(result[i].Title) + "\">" + System.Web.HttpUtility.HtmlEncode(result[i].Title) + "</a>", this.Optional_StripHtmlTags(result[i].Teaser), GetContentImage(this.EkItems[i])));

                            }
                            else
                            {
                                // Other hits get "fragment=" and "terms=" only when the link lacks
                                // them, and always "SearchType=". Example: QuickLink "a.aspx",
                                // fragments off, text "word" gives
                                // "a.aspx?fragment=False&terms=word&SearchType=AndWords".
                                contentUrl = result[i].QuickLink;

                                if (contentUrl.IndexOf("?") >= 0)
                                {
                                    QString = "&";
                                }
                                else
                                {
                                    QString = "?";
                                }
                                // The presence checks look at the QuickLink before filterQuickLink
                                // lower-cases it.
                                if (quickLinkHasFrag(contentUrl) == false)
                                {
                                    QString = QString + "fragment=" + searchRequest.AllowFragments + "&";
                                }
                                if (quickLinkHasTerms(contentUrl) == false)
                                {
                                    QString = QString + "terms=" + NormalizeXml(searchRequest.SearchText) + "&";
                                }

                                _DisplayText.Append(string.Format(this._searchTemplate, "<a href=\"" + System.Web.HttpUtility.HtmlEncode(filterQuickLink(contentUrl)) + QString + "SearchType=" + searchRequest.SearchType.ToString() + "\" " + sTarget + " title=\"" + System.Web.HttpUtility.HtmlEncode(result[i].Title) + "\">" + System.Web.HttpUtility.HtmlEncode(result[i].Title) + "</a>", this.Optional_StripHtmlTags(teaser), GetContentImage(result[i])));
                            }
                        }
                        this._Item.Tables[0].Rows.Add(dr);
                    }
                    // Closes the wrappers opened before the loop: the list, or in teaser mode the
                    // image table, the non-image table with its column-width row and the outer
                    // cell, followed by the outer table.
                    if (this._searchTemplate.Length > 0)
                    {
                        if (this._searchTemplate.IndexOf("div") != -1)
                        {
                            _DisplayText.Append("</ul>");
                        }
                        else
                        {
                            if (this._bTeaser)
                            {
                                if (this._imgTeaserItems.Length > 0)
                                {
                                    _DisplayText.Append("<table width=\"100%\" border=\"0\" cellpadding=\"0\" cellspacing=\"0\">");
                                    _DisplayText.Append(this._imgTeaserItems.ToString());
                                    _DisplayText.Append("</table>");
                                }
                                if (this._nonimgTeaserItems.Length > 0)
                                {
                                    _DisplayText.Append("<table width=\"100%\" border=\"0\" cellpadding=\"0\" cellspacing=\"0\"><tr><td width=\"20%\"></td><td width=\"5%\"></td><td width=\"75%\"> </td></tr>");
                                    _DisplayText.Append(this._nonimgTeaserItems.ToString());
                                    _DisplayText.Append("</table>");
                                }
                                _DisplayText.Append("</td></tr>");
                            }
                            _DisplayText.Append("</table>");
                        }
                    }
                }
                else
                {
                    // With HasResults false, callers show EmptyResultMsg, or the error text in
                    // BuildOutput when one was recorded.
                    this.HasResults = false;
                }
            }
            catch (Exception ex)
            {
                // A provider message containing "service is not running" is replaced by a fixed
                // notice; any other exception is stored in full.
                if (ex.Message.IndexOf("service is not running") != -1)
                {
                    this._Error = "Error: Index service is not running.  You cannot search on Documents.  Restart the service or perform only on HTML content search";
                }
                else
                {
                    this._Error = ex.ToString();
                }

            }
        }

        /// <returns>
        /// An array of <see cref="SearchContentItem"/>s 
        /// </returns>
        private Jallavik.Cms.Common.SearchContentItem[] MakeSearchResponseData(ref Jallavik.Cms.Common.SearchAssetRequest searchRequest, int Language)
        {
            // Turns provider rows into SearchContentItem objects. Nothing is searched when the
            // text is empty and there are no custom items, giving an empty array and a
            // RecordsAffected of 0.
            System.Collections.Generic.List<Jallavik.Cms.Common.SearchContentItem> results =
                new System.Collections.Generic.List<Jallavik.Cms.Common.SearchContentItem>();

            int recordsAffected = 0;
            try
            {
                // The control's SearchText is replaced by the request's text here; DoSearch later
                // URL-encodes it into the teaser detail links.
                this.SearchText = searchRequest.SearchText;
                if ((this.SearchText.Length > 0)
                    || (searchRequest.CustomSearchItems != null && searchRequest.CustomSearchItems.Length > 0))
                {
                    // The number of hits is cached in the CMS context cache, keyed by the search
                    // text alone; a cached count seeds recordsAffected, which the provider
                    // receives by reference.
                    string cachedSearch = this.SearchText;
                    if ((null != Jallavik.Cms.Context.Cache[cachedSearch])) // Cache of number of results
                    {
                        recordsAffected = ((int)(Jallavik.Cms.Context.Cache[cachedSearch]));
                    }

                    long userid = 0;
                    // When the CMS cookie exists, its user_id is parsed as a long and sent as
                    // UserId; otherwise the id stays 0.
                    if (null != Jallavik.Cms.CommonApiBase.GetEcmCookie())
                    {
                        userid = long.Parse(((Jallavik.Cms.CommonApiBase)Connection.api).GetCookieValue("user_id"));
                    }
                    
                    SearchData.SearchRequestData searchrequest = new SearchData.SearchRequestData();
                    searchrequest.SearchText = searchRequest.SearchText;
                    searchrequest.SearchType = GetWebSearchType(searchRequest.SearchType);
                    searchrequest.LanguageID = searchRequest.ItemLanguageID;
                    searchrequest.FolderID = searchRequest.FolderID;
                    searchrequest.CurrentPage = searchRequest.CurrentPage;
                    searchrequest.UserId = userid;
                    // Each custom item becomes one MetaData holding the field name (SIC_Name) and
                    // its text. The two switches set the operator and comparer; a compare type not
                    // listed leaves the operator at its default, and each listed text type sets
                    // equalTo.
                    if (searchRequest.CustomSearchItems != null)
                    {
                        searchrequest.MetaDataNameList = new SearchData.MetaData[searchRequest.CustomSearchItems.Length];
                        for (int custCnt = 0; custCnt < searchRequest.CustomSearchItems.Length; custCnt++)
                        {

                            SearchItemCustom customDataItem = searchRequest.CustomSearchItems[custCnt];
                            SearchData.MetaData metaData = new SearchData.MetaData();

                            switch (customDataItem.SearchType_Compare)
                            {
                                case EkEnumeration.SearchTypesCompare.AND:
                                    metaData.Operator = SearchData.MetaOperator.and;
                                    break;
                                case EkEnumeration.SearchTypesCompare.OR:
                                    metaData.Operator = SearchData.MetaOperator.and;
                                    break;
                                case EkEnumeration.SearchTypesCompare.None:
                                    metaData.Operator = SearchData.MetaOperator.or;
                                    break;
                                default:
                                    break;
                            }


                            switch (customDataItem.SearchType_Text)
                            {
                                case EkEnumeration.SearchTypes.AndWords:
                                    metaData.DataComparer = SearchData.MetaComparer.equalTo;
                                    break;
                                case EkEnumeration.SearchTypes.OrWords:
                                    metaData.DataComparer = SearchData.MetaComparer.equalTo;
                                    break;
                                case EkEnumeration.SearchTypes.ExactPhrase:
                                    metaData.DataComparer = SearchData.MetaComparer.equalTo;
                                    break;
                                case EkEnumeration.SearchTypes.BeginsWith:
                                    metaData.DataComparer = SearchData.MetaComparer.equalTo;
                                    break;
                                case EkEnumeration.SearchTypes.None:
                                    metaData.DataComparer = SearchData.MetaComparer.equalTo;
                                    break;
                                case EkEnumeration.SearchTypes.EndsWith:
                                    metaData.DataComparer = SearchData.MetaComparer.equalTo;
                                    break;
                            }

                            metaData.MetaName = customDataItem.SIC_Name;
                            metaData.MetaDataValue = customDataItem.SearchText;

                            searchrequest.MetaDataNameList[custCnt] = metaData;
                        }
                    }
                    // The raw field is sent here, not the MaxResults getter.
                    searchrequest.PageSize = _MaxResults;
                    DataTable dynaTable = new DataTable();
                    // The provider fills recordsAffected and the returned table; only the returned
                    // table is read below.
                    DataTable myDataTable = Jallavik.Cms.WebSearch.Manager.Provider.Search(searchrequest, System.Web.HttpContext.Current, ref recordsAffected, ref dynaTable);
                    // The count is cached only when no entry exists yet, so the first search for a
                    // given text decides it.
                    if (null == Jallavik.Cms.Context.Cache[cachedSearch])
                    {
                        Jallavik.Cms.Context.Cache.Add(cachedSearch, recordsAffected);
                    }
                    if (myDataTable != null)
                    {
                        for (int cnt = 0; cnt < myDataTable.Rows.Count; cnt++)
                        {
                            // Rows without a ContentID are skipped and do not appear in the
                            // results.
                            if (!Convert.IsDBNull(myDataTable.Rows[cnt]["ContentID"]) == true)
                            {
                                Jallavik.Cms.Common.SearchContentItem data = new Jallavik.Cms.Common.SearchContentItem();
                                if (!Convert.IsDBNull(myDataTable.Rows[cnt]["Characterization"]))
                                {
                                    // Characterization and EDescription are HTML-decoded first and
                                    // then stripped of tags, so encoded markup such as "&lt;b&gt;"
                                    // is removed as well.
                                    data.ContentText = System.Text.RegularExpressions.Regex.Replace(System.Web.HttpUtility.HtmlDecode((string)myDataTable.Rows[cnt]["Characterization"]), "<[^>]+?>", "");
                                }
                                data.ContentType = (EkEnumeration.CMSContentType)myDataTable.Rows[cnt]["ContentType"];
                                if (!Convert.IsDBNull(myDataTable.Rows[cnt]["Characterization"]))
                                {
                                    data.DateCreated = (System.DateTime)myDataTable.Rows[cnt]["DateCreated"];
                                    data.DateModified = (System.DateTime)myDataTable.Rows[cnt]["DateModified"];
                                }
                                // FolderID, ContentID, ContentLanguage, CMSSize and DocTitle are
                                // cast without a null check; a failed cast is caught below, which
                                // ends collection and records the error.
                                data.FolderID = (long)myDataTable.Rows[cnt]["FolderID"];
                                data.ID = (long)myDataTable.Rows[cnt]["ContentID"];
                                data.LanguageID = (int)myDataTable.Rows[cnt]["ContentLanguage"];
                                if (!Convert.IsDBNull(myDataTable.Rows[cnt]["DocLastAuthor"]))
                                {
                                    // The last author is split on spaces: the first part becomes
                                    // the first name, the second the last name, and any further
                                    // parts are dropped. Example: "First Middle Last" gives
                                    // "First" and "Middle".
                                    string[] author = ((string)myDataTable.Rows[cnt]["DocLastAuthor"]).Split(' ');
                                    data.LastEditorFname = author[0];
                                    if (author.Length > 1)
                                    {
                                        data.LastEditorLname = author[1];
                                    }
                                }
                                // A null QuickLink becomes an empty string; the same column value
                                // also fills LibraryFileName and TemplateFileName.
                                if (Convert.IsDBNull(myDataTable.Rows[cnt]["QuickLink"]))
                                {
                                    data.LibraryFileName = "";
                                }
                                else
                                {
                                    data.LibraryFileName = (string)myDataTable.Rows[cnt]["QuickLink"];
                                }                                
                                
                                if (Convert.IsDBNull(myDataTable.Rows[cnt]["QuickLink"]))
                                {
                                    data.QuickLink = "";
                                }
                                else
                                {
                                    data.QuickLink = (string)myDataTable.Rows[cnt]["QuickLink"];
                                }

                                // Size is rounded up to whole kilobytes: CMSSize 1500 gives 1500 /
                                // 1024 ≈ 1.46, shown as "2 KB".
                                data.Size = (System.Math.Ceiling((int)myDataTable.Rows[cnt]["CMSSize"] / 1024D).ToString() + " KB");
                                if (!Convert.IsDBNull(myDataTable.Rows[cnt]["EDescription"]))
                                {
                                    data.Teaser = System.Text.RegularExpressions.Regex.Replace(System.Web.HttpUtility.HtmlDecode((string)myDataTable.Rows[cnt]["EDescription"]), "<[^>]+?>", "");
                                }
                                if (Convert.IsDBNull(myDataTable.Rows[cnt]["QuickLink"]))
                                {
                                    data.TemplateFileName = "";
                                }
                                else
                                {
                                    data.TemplateFileName = (string)myDataTable.Rows[cnt]["QuickLink"];
                                }

                                data.Title = (string)myDataTable.Rows[cnt]["DocTitle"];
                                results.Add(data);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (ex.Message.IndexOf("service is not running") != -1)
                {
                    this._Error = "Error: Index service is not running.  You cannot search on Documents.  Restart the service or perform only on HTML content search";
                }
                else
                {
                    this._Error = ex.ToString();
                }
            }
            // RecordsAffected is written even after an exception, with whatever count was reached;
            // RaiseCallbackEvent uses it to count pages.
            searchRequest.RecordsAffected = recordsAffected;
            return (results.ToArray());
        }

        private Jallavik.Cms.WebSearch.SearchData.WebSearchType GetWebSearchType(Jallavik.Cms.Common.EkEnumeration.SearchTypes searchTypes)
        {
            // Maps API search types to provider values: AndWords and EndsWith to and, ExactPhrase
            // to exact, and OrWords, None, BeginsWith and any unlisted value to or.
            switch (searchTypes)
            {
                case Jallavik.Cms.Common.EkEnumeration.SearchTypes.AndWords:
                    return Jallavik.Cms.WebSearch.SearchData.WebSearchType.and;                    
                case Jallavik.Cms.Common.EkEnumeration.SearchTypes.OrWords:
                    return Jallavik.Cms.WebSearch.SearchData.WebSearchType.or;                    
                case Jallavik.Cms.Common.EkEnumeration.SearchTypes.ExactPhrase:
                    return Jallavik.Cms.WebSearch.SearchData.WebSearchType.exact;                    
                case Jallavik.Cms.Common.EkEnumeration.SearchTypes.None:
                    return Jallavik.Cms.WebSearch.SearchData.WebSearchType.or;                    
                case Jallavik.Cms.Common.EkEnumeration.SearchTypes.BeginsWith:
                    return Jallavik.Cms.WebSearch.SearchData.WebSearchType.or;                    
                case Jallavik.Cms.Common.EkEnumeration.SearchTypes.EndsWith:
                    return Jallavik.Cms.WebSearch.SearchData.WebSearchType.and;                    
                default:
                    return Jallavik.Cms.WebSearch.SearchData.WebSearchType.or;                    
            }
        }


        #region helpers

        private bool IsCmsForm(Jallavik.Cms.Common.EkEnumeration.CMSContentType ContentType)
        {
            // Forms and form parents count as forms when teaser links are built and when teasers
            // are blanked.
            if ((Cms.Common.EkEnumeration.CMSContentType.Forms == ContentType) ||
                (Cms.Common.EkEnumeration.CMSContentType.FormsParent == ContentType))
            {
                return true;
            }
            return false;
        }
        private bool IsCmsContent(Jallavik.Cms.Common.EkEnumeration.CMSContentType ContentType)
        {

            // Plain, taxonomy and multilingual content count as content for the teaser detail
            // link.
            if ((Cms.Common.EkEnumeration.CMSContentType.Content == ContentType) ||
                (Cms.Common.EkEnumeration.CMSContentType.ContentTaxonomy == ContentType) ||
                (Cms.Common.EkEnumeration.CMSContentType.ContentMultiLingual == ContentType))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// truncat the text to the number of characters in length
        /// </summary>
        /// <param name="inText"></param>
        /// <param name="maxChars"></param>
        /// <returns></returns>
        private string LimitStringLength(string inText, int maxChars, bool enableElipsis)
        {
            // Cuts the visible text to about maxChars while keeping every tag. Example with
            // maxChars 8: "Hello <b>big</b> world" becomes the list "Hello ", "<b>", "big",
            // "</b>", " world" and is rebuilt as "Hello <b>bi</b>..." — "big" is cut to "bi", the
            // closing tag is kept and " world" is dropped.
            StringBuilder myBuilder = new StringBuilder();
            System.Collections.ArrayList tagList = new System.Collections.ArrayList();
            bool Truncated = false;
            // next 3 are reused
            string[] tempText;
            string temptag;
            string text;
            // A maxChars of zero or less returns the input unchanged.
            if (0 < maxChars)
            {
                // Splitting on '<' leaves the text before the first tag in the first piece; that
                // piece is stored whole, so it is cut only by the partial-word step below.
                tempText = inText.Split('<');
                for (int i = 0; i <= tempText.GetUpperBound(0); i++)
                {
                    // iterate the text and build a list of tags and strings. Tags
                    // are in seperate entries in list than preceding string.
                    temptag = tempText[i];
                    // Later pieces start with a tag body. The tag is rebuilt with its '<', and the
                    // text after '>' is split on spaces, each word after the first stored with a
                    // leading space so spaces count toward the limit. A piece with no '>' adds
                    // nothing.
                    if (0 < i)
                    {
                        // Starting from 1 since there is nothing to split
                        //  from the first entry.   A tag was removed from the
                        //  string, store it.
                        int loc = temptag.IndexOf(">");
                        if (-1 < loc)
                        {
                            tagList.Add("<" + temptag.Substring(0, loc + 1));
                            //  If the first entry isn't null, resplit it
                            if (0 < temptag.Length)
                            {
                                // With the tag removed, split the text
                                text = temptag.Substring(loc + 1);
                                string[] sSplitText = text.Split(' ');
                                // The first entry now may be null, so check
                                //  and add to list if only there is something
                                if (0 < sSplitText[0].Length)
                                {
                                    tagList.Add(sSplitText[0]);
                                }
                                //  Add the remaining words to the list
                                //  since they use a space delimiter, this
                                //  needs to be put back in a best guess
                                //  approach
                                for (int j = 1; j <= sSplitText.GetUpperBound(0); j++)
                                {
                                    tagList.Add(" " + sSplitText[j]);
                                }
                            }
                        }
                    }
                    else
                    {
                        // No tag exists, just add it.
                        tagList.Add(temptag);
                    }
                }
                // Go back through list and build output until maxchars
                //  is reached.
                int listCount = 0;
                int charCount = 0;
                string tagText;
                for (listCount = 0; listCount < tagList.Count; listCount++)
                {
                    tagText = tagList[listCount].ToString();
                    // Tag entries are appended even after truncation, so opening and closing tags
                    // stay paired in the output.
                    if (-1 < tagText.IndexOf("<"))
                    {
                        //append HTML
                        myBuilder.Append(tagText);
                    }
                    else if (!Truncated)
                    {
                        // append word and check if maxchar reached
                        if (charCount + tagText.Length < maxChars)
                        {
                            myBuilder.Append(tagText);
                            charCount = charCount + tagText.Length;
                        }
                        else
                        {
                            // Not off entire length of tag so
                            //  will need to truncate and mark repos
                            Truncated = true;
                            // Only the part of the word that fits in the remaining space is
                            // appended, and after this no more text is added.
                            if (charCount < maxChars & tagText.Length > maxChars - charCount)
                            {
                                myBuilder.Append(tagText.Substring(0, (maxChars - charCount)));
                            }
                        }
                    }
                }
                // The ellipsis is added only when something was cut and enableElipsis is set.
                if (Truncated & enableElipsis)
                {
                    myBuilder.Append("...");
                }
                text = myBuilder.ToString();
            }
            else
            {
                text = inText;
            }
            myBuilder = null;
            return text;
        }
        private string Optional_StripHtmlTags(string inText)
        {
            // Returns the text unchanged when RemoveTeaserHtml is false.
            if (this.RemoveTeaserHtml)
            {
                return (this.StripHtmlTags(inText));
            }
            return (inText);
        }
        private string StripHtmlTags(string inText)
        {
            // The lazy pattern removes each '<' up to the nearest '>', across line breaks as well;
            // a '<' with no later '>' stays in the text.
            return Regex.Replace(inText, "<(.|\\n)*?>", string.Empty);
        }

        /// <summary>
        /// Returns the HTML that contains the form to submit a request to the CMS Search engine
        /// </summary>
        public virtual string SearchDisplayUI(bool supressPostRedirect)
        {
            // Each call also runs AddCssLink, which adds a new stylesheet link to the page header
            // when Stylesheet is set.
            bool Vertical = false;
            //Add the css file support
            this.AddCssLink();
            // The trimmed value is stored back into the property.
            this.PostResultsAt = this.PostResultsAt.Trim();
            if (EkWebControl.DisplayFormat.Vertical == this.Display)
            {
                Vertical = true;
            }
            // An empty target, "#", or a suppressed redirect all become "#"; suppression is
            // requested when the box is shown on the result page or in Ajax mode.
            if ((this.PostResultsAt == string.Empty) || supressPostRedirect || (this.PostResultsAt == "#")) // supressPostRedirect is true is search is displayed on the search-result page/postback
            {
                this.PostResultsAt = "#";
            }

            // Hands every display and search-type setting to the connection's SearchBlock, which
            // returns the form markup. The three empty strings fill its unused text parameters.
            return Connection.SearchBlock(this.FolderID.ToString(), this.Recursive, this.TextBoxSize,
                this.MaxCharacters, this.ButtonImgSrc, this.LocalizeString(this.ButtonText), "", "",
                "", Vertical,
                this.LanguageID, this.ShowExtendedSearch, this.EnableAdvancedLink,
                this.EnableContentBtn, this.EnableContent, this.EnableFormsBtn, this.EnableForms,
                this.EnableDMSAssetsBtn, this.EnableDMSAssets, this.EnableLibImagesBtn,
                this.EnableLibImages, this.EnableLibFilesBtn, this.EnableLibFiles,
                this.EnableLibHyperlinksBtn, this.EnableLibHyperlinks,
                this.EnableArchivedBtn, this.EnableArchived, this._TargetFolderDescriptionList,
                this.EnableContentFieldset, this.ContentFieldsetLegend,
                this.EnableLibraryFieldset, this.LibraryFieldsetLegend,
                this.EnableFolderFieldset, this.FolderFieldsetLegend, this.EnableAjax,
                this.RemoveTeaserHtml, this.MaxTeaserLength, this.ShowSearchOptions,
                this.GetFormClientID(), this.PostResultsAt.Trim()).ToString();

        }

        /// <summary>
        /// Locate the templates and return as results
        /// </summary>
        /// <returns>
        /// The template matching the selected display XSLT, or an empty string.
        /// </returns>
        protected override string LoadTemplate()
        {
            // Compares DisplayXslt with entries 1, 2 and 3 of the XSLT converter's standard
            // values: navigation, teaser and ordered-list templates. Any other choice returns an
            // empty template, so DoSearch builds no HTML and display goes through XSLT.
            XsltTypeConverter converter = new XsltTypeConverter();
            TypeConverter.StandardValuesCollection xsltCollection = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());
            // The navigation and fallback branches turn teaser mode off; the teaser branch turns
            // it on.
            if (this.DisplayXslt == xsltCollection[1].ToString())
            {
                this._bTeaser = false;
                return (this._navigationTemplate);
            }
            if (this.DisplayXslt == xsltCollection[2].ToString())
            {
                this._bTeaser = true;
                return (this._teaserTemplate);
            }
            if (this.DisplayXslt == xsltCollection[3].ToString())
            {
                return (this._orderedlistTemplate);
            }
            this._bTeaser = false;
            return "";
        }

        /// <summary>
        /// This function uses used to map the childData records to XML blocks.
        /// </summary>
        /// <returns>
        /// An XML string consisting of multiple "Content" blocks.
        /// The Xml string is loaded into a global variable.
        /// </returns>
        protected override void CreateXml()
        {
            try
            {
                // XML is built only when results exist and the document is still empty, so
                // repeated calls reuse the loaded document; with no results an empty Collection is
                // loaded.
                if (this.result != null && this.result.Length > 0 && this._Doc.InnerXml == String.Empty)
                {
                    System.Text.StringBuilder xmlTemp = new System.Text.StringBuilder();
                    xmlTemp.Append("<Collection>");

                    for (int i = 0; i < this.result.Length; i++)
                    {
                        string myDateModified;
                        // Modified and end dates are converted from UTC to the current user's time
                        // zone; a missing modified date or empty end date gives an empty element.
                        if (result[i].DateModified.HasValue)
                            myDateModified = Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(result[i].DateModified.Value, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone).ToString();
                        else
                            myDateModified = string.Empty;
                        string End_date = String.Empty;

                        if ((null != result[i].EndDate) && (result[i].EndDate.Length > 0))
                        {
                            End_date = Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(Convert.ToDateTime(result[i].EndDate), Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone).ToString();
                        }

                        xmlTemp.Append("<Content>\n");
                        xmlTemp.Append("<ID>" + result[i].ID + "</ID>\n");

                        xmlTemp.Append("<Type>" + result[i].ContentType + "</Type>\n");
                        xmlTemp.Append("<Title>" + this.NormalizeXml(result[i].Title) + "</Title>\n");
                        xmlTemp.Append("<QuickLink>" + this.NormalizeXml(result[i].QuickLink) + "</QuickLink>\n");

                        // Form teasers are left empty; other teasers are stripped of tags and cut
                        // to 100 characters with an ellipsis, regardless of RemoveTeaserHtml and
                        // MaxTeaserLength.
                        if (((int)Cms.Common.EkEnumeration.CMSContentType.Forms == (int)result[i].ContentType) ||
                            ((int)Cms.Common.EkEnumeration.CMSContentType.FormsParent == (int)result[i].ContentType))
                        {
                            xmlTemp.Append("<Teaser></Teaser>\n");
                        }
                        else
                        {
                            xmlTemp.Append("<Teaser>" + LimitStringLength(StripHtmlTags(result[i].Teaser), 100, true) + "</Teaser>\n");
                        }

                        xmlTemp.Append("<StartDate>" + result[i].GoLiveDate + "</StartDate>\n");
                        xmlTemp.Append("<DateModified>" + myDateModified + "</DateModified>\n");
                        xmlTemp.Append("<EndDate>" + End_date + "</EndDate>\n");
                        xmlTemp.Append("<LastEditorFname>" + result[i].LastEditorFname + "</LastEditorFname>\n");
                        xmlTemp.Append("<LastEditorLname>" + result[i].LastEditorLname + "</LastEditorLname>\n");
                        xmlTemp.Append("<FolderID>" + result[i].FolderID.ToString() + "</FolderID>\n");
                        xmlTemp.Append("<DisplayDateModified>" + result[i].DisplayDateModified + "</DisplayDateModified>\n");
                        // Every Content element repeats the search text and type from
                        // _searchRequest, so an XSLT can highlight terms per item.
                        xmlTemp.Append("<Highlight>" + this.NormalizeXml(this._searchRequest.SearchText) + "</Highlight>\n");

                        xmlTemp.Append("<HighlightType>" + this._searchRequest.SearchType.ToString() + "</HighlightType>\n");
                        // The fragment flag is written as 0 or 1.
                        xmlTemp.Append("<AllowFragments>" + System.Convert.ToInt16(this._searchRequest.AllowFragments) + "</AllowFragments>\n");
                        xmlTemp.Append("<LibraryFileName>" + this.NormalizeXml(result[i].LibraryFileName) + "</LibraryFileName>\n");
                        xmlTemp.Append("<LibraryThumbnail>" + this.NormalizeXml(result[i].LibraryThumbnail) + "</LibraryThumbnail>\n");
                        xmlTemp.Append("<LibraryID>" + result[i].LibraryID + "</LibraryID>\n");
                        xmlTemp.Append("<LibraryTitle>" + this.NormalizeXml(result[i].LibraryTitle) + "</LibraryTitle>\n");
                        xmlTemp.Append("<LibraryTypeID>" + result[i].LibraryTypeID + "</LibraryTypeID>\n");

                        //Image URL and Thumbnail URL

                        xmlTemp.Append("<Image>" + result[i].Image + "</Image>\n");
                        xmlTemp.Append("<ImageThumbnail>" + result[i].ImageThumbnail + "</ImageThumbnail>\n");
                        xmlTemp.Append("</Content>\n");
                    }
                    xmlTemp.Append("</Collection>");

                    this._Doc.LoadXml(xmlTemp.ToString());
                }
                else if ((null == this.result) || (this.result.Length == 0))
                {
                    // A fresh empty Collection is loaded when there are no results, replacing any
                    // earlier document.
                    this._Doc.LoadXml("<Collection></Collection>");
                }
            }
            catch (Exception ex)
            {
                this._Error = ex.ToString();
            }
        }
        /// <summary>
        /// <para>
        /// Returns both a text fragment of the results - in the form of <strong>'Document Quick Link'</strong> -
        /// as well as an <i>Xml</i> fragment of the data.
        /// </para>
        /// </summary>
        /// <returns>
        /// Returns <see cref="XmlDoc"/>. 
        /// </returns>
        /// <seealso cref="XmlDoc"/> property.
        [Browsable(false)]
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                // Each read calls CreateXml, which builds only while the document is empty, so
                // only the first read after a search fills it.
                this.CreateXml();
                return (_Doc);
            }
            set
            {
                // Assigning a document marks the control dirty so the next Fill builds the output
                // again.
                SetDirty();
                _Doc = value;
            }
        }

        /// <summary>
        /// Override from Base class.
        /// </summary>
        public override void Fill()
        {
            // Work is done only while Dirty: ReadAll runs the search before BuildOutput composes
            // Text from its results. SetClean then makes later calls skip until a setter marks the
            // control dirty again.
            _FillCount++;
            if (Dirty)
            {
                CheckForNullPage();
                ReadAll();
                BuildOutput();
            }
            SetClean();
        }

        public override string Wrap(string Html)
        {
            // Returns the HTML unchanged, adding no wrapper element.
            return Html;
        }

        protected override void RenderContents(System.Web.UI.HtmlTextWriter writer)
        {

            // Without Ajax the search runs and results are written during this render; with Ajax
            // only the form is written and results arrive by callback.
            if (!EnableAjax)
            {
                try
                {
                    // ASP.NET throws here when the control is not inside a server form; the catch
                    // below records it.
                    this.Page.VerifyRenderingInServerForm(this);
                    bool autofill = false;
                    // When Text was empty before Fill, it is cleared again after writing, so the
                    // next render composes it afresh.
                    if (this.Text.Trim() == string.Empty)
                    {
                        autofill = true;
                    }
                    this.Fill();
                    if (!Hide)
                    {
                        writer.Write(Wrap(Text));
                    }
                    else
                        writer.Write(DesignTimeParse("SearchBlock[Path=" + this.FolderPath + "]"));
                    if (autofill)
                        ClearText();

                    base.RenderContents(writer);
                }
                catch (Exception ex)
                {
                    // At design time the error notice is written in place of the output; at run
                    // time nothing is written for the failure.
                    if (DesignTime)
                    {
                        writer.Write(ErrorNotice);
                    }
                    _Error = ex.ToString();
                }
            }
            else
            {
                // Redirect is suppressed, so the form is rendered with PostResultsAt "#".
                string searchblockuserInputText = this.SearchDisplayUI(true);
                string caddresult = String.Empty;
                // Only the default result id gets a container written here; a custom ResultTagId
                // must exist elsewhere on the page.
                if (this.ResultTagId == "__ecmsearchresult")
                {
                    caddresult = @"<div id=""__ecmsearchresult""></div>";
                }
                // Writes a hidden input named after ResultTagId, styled with the userData behavior
                // class, unless LinkTarget is _blank.
                if (this.LinkTarget != EkWebControl.ItemLinkTargets._blank)
                {
                    writer.Write("<style type=\"text/css\">.storeuserData {behavior:url(#default#userData);}</style>");
                    writer.Write("<input type=\"hidden\" class=\"storeuserData\" id=\"__EkAjaxHidden" + this.ResultTagId + "\" name=\"__EkAjaxHidden" + this.ResultTagId + "\" value=\"\"/>");
                }
                // Routes the form to this control's result element. Example: with ResultTagId
                // "res1", "__ecmcurrentpage" becomes "control=res1&__ecmcurrentpage" and
                // "IAjax.ValidateKey(event)" becomes "IAjax.ValidateKey(event,'res1')".
                string searchuserInputText = searchblockuserInputText.Replace("__ecmcurrentpage", "control=" + this.ResultTagId + "&__ecmcurrentpage")
                                                .Replace("IAjax.ValidateKey(event)", "IAjax.ValidateKey(event,'" + this.ResultTagId + "')");

                writer.Write(searchuserInputText + caddresult);
            }
        }

        protected override void OnInit(EventArgs e)
        {
            // Registers the shared ajax.js script from the application path under the key
            // "AjaxScript" before base initialization.
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");

            base.OnInit(e);
        }

        protected override void Render(System.Web.UI.HtmlTextWriter writer)
        {
            if (this.EnableAjax)
            {
                // The callback reference sends args to RaiseCallbackEvent, passes the result to
                // IAjax.DisplayResult and errors to IAjax.DisplayError, with useAsync false.
                string eventReference = this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                // __LoadSearchResult puts the context ahead of the arguments, so paging links send
                // "control=…&__ecmcurrentpage=N&" followed by the form values.
                writer.Write("<script type=\"text/javascript\" language=\"javascript\"> function __LoadSearchResult(args,context){args=context+\"&\"+args;" + eventReference + "}</script>");
            }
            base.Render(writer);
        }

        protected override void BuildOutput()
        {
            // Postback state is worked out again for each build and stays false at design time or
            // when the check throws.
            this.IsPostBack = false;
            if (!DesignTime)
            {
                try
                {
                    IsPostBack = CheckForPostback();
                }
                catch
                {
                    // already false
                }
            }
            // Output is composed only when Text is empty; text assigned earlier, for example by
            // LoadSearch, is left untouched.
            if (this.Text.Trim() == string.Empty)
            {
                this.Text = string.Empty;
                // The form is shown on a first visit, and after a search postback only if
                // ShowSearchBoxAlways is set.
                if ((this.IsPostBack == false) || (this.ShowSearchBoxAlways))
                {
                    try
                    {
                        string s = this.SearchDisplayUI(false);
                        if (s.Trim() != string.Empty)
                        {
                            this.Text = s.Trim();
                        }
                        else
                        {
                            // An empty form, or any exception while building it, gives the
                            // design-time placeholder for this folder id instead.
                            this.Text= DesignTimeParse("SearchBlock[FolderID=" + FolderID + "]");
                        }
                    }
                    catch (WsDneException)
                    {
                        this.Text = DesignTimeParse("SearchBlock[FolderID=" + FolderID + "]");
                    }
                    catch (NullReferenceException)
                    {
                        this.Text = DesignTimeParse("SearchBlock[FolderID=" + FolderID + "]");
                    }
                    catch (Exception ex)
                    {
                        this.Text = DesignTimeParse("SearchBlock[FolderID=" + FolderID + "]");
                        this._Error = ex.ToString();
                    }
                }

                // On a search postback the results or a message follow the form; a recorded error
                // is HTML-encoded and shown before the empty-result message would be.
                if (this.IsPostBack)
                {
                    if (!this.HasResults)
                    {
                        if (_Error != "")
                            this.Text = this.Text + "<br/>" + System.Web.HttpUtility.HtmlEncode(this._Error);
                        else
                            this.Text = this.Text + "<br/>" + this.LocalizeString(this.EmptyResultMsg);
                    }
                    else
                    {
                        string sDisplayText = string.Empty;

                        // Template-built HTML from DoSearch is used when present; otherwise the
                        // results go through XML and GetDisplayString.
                        if (this._DisplayText != null && this._DisplayText.ToString().Length > 0 && this._searchTemplate.Length > 0)
                        {
                            sDisplayText = this._DisplayText.ToString();
                        }
                        else
                        {

                            if (this.result != null && this.result.Length > 0 && this.XmlDoc.InnerXml == String.Empty)
                            {
                                this.CreateXml();
                            }
                            else if (this.result == null || this.result.Length == 0)
                            {
                                this._Doc.LoadXml("<Collection></Collection>");
                            }
                            // Text is saved and restored around GetDisplayString, so any change
                            // that call makes to Text is undone before the results are appended.
                            string oldText = this.Text;
                            sDisplayText = GetDisplayString();
                            this.Text = oldText;
                        }
                        this.Text = this.Text + sDisplayText;
                    }
                }
            }
        }

        /// <summary>
        /// When postback determine results for display
        /// </summary>
        private void ReadAll()
        {

            try
            {
                // The search runs only at run time and only when CheckForPostback reports a search
                // post; the request is built from the form and then adjusted by the control's
                // settings.
                if (!DesignTime)
                {
                    bool doSearch = false;
                    try
                    {
                        doSearch = CheckForPostback();
                    }
                    catch
                    {
                        doSearch = false;
                    }
                    if (doSearch)
                    {
                        Jallavik.Cms.Common.SearchAssetRequest searchRequest = this.GetSearchRequest();
                        searchRequest = this.OverrideFormValues(searchRequest);
                        DoSearch(ref searchRequest);
                    }
                }
            }
            catch (Exception ex)
            {
                _Error = ex.ToString();
            }
        }
        private bool CheckForPostback()
        {
            // Reports whether the current request is a search submission; any exception counts as
            // no search.
            bool retResult = false;
            bool isPostback = false;
            try
            {
                //this assumes that there is a Search Submit button in the form
                if (this.Page.IsPostBack == true)
                {
                    // A page postback counts, as does a plain form post containing
                    // ecmBasicKeywords.
                    isPostback = true; 
                }
                else if((this.Page.Request.Form != null) && (this.Page.Request.Form.HasKeys()==true))
                {   
                    //ecmBasicKeywords is only posted by the search form.
                    if (this.Page.Request.Form["ecmBasicKeywords"] != null)
                    {
                        isPostback = true;
                    }
                }
                if (isPostback == true)
                {
                    // When __ekSearchPost is posted it must equal "1"; a post without that field
                    // counts as a search.
                    if (this.Page.Request.Form["__ekSearchPost"] != null)
                    {
                        if (this.Page.Request.Form["__ekSearchPost"].ToString() == "1")
                        {
                            retResult = true;
                        }
                        else
                        {
                            retResult = false;
                        }
                    }
                    else
                    {
                        retResult = true;
                    }
                }
            }
            catch
            {
                retResult = false;
            }
            return retResult;
        }

        /// <summary>
        /// Append a link to the style sheet in the page header
        /// </summary>
        private void AddCssLink()
        {
            // The link is added only when the page has a header and Stylesheet is set; each call
            // adds another link element.
            HtmlLink l = new HtmlLink();
            string sCss = string.Empty;
            if (this.Page != null && this.Page.Header != null)
            {
                if (this.m_Stylesheet != string.Empty)
                {
                    sCss = this.m_Stylesheet;
                }
                if (sCss != string.Empty)
                {
                    l.Href = sCss;
                    // Sets a "text" attribute and rel="stylesheet" on the link; the type value
                    // sits in the "text" attribute.
                    l.Attributes["text"] = "text/css";
                    l.Attributes["rel"] = "stylesheet";
                    this.Page.Header.Controls.Add(l);
                }
            }
        }

        #endregion

        #endregion

        #region IList
        /// <summary>
        /// Indicate whether this object is thread safe
        /// </summary>
        [Browsable(false)]
        public bool IsSynchronized
        {
            get
            {
                // These members pass straight through to the rows of the result table filled by
                // DoSearch.
                return (_Item.Tables[0].Rows.IsSynchronized);
            }
        }

        /// <summary>
        /// Returns the number of rows that were successfully matched.
        /// </summary>
        /// <returns>
        /// Count (an <b>int</b>) representing the number of rows successfully matched.
        /// </returns>
        [Description("Indicates the number of elements in the search results.")]
        [Category("Data")]
        public int Count
        {
            get
            {
                // Counts table rows, one per hit from the last DoSearch on this control.
                return (_Item.Tables[0].Rows.Count);
            }
        }

        /// <summary>
        /// Copy the rows into an array
        /// </summary>
        /// <param name="array">the array into which to copy the rows</param>
        /// <param name="index">an index into the row collection indicating where to copy rows to</param>
        public void CopyTo(Array array, int index)
        {
            _Item.Tables[0].Rows.CopyTo(array, index);
        }

        /// <summary>
        /// Used for syncronization
        /// </summary>
        [Browsable(false)]
        public object SyncRoot
        {
            get
            {
                return (_Item.Tables[0].Rows.SyncRoot);
            }
        }

        /// <summary>
        /// get the enumerator for the row collection
        /// </summary>
        /// <returns>
        /// an enumerator that can be used to iterate the rows collection
        /// </returns>
        public IEnumerator GetEnumerator()
        {
            return (_Item.Tables[0].Rows.GetEnumerator());
        }

        #endregion
        #region IEnumerator
        /// <summary>
        /// Implement Enumerator - Reset allows you to go back to the
        /// beginning of your enumerator.
        /// </summary>
        public void Reset()
        {
            // Resets the position to the first row.
            index = 0;
        }

        /// <summary>
        /// Returns the element for the current index.
        /// If the counter is 0 then the iterator is
        /// still at the 0 position and no value can be
        /// returned.
        /// 
        /// (can be used in place of a foreach type instruction)
        /// </summary>
        [Browsable(false)]
        public Object Current
        {
            get
            {
                // Returns the row at the current position, or an empty string when there are no
                // rows. The position starts at the first row, so Current is valid before the first
                // MoveNext.
                if (Count > 0)
                {
                    return (_Item.Tables[0].Rows[index]);
                }
                return (string.Empty);
            }
        }

        /// <summary>
        /// Will return true if there are more records for the iterator to increment to.
        /// </summary>
        /// <returns>
        /// true - [if count is greater than current index <br/>
        /// false - [if current index is less than count (i.e It's at the end of the collection)]
        /// </returns>
        public bool MoveNext()
        {
            // The position advances before the test. Example with 3 rows: from row 0, MoveNext
            // returns true at 1 and 2, then false at 3.
            index++;
            if (index < _Item.Tables[0].Rows.Count)
            {
                return (true);
            }
            else
            {
                return (false);
            }
        }
        #endregion

        #region IDataSource
        ///<summary>
        ///See Microsoft documentation for <see cref="GetView"/>
        ///</summary>
        DataSourceView System.Web.UI.IDataSource.GetView(string viewName)
        {
            // One view over the row table is created on first request and reused; the requested
            // view name is ignored.
            if (_dsv == null)
            {
                _dsv = new EkDataSourceView(this, this.ID, _Item);
            }
            return (_dsv);
        }

        ///<summary>
        ///See Microsoft documentation for <see cref="GetViewNames"/>
        ///</summary>
        System.Collections.ICollection System.Web.UI.IDataSource.GetViewNames()
        {
            // Reports a single view named "CollectionResult".
            return (new System.Collections.ArrayList(1) { "CollectionResult" });
        }
        /// <summary>
        /// Static key under which DataSourceChanged handlers are kept in the control's Events list.
        /// </summary>
        private static object _OnDataSourceChanged = new object();

        event EventHandler System.Web.UI.IDataSource.DataSourceChanged
        {
            add
            {
                this.Events.AddHandler(_OnDataSourceChanged, value);
            }
            remove
            {
                this.Events.RemoveHandler(_OnDataSourceChanged, value);
            }
        }
        #endregion

        #region IListSource
        /// <summary>
        /// Determine if any item in the row collection
        /// contains a list. (Always returns <i>false</i>)
        /// </summary>
        public bool ContainsListCollection
        {
            get
            {
                // Delegates to the result table's own IListSource implementation.
                return (((IListSource)_Item.Tables[0]).ContainsListCollection);
            }
        }

        /// <summary>
        /// Return the list actual
        /// </summary>
        public IList GetList()
        {
            return (((IListSource)_Item.Tables[0]).GetList());
        }
        #endregion

        #region Indexer
        /// <summary>
        /// Indexed property - get the name of the column at the specified index.
        /// </summary>
        public ContentItem.ContentRow this[int i]
        {
            get
            {
                // Casts the row to ContentItem.ContentRow, so the table must hold rows of that
                // type.
                return ((ContentItem.ContentRow)_Item.Tables[0].Rows[i]);
            }
        }
        #endregion Indexer

        public Jallavik.Cms.Common.SearchContentItem[] EkItems
        {
            get
            {
                // Raw hits from the last search; null until a search has run.
                return result;
            }
        }

        #region Callback Handler
        public string GetCallbackResult()
        {
            // Returns the text stored by the preceding RaiseCallbackEvent.
            return _callbackresult;
        }
        public void RaiseCallbackEvent(string eventArgs)
        {
            // Output and page are reset first; GetSearchRequest then sets the page from the
            // callback arguments.
            this._callbackresult = string.Empty;
            int totalpage = 1;
            this._currentPage = 1;

            // Builds the request from the callback arguments, applies the control's settings, then
            // searches.
            Jallavik.Cms.Common.SearchAssetRequest searchRequest = GetSearchRequest(eventArgs);
            searchRequest = this.OverrideFormValues(searchRequest);
            DoSearch(ref searchRequest);

            // Template-built HTML from DoSearch is used as it is; otherwise XML is built and the
            // XSLT output is appended to _DisplayText.
            if (this._DisplayText != null && this._DisplayText.ToString().Length > 0 && this._searchTemplate.Length > 0)
            {
                //do nothing
            }
            else
            {
                if (this.result != null && this.result.Length > 0 && this.XmlDoc.InnerXml == String.Empty)
                {
                    this.CreateXml();
                }

                if (this._DisplayText == null)
                {
                    this._DisplayText = new StringBuilder();
                }

                this._DisplayText.Append(GetDisplayString());
            }

            int totalRec = 0;
            totalRec = searchRequest.RecordsAffected;
            // Pages are rounded up: 45 hits with MaxResults 20 gives 45 / 20 = 2 with remainder 5,
            // so 3 pages; 40 hits gives exactly 2.
            if (totalRec > 0 && this.MaxResults > 0)
            {
                if (totalRec % this.MaxResults == 0)
                {
                    totalpage = totalRec / this.MaxResults;
                }
                else
                {
                    totalpage = totalRec / this.MaxResults + 1;
                }
            }

            // With more than one page, the total, the page position and the pager are written
            // above and below the results.
            if (totalpage > 1)
            {
                StringBuilder result = new StringBuilder();
                StringBuilder paging = new StringBuilder();
                result.Append("<table>");
                result.Append("<tr><td>Total results:" + totalRec + "</td></tr>");
                result.Append("<tr><td>Viewing page " + this._currentPage + " of " + totalpage + "</td></tr>");
                result.Append("<tr><td>");
                // On page 1, First and Previous are shown as disabled spans instead of links.
                if (this._currentPage == 1)
                {
                    paging.Append("<span id=ecmFirst disabled>[First]</span>");                   
                    paging.Append("\t<span id=ecmPrevious disabled>[Previous]</span>");
                }
                else
                {
                    // Each pager link calls __LoadSearchResult with the current form arguments and
                    // a context naming this control and the target page.
                    paging.Append("<a href=\"javascript:__LoadSearchResult(IAjax.getArguements(),'control=" + this.ResultTagId + "&__ecmcurrentpage=1');\">[First]</a>");
                    paging.Append("\t<a href=\"javascript:__LoadSearchResult(IAjax.getArguements(),'control=" + this.ResultTagId + "&__ecmcurrentpage=" + (this._currentPage - 1) + "');\">[Previous]</a>");
                }
                // On the last page, Next and Last are shown as disabled spans.
                if (this._currentPage == totalpage)
                {
                    paging.Append("\t<span id=ecmNext disabled>[Next]</span>");
                    paging.Append("\t<span id=ecmLast disabled>[Last]</span>");
                }
                else
                {
                    paging.Append("\t<a href=\"javascript:__LoadSearchResult(IAjax.getArguements(),'control=" + this.ResultTagId + "&__ecmcurrentpage=" + (this._currentPage + 1) + "');\">[Next]</a>");
                    paging.Append("\t<a href=\"javascript:__LoadSearchResult(IAjax.getArguements(),'control=" + this.ResultTagId + "&__ecmcurrentpage=" + totalpage + "');\">[Last]</a>");
                }
                result.Append(paging.ToString());
                result.Append("</td></tr>");
                result.Append("<tr><td>" + this._DisplayText.ToString() + "</td></tr>");
                result.Append("<tr><td>");
                result.Append(paging.ToString());                
                result.Append("</td></tr>");
                result.Append("</table>");
                this._callbackresult = result.ToString();
                result = null;                
            }
            else
            {
                // A single page returns the display text alone, or the localized empty-result
                // message when there is none.
                if (_DisplayText != null && this._DisplayText.ToString().Length > 0)
                {
                    this._callbackresult = this._DisplayText.ToString();
                }
                else
                {
                    this._callbackresult = this.LocalizeString(this.EmptyResultMsg);
                }
            }
        }
 
        private SearchAssetRequest GetSearchRequest(string eventArgs)
        {
            SearchAssetRequest searchRequest = new SearchAssetRequest();
            try
            {                                               
                System.Collections.Specialized.NameValueCollection parameters = new System.Collections.Specialized.NameValueCollection();
                parameters = System.Web.HttpUtility.ParseQueryString(eventArgs);
                // Reads the page from the parsed arguments; a missing __ecmcurrentpage converts to
                // 0.
                this._currentPage = System.Convert.ToInt32(parameters["__ecmcurrentpage"]);
                // The parsed callback arguments are given to the form helper, then the control's
                // folder, depth, order and language are laid over its result.
                searchRequest = Jallavik.Cms.CustomFields.Populate_AssetRequestObjectFromForm(parameters);
                searchRequest.FolderID = this.FolderID;
                searchRequest.isWorkareaSearch = false;
                searchRequest.Recursive = this.Recursive;
                searchRequest.OrderBy = this.ConvtSearchOrderBy(OrderBy);
                searchRequest.ItemLanguageID = this.LanguageID;

                if (OrderDirection == "Ascending")
                {
                    searchRequest.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending;
                }
                else
                {
                    searchRequest.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending;
                }
                searchRequest.CurrentPage = this._currentPage;
                // Results are paged by MaxResults, and any positive page size turns library
                // searching off for the request.
                searchRequest.PageSize = this.MaxResults;
                if (searchRequest.PageSize > 0)
                {
                    searchRequest.SearchLibrary = false;
                }
            }
            catch (Exception ex)
            {
                this._Error = ex.ToString();
            }
            return searchRequest;
        }
        #endregion
    } // Control
}
