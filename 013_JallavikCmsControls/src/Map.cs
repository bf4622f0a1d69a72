/*
 * Renders a map web control and answers the searches its client script makes. During a normal page
 * request it registers stylesheets and scripts. It then writes the provider script, an inline EVar
 * constructor built from the control's settings, a category tree and an optional preloaded item,
 * then Map.js and the HTML of a markup template. Client code calls __LoadMap, which goes through
 * ASP.NET's callback mechanism to RaiseCallbackEvent; that method parses the arguments into a
 * MapSearchRequest, and GetMapData sends it to a content, user or find-user search whose JSON
 * string is kept for GetCallbackResult. AddAttributesToRender runs before RenderContents so the
 * captured size reaches the script, and GetMapCategory fills CategoryPath before the script and
 * the hidden field read it.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Configuration;
    using System.Globalization;
    using System.Web.UI;
    using System.Web.UI.WebControls.WebParts;
    using Jallavik.Cms;
    using Jallavik.Cms.API;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Settings;
    using PersonalizableAttribute = System.Web.UI.WebControls.WebParts.PersonalizableAttribute;
    using System.Text.RegularExpressions;
    using System.Collections.Specialized;

    /// <summary>
    /// Defines the Map class that renders a Map.
    /// </summary>
    [DefaultProperty("Text"), ToolboxData("<{0}:Map runat=server></{0}:Map>")]
    public class Map : EkWebControl, ICallbackEventHandler
    {
        private bool _membersOnly = false;
        /// <summary>
        /// Gets or sets a Querystring parameter for the ID of a user.
        /// </summary>
        [Category("Jallavik"), TypeConverterAttribute(typeof(string))]        
        [Description("Gets or sets a Querystring parameter for the ID of a user."), DefaultValue("id")]
        public string TemplateParamName
        {
            // Names the query-string key added to TemplateUserProfile links in user results; with
            // the default id, a link for user 42 ends in ?id=42.
            get
            {
                return _templateParamName;
            }
            set
            {
                this._templateParamName = value;
            }
        }

        /// <summary>
        /// Gets or sets in integer value indicating stylesheet for the map control
        /// </summary>
        [Category("Jallavik")]
        [Description("Allows selecting a different CSS file for the map server control."), TypeConverterAttribute(typeof(string))]
        [DefaultValue("csslib/map.css")]
        public string Stylesheet
        {
            // An empty value, or the name of the managed map stylesheet, registers the managed map
            // stylesheet in RegisterClientScript; any other value is registered as a custom
            // stylesheet path under the map stylesheet's key.
            get
            {
                return this._stylesheet;
            }
            set
            {
                this._stylesheet = value;
            }
        }

        /// <summary>
        /// Gets or sets in string value indicating MapProvider
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(Provider.VirtualEarth),
        Description("Provider to connect map server. The supported providers are VirtualEarth and Google."),
        WebBrowsable, Personalizable()]
        public Provider MapProvider
        {
            // The enum name plus Map, such as GoogleMap, is the appSettings key for the provider
            // script URL; the lowercased name is also passed to the client.
            get
            {
                return _mapProvider;
            }
            set
            {
                _mapProvider = value;
            }
        }

        /// <summary>
        /// Content sends searches and the preloaded item through the content search and
        /// GetMapDataForContent. User sends them through the user searches and GetMapDataForUser,
        /// and also selects category display type 1 in GetMapCategory.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(MapData.Content), Description("Sets source for the search result."),
        WebBrowsable, Personalizable()]
        public MapData SearchData
        {
            get
            {
                return _mapdata;
            }
            set
            {
                _mapdata = value;
            }
        }

        /// <summary>
        /// Relative page that user results link to. When it is empty, user items get an empty QLink
        /// instead of a link built from the site path, this value, TemplateParamName and the user
        /// ID.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(""), Description("Sets the link for user profile.")]
        public string TemplateUserProfile
        {
            get
            {
                return _mapUserProfileUrl;
            }
            set
            {
                _mapUserProfileUrl = value;
            }
        }
        
        /// <summary>
        /// Only the user searches read this; when it is true they add a filter requiring
        /// contenttype equal to 1.
        /// </summary>
        [Category("Jallavik"), TypeConverterAttribute(typeof(bool))]
        [Description("When source of Map search is set to User, this property allows limiting results for security; When true, search only returns members. When false, returns members and CMS uers.")]
        [DefaultValue("false")]
        public bool MembersOnly
        {
            get
            {
                return this._membersOnly;
            }
            set
            {
                this._membersOnly = value;
            }
        }


        /// <summary>
        /// Kept as text; CreateMapScript passes it through FormatCoordinate, so a value that does
        /// not parse as an invariant-culture number reaches the client as 0.
        /// </summary>
        [Bindable(true), Category("Jallavik"),
        Description("Startup latitude value while loading control."),
        WebBrowsable, Personalizable()]
        public string Latitude
        {
            get
            {
                return _latitude;
            }
            set
            {
                _latitude = value;
            }
        }

        [Bindable(true), Category("Jallavik"),
        Description("Startup longitude value while loading control."),
        WebBrowsable, Personalizable()]
        public string Longitude
        {
            get
            {
                return _longitude;
            }
            set
            {
                _longitude = value;
            }
        }

        /// <summary>
        /// Sent to the client through JS.EscapeAndEncode as the Address value of the startup
        /// script.
        /// </summary>
        [Bindable(true), Category("Jallavik"),
        Description("A default address while loading control. If this value is set, the Latitude and Longitude properties are ignored."),
        WebBrowsable, Personalizable()]
        public string Address
        {
            get
            {
                return _address;
            }
            set
            {
                _address = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(13),
        Description("Startup zoom level. Accepted values between 1 and 19."),
        WebBrowsable, Personalizable()]
        public int StartZoomLevel
        {
            get
            {
                return _startzoomLevel;
            }
            set
            {
                _startzoomLevel = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(1),
        Description("Search will not be performed beyond this zoom level."),
        WebBrowsable, Personalizable()]
        public int MinZoomLevel
        {
            get
            {
                return _minZoomLevel;
            }
            set
            {
                // Values below 1 are raised to 1, so 0 and -5 both store 1; larger values are
                // stored as given.
                if (value < 1)
                    _minZoomLevel = 1;
                else
                    _minZoomLevel = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(Style.Road), Description("Map style accepted values are \"Hybrid\", \"Road\" and \"Satellite\"")]
        public Style MapStyle
        {
            get
            {
                return _mapStyle;
            }
            set
            {
                _mapStyle = value;
            }
        }

        /// <summary>
        /// Read in RaiseCallbackEvent. When MapCategory is above 0 and a callback sends no
        /// category, the search is limited to the MapCategory path instead of running with no
        /// category.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("It will force the category filter to MapCategory being applied on startup and on clearall.")]
        public bool ForceCategory
        {
            get
            {
                return _forceCatOnLoad;
            }
            set
            {
                _forceCatOnLoad = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(true), Description("Enables or disables the Google type control and the zoom, direction and type control for Virtual Earth.")]
        public bool TypeControl
        {
            get
            {
                return _maptypecontrol;
            }
            set
            {
                _maptypecontrol = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(true), Description("Enable or Disable zoom control for Google map only.")]
        public bool ZoomControl
        {
            get
            {
                return _zoomcontrol;
            }
            set
            {
                _zoomcontrol = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(true), Description("Enable or disable GeoControl which allows a user to perform a search and get directions.")]
        public bool GeoControl
        {
            get
            {
                return _GeoControl;
            }
            set
            {
                _GeoControl = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(true),
        Description("Enable or disable text output for the search results."),
        WebBrowsable, Personalizable()]
        public bool DisplayTextResult
        {
            get
            {
                return _DisplayTextResult;
            }
            set
            {
                _DisplayTextResult = value;
            }
        }

        /// <summary>
        /// Kilometers makes each search multiply result distances by 1.61 before rounding; the enum
        /// name is also sent to the client.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(Unit.Miles), Description("Distance mesurement units in Miles or Kilometers.")]
        public Unit DistanceUnit
        {
            get
            {
                return _distanceunit;
            }
            set
            {
                _distanceunit = value;
            }
        }

        /// <summary>
        /// Results per page. The content search asks for PageSize records starting at (PageIndex -
        /// 1) * PageSize, so page 3 with 10 per page starts at record 20.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(10),
        Description("Page Size to populate search result."),
        WebBrowsable, Personalizable()]
        public int PageSize
        {
            get
            {
                return _pagesize;
            }
            set
            {
                _pagesize = value;
            }
        }

        /// <summary>
        /// Root taxonomy category of the filter tree. 0 skips the category lookup, so the tree
        /// markup is empty and ForceCategory has no effect.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0),
        Description("Category to perform search. This category must be created through the taxonomy wizard."),
        System.ComponentModel.Editor(typeof(TaxonomyIdUiTypeEditor), typeof(System.Drawing.Design.UITypeEditor)),
        WebBrowsable, Personalizable()]
        public long MapCategory
        {
            get
            {
                return _category;
            }
            set
            {
                _category = value;
            }
        }

        /// <summary>
        /// When true, each tree item gets im0, im1 and im2 icon paths from CreateIconPath;
        /// otherwise the icon slot of the item format receives an empty string.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("Custom icon for the category.")]
        public bool CustomIcon
        {
            get
            {
                return _customicon;
            }
            set
            {
                _customicon = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("Event time selector for map data.")]
        public bool DateSearch
        {
            get
            {
                return _datesearch;
            }
            set
            {
                _datesearch = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(""),
        Description("Enter the name of a markup file that manages the display of this server control."),
        System.Web.UI.WebControls.WebParts.Personalizable, System.Web.UI.WebControls.WebParts.WebBrowsable]
        public string MarkupLanguage
        {
            get
            {
                return _maptemplate;
            }
            set
            {
                _maptemplate = value;
            }
        }

        /// <summary>
        /// Folder passed to the content search together with Recursive; the user searches do not
        /// read it.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("0"), Browsable(true),
        Description("The ID of the folder from which to search map data.")]
        [System.ComponentModel.Editor(typeof(DefaultFolderIDUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public long FolderId
        {
            get
            {
                return _folderId;
            }
            set
            {
                _folderId = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(true), Description("Enable or disable recursive search from the specified FolderId.")]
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
        /// When false and ContentId is above 0, a single preloaded item is built for the startup
        /// script; when true, the preloaded item is always empty.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(true), Description("Enable or disable catalog search.")]
        public bool EnableSearchResult
        {
            get
            {
                return _enablecatalog;
            }
            set
            {
                _enablecatalog = value;
            }
        }

        /// <summary>
        /// Read as a content ID by GetMapDataForContent and as a user ID by GetMapDataForUser,
        /// depending on SearchData.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("0"), Browsable(true),
        Description("Gets or Sets the Default ContentID for this Control.")]
        [System.ComponentModel.Editor(typeof(ContentBlockUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public long ContentId
        {
            get
            {
                return _cid;
            }
            set
            {
                _cid = value;
            }
        }

        /// <summary>
        /// Each search turns this into the taxonomy operator for the category filter: And and Not
        /// map directly, and any other value becomes or.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(LogicalType.Or), Description("Logical type operators to search through the selected map categories.")]
        public LogicalType SelectedCategoryLogicalType
        {
            get
            {
                return _logicalType;
            }
            set
            {
                _logicalType = value;
            }
        }

        /// <summary>
        /// Picks the distance factor: Miles keeps MiKmConvertor at 1, and Kilometers sets it to
        /// 1.61.
        /// </summary>
        public enum Unit
        {
            /// <summary>
            /// Miles
            /// </summary>
            Miles = 0,

            /// <summary>
            /// Kilometers
            /// </summary>
            Kilometers
        }

        /// <summary>
        /// Provider for map.
        /// </summary>
        public enum Provider
        {
            /// <summary>
            /// Google
            /// </summary>
            Google = 0,

            /// <summary>
            /// VirtualEarth
            /// </summary>
            VirtualEarth
        }

        /// <summary>
        /// Map style
        /// </summary>
        public enum Style
        {
            /// <summary>
            /// Road.
            /// </summary>
            Road = 0,

            /// <summary>
            /// Satellite
            /// </summary>
            Satellite,

            /// <summary>
            /// Hybrid
            /// </summary>
            Hybrid,

            /// <summary>
            /// Terrain
            /// </summary>
            Terrain
        }

        /// <summary>
        /// Map data source for search results
        /// </summary>
        public enum MapData
        {
            /// <summary>
            /// Search content
            /// </summary>
            Content = 0,

            /// <summary>
            /// Search users
            /// </summary>
            User
        }

        /// <summary>
        /// Logical operator for categories
        /// </summary>
        public enum LogicalType
        {
            Or = 0,

            And = 1,

            Not = 2
        }

        /// <summary>
        /// These initial values are the runtime defaults; the DefaultValue attributes above only
        /// describe them to designers.
        /// </summary>
        private Provider _mapProvider = Provider.VirtualEarth;
        private string _latitude = "42.796143";
        private string _longitude = "-71.528895";
        private string _address = "";
        private int _startzoomLevel = 13;
        private int _minZoomLevel = 1;
        private bool _maptypecontrol = true;
        private bool _zoomcontrol = true;
        private bool _GeoControl = true;
        private bool _DisplayTextResult = true;
        private int _pagesize = 10;
        private Style _mapStyle = Style.Road;
        private bool _customicon = false;
        private bool _datesearch = false;
        private string _maptemplate = "";
        private bool _recursive = true;
        private bool _enablecatalog = true;
        private bool _forceCatOnLoad = false;
        private long _category = 0;
        private long _folderId = 0;
        private long _cid = 0;
        private LogicalType _logicalType = LogicalType.Or;
        private MapData _mapdata = MapData.Content;
        /// <summary>
        /// _api is created by whichever method first needs it (CreateDatePicker, the user searches
        /// or GetMapCategory) and then reused for the rest of the request.
        /// </summary>
        private ContentAPI _api = null;
        private Jallavik.Cms.API.Content.Content _api2 = null;
        private Jallavik.Cms.API.User.User _uapi;

        #region Local variables
        /// <summary>
        /// Item formats chosen by GetMapCategory from CustomIcon and reused by CreateSubCategory,
        /// so GetMapCategory must set them before the recursion starts.
        /// </summary>
        private string treeformat = "";
        private string treechildformat = "";
        /// <summary>
        /// Filled by reference in the category lookup in GetMapCategory. CreateIconPath, the
        /// MapCategoryPath script value and the hidden ____ekmapcategorypath input all read it
        /// afterwards.
        /// </summary>
        private string CategoryPath = "";
        private Unit _distanceunit = Unit.Miles;
        private string _sitePath = "";
        private string _appPath = "";
        private string _mapUserProfileUrl = string.Empty;
        /// <summary>
        /// Width and height captured by AddAttributesToRender and written into the client script,
        /// because the outer tag's own Width and Height are cleared.
        /// </summary>
        private string _actualWidth = string.Empty;
        private string _actualHeight = string.Empty;
        private string _stylesheet = string.Empty;

        // Parameter
        private string _templateParamName = "id";

        //Convertor
        private double MiKmConvertor = 1;

        // Client Side JSON template
        private string jsontemplate = @"""Title"":""{0}"",""QLink"":""{1}"",""Latitude"":""{2}"",""Longitude"":""{3}"",""Distance"":""{4}"",""Address"":""{5}"",""Summary"":""{6}"",""Description"":""{7}""";
        /// <summary>
        /// Set from the parsed callback string in RaiseCallbackEvent. If it is still null at run
        /// time, CreateHtmlText sets it from the request's Params and gives it to the markup
        /// reader.
        /// </summary>
        private System.Collections.Specialized.NameValueCollection PostBackData;

        // Callback
        private string _callbackresult = "";
        #endregion

        public override void Fill()
        {
        }

        /// <summary>
        /// Initializes the server control.
        /// </summary>
        /// <param name="e">An EventArgs that contains the event data.</param>
        protected override void OnInit(EventArgs e)
        {
            // Paths are resolved first because RenderContents and CreateMapScript build URLs from
            // _sitePath and _appPath. Scripts and stylesheets are registered only at run time
            // outside a callback, since a callback returns only the JSON text.
            this.InitPath();
            if (RunTime && !Page.IsCallback)
            {
                this.RegisterClientScript();
            }
        }

        /// <summary>
        /// Render control into HTML
        /// </summary>
        /// <param name="writer">HTML Writer</param>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (RunTime && !Page.IsCallback)
            {
                // The provider library URL comes from appSettings under the provider name plus
                // Map. The inline script comes next, and Map.js is written last, after EVar and
                // __LoadMap are defined.
                writer.Write(@"<script type=""text/javascript"" src=""" + ConfigurationManager.AppSettings[this.MapProvider.ToString() + "Map"] + @"""></script>");
                writer.Write(@"<script type=""text/javascript"">" + CreateMapScript() + "</script>");

                // The calendar helper script is needed only when DateSearch makes CreateDatePicker
                // emit date selectors.
                if (DateSearch == true)
                {
                    writer.Write(@"<script type=""text/javascript"" src=""" + ((Jallavik.Cms.CommonApiBase)Connection.api).RequestInformationRef.ApplicationPath + "java/internCalendarDisplayFuncs.js" + @"""></script>");
                }

                writer.Write(@"<script type=""text/javascript"" src=""" + ((Jallavik.Cms.CommonApiBase)Connection.api).RequestInformationRef.ApplicationPath + "java/Map.js" + @"""></script>");
            }
            else
            {
                // At design time OnInit's registration is skipped, and the paths are computed
                // again here so the placeholder image below has an application path.
                InitPath();
            }

            // Designers see only a static icon; no template, script data or category field is
            // produced.
            if (this.DesignMode)
            {
                writer.Write(@"<img src=""" + _appPath + "images/application/maps/mapicon.jpg" + @"""/>");
                return;
            }
            else
            {
                writer.Write(this.CreateHtmlText());
                // The hidden field carries CategoryPath, which the GetMapCategory call inside
                // CreateMapScript above filled.
                writer.Write(@"<input type=""hidden"" id=""____ekmapcategorypath"" name=""____ekmapcategorypath"" value=""" + CategoryPath + @"""/>");
            }

        }

        /// <summary>
        /// Adds Width and Height Attributes to the Rendered Html Map tag.
        /// </summary>
        /// <param name="writer">HtmlTextWriter object used to send content to the client.</param>
        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            // Map does not work without a default width and height.
            // our documentation says 400px for the default width and height, but
            // The code didn't set the defaults.
            if ((this.Width.IsEmpty) && (this.Height.IsEmpty))
            {
                this._actualHeight = "400";
                this._actualWidth = "400";
            }
            else
            {
                // Unit.ToString keeps the unit, so a Width of 300px becomes the text 300px, while
                // the default branch stores a plain 400. If only one dimension is set, the other
                // becomes an empty string.
                this._actualHeight = this.Height.ToString();
                this._actualWidth = this.Width.ToString();
            }
            // Both are cleared before the base call so the outer tag gets no width and height
            // style; the size reaches the map through the script values instead.
            this.Width = System.Web.UI.WebControls.Unit.Empty;
            this.Height = System.Web.UI.WebControls.Unit.Empty;
            base.AddAttributesToRender(writer);
        }

        private void RegisterClientScript()
        {
            // A hidden control registers nothing. The reset stylesheet is registered before the
            // map stylesheet and prettyPhoto after it, and jQuery is registered before the
            // prettyPhoto and tree scripts.
            if (!Hide)
            {
                // Register StyleSheet
                this.RegisterStylesheet(Css.ManagedStyleSheet.reset);
                // ToLower makes the comparison with the managed stylesheet's description ignore
                // the case of the property value.
                if (string.IsNullOrEmpty(this.Stylesheet) || this.Stylesheet.ToLower() == this.GetEnumDesc(Css.ManagedStyleSheet.map))
                {
                    this.RegisterStylesheet(Css.ManagedStyleSheet.map);
                }
                else
                {
                    this.RegisterStylesheet(this.Stylesheet, Css.ManagedStyleSheet.map.ToString());
                }
                this.RegisterStylesheet(Css.ManagedStyleSheet.prettyPhoto);

                JS.RegisterJS(this, JS.ManagedScript.jquery);
                JS.RegisterJS(this, JS.ManagedScript.prettyPhoto);
                JS.RegisterJS(this, JS.ManagedScript.jallavik_jstree_min);
            }
        }

        private string CreateHtmlText()
        {
            string filename;
            try
            {
                // An empty MarkupLanguage falls back to the bundled template under the application
                // path.
                filename = MarkupLanguage;
                if (filename == "")
                    filename = _appPath + "/template/map/map.ekml";

                // Outside a callback PostBackData is still null, so the request's combined Params
                // collection is handed to the markup reader instead.
                if (PostBackData == null && RunTime)
                    PostBackData = System.Web.HttpContext.Current.Request.Params;

                MarkupData markup = Markup.ReadMarkup(filename, "Map", this.Page, PostBackData);
                // Only the first view of the markup is used. Any failure reading or indexing it,
                // including an empty View, yields an empty string, so the rest of the control
                // still renders.
                return markup.View[0].OuterHtml;
            }
            catch { }

            return "";
        }

        private string CreateMapScript()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            // Builds a JavaScript constructor whose this.* assignments carry the settings to the
            // client. String values sit in single quotes, and booleans are lowercased so that True
            // becomes true.
            sb.Append(@"var EVar=function(){" + System.Environment.NewLine);
            sb.Append(@" this.AppPath='" + _appPath + "';" + System.Environment.NewLine);
            sb.Append(@" this.Address='" + JS.EscapeAndEncode(this.Address) + "';" + System.Environment.NewLine);
            // ContentInfo holds the preloaded JSON item, or an empty string when
            // EnableSearchResult is true or no usable item was found.
            sb.Append(@" this.ContentInfo='" + GetMapDataByParam() + "';" + System.Environment.NewLine);
            sb.Append(@" this.Category='" + this.MapCategory + "';" + System.Environment.NewLine);
            sb.Append(@" this.CookieUniqueId='" + this.ID + "';" + System.Environment.NewLine);
            sb.Append(@" this.CurrentZoomLevel=" + this.StartZoomLevel + ";" + System.Environment.NewLine);
            sb.Append(@" this.DistanceUnit='" + this.DistanceUnit.ToString() + "';" + System.Environment.NewLine);
            sb.Append(@" this.DateSearch=" + this.DateSearch.ToString().ToLower() + ";" + System.Environment.NewLine);
            sb.Append(@" this.EndDatePicker='" + this.CreateDatePicker("__EndDate", "__EndDateSpan") + "';" + System.Environment.NewLine);
            sb.Append(@" this.EnableCatalog=" + this.EnableSearchResult.ToString().ToLower() + ";" + System.Environment.NewLine);
            sb.Append(@" this.GeoControl=" + this.GeoControl.ToString().ToLower() + ";" + System.Environment.NewLine);
            // Uses the size captured in AddAttributesToRender, which WebControl.Render calls
            // through RenderBeginTag before RenderContents.
            sb.Append(@" this.Height='" + this._actualHeight + "';" + System.Environment.NewLine);
            // FormatCoordinate keeps this an unquoted number: 42.796143 stays 42.796143, and text
            // that does not parse becomes 0.
            sb.Append(@" this.Latitude=" + FormatCoordinate(this.Latitude) + ";" + System.Environment.NewLine);
            sb.Append(@" this.Longitude=" + FormatCoordinate(this.Longitude) + ";" + System.Environment.NewLine);
            sb.Append(@" this.MapStyle='" + GetMapStyle() + "';" + System.Environment.NewLine);
            sb.Append(@" this.MinZoomLevel=" + this.MinZoomLevel + ";" + System.Environment.NewLine);
            // GetMapCategory also fills CategoryPath, which the next line reads, so these two
            // lines must stay in this order.
            sb.Append(@" this.MapXml='" + MakeTreeViewMarkUp(GetMapCategory(MapCategory), "EMap.OnNodeSelect();") + "';" + System.Environment.NewLine);
            sb.Append(@" this.MapCategoryPath='" + EkFunctions.NormalizeData(CategoryPath) + "';" + System.Environment.NewLine);
            sb.Append(@" this.PageSize=" + this.PageSize + ";" + System.Environment.NewLine);
            sb.Append(@" this.Provider='" + this.MapProvider.ToString().ToLower() + "';" + System.Environment.NewLine);
            sb.Append(@" this.StartDatePicker='" + this.CreateDatePicker("__StartDate", "__StartDateSpan") + "';" + System.Environment.NewLine);
            sb.Append(@" this.SearchData='" + this.SearchData.ToString().ToLower() + "';" + System.Environment.NewLine);
            sb.Append(@" this.TypeControl=" + this.TypeControl.ToString().ToLower() + ";" + System.Environment.NewLine);
            sb.Append(@" this.TextResultOn=" + this.DisplayTextResult.ToString().ToLower() + ";" + System.Environment.NewLine);
            sb.Append(@" this.Width='" + this._actualWidth + "';" + System.Environment.NewLine);
            sb.Append(@" this.ZoomControl=" + this.ZoomControl.ToString().ToLower() + ";" + System.Environment.NewLine);
            // Button captions come from the resource messages and are escaped for their
            // single-quoted strings.
            sb.Append(@" this.searchBtnText='" + JS.EscapeAndEncode(((Jallavik.Cms.CommonApi)Connection.api).EkMsgRef.GetMessage("generic search")) + "';" + System.Environment.NewLine);
            sb.Append(@" this.displayBtnText='" + JS.EscapeAndEncode(((Jallavik.Cms.CommonApi)Connection.api).EkMsgRef.GetMessage("lbl display on map")) + "';" + System.Environment.NewLine);
            sb.Append(@"}" + System.Environment.NewLine);

            // __LoadMap puts the context before the arguments, giving the context&args string that
            // RaiseCallbackEvent parses as a query string. EMap.DisplaySearchResult receives the
            // JSON, EMap.DisplayError receives failures, and useAsync is false.
            sb.Append(@"function __LoadMap(args,context){args=context+""&""+args;" + Page.ClientScript.GetCallbackEventReference(
                this, "args", "EMap.DisplaySearchResult", "context",
                "EMap.DisplayError", false) + "}" + System.Environment.NewLine);

            return sb.ToString();
        }

        private static string FormatCoordinate(string value)
        {
            // NumberStyles.Float with the invariant culture accepts a sign, a dot as decimal
            // separator and an exponent, but no thousands separator, so 1,5 fails and yields 0;
            // the R format round-trips the parsed value.
            double number;
            if (double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out number))
            {
                return number.ToString("R", CultureInfo.InvariantCulture);
            }
            return "0";
        }

        private string CreateDatePicker(string DateElement, string DateSpan)
        {
            string res = "";
            // Markup is produced only with DateSearch; otherwise the script gets an empty string.
            if (DateSearch == true)
            {
                if (_api == null) { _api = new ContentAPI(); }
                Jallavik.Cms.EkDTSelector dt = _api.EkDTSelectorRef;
                dt.formElement = DateElement;
                dt.spanId = DateSpan;
                res = dt.displayCultureDate(true, "", "");
                // Line breaks are removed because the result is placed inside a single-quoted
                // JavaScript string in CreateMapScript.
                res = EkFunctions.NormalizeData(res);
                res = res.Replace("\r\n", "");
                res = res.Replace("\n", "");
            }
            return res;
        }

        private string GetMapStyle()
        {
            // Virtual Earth names its satellite view Aerial. Every other combination sends the
            // enum name, so Google with Satellite sends Satellite.
            if (this.MapProvider == Provider.VirtualEarth && MapStyle == Style.Satellite)
                return "Aerial";

            return MapStyle.ToString();
        }

        private string GetMapData(MapSearchRequest msr)
        {
            // Content goes to the content search. For users the runtime type name decides: a
            // MapFindUserSearchRequest, built for the find view in RaiseCallbackEvent, gets the
            // name and location search, and any other request gets the plain user search.
            if (((int)SearchData) == (int)MapData.Content)
            {
                return SearchContentData(msr);
            }
            else
            {
                if (msr.GetType().ToString().Contains("MapFindUserSearchRequest"))
                {
                    return SearchFindUser((MapFindUserSearchRequest)msr);
                }
                else
                {
                    return SearchUserData(msr);
                }
            }
        }

        private string SearchContentData(MapSearchRequest msr)
        {
            string res = "";
            //SearchManager is used to search the Map content not SearchingManager
            //because SearchingManager uses a different SearchRequest class 
            Jallavik.Cms.SearchManager sm = new Jallavik.Cms.SearchManager();
            Cms.WebSearch.SearchData.MapRequestData mrtd = new Jallavik.Cms.WebSearch.SearchData.MapRequestData();

            mrtd.SearchText = msr.SearchAddress;
            mrtd.CurrentPage = msr.PageIndex;

            // The latitude and longitude ranges run from the top-left corner's value to the
            // bottom-right corner's, limiting results to the visible map box; both filters are
            // joined with and.
            Cms.WebSearch.SearchData.MetaData lat = new Jallavik.Cms.WebSearch.SearchData.MetaData();
            lat.MetaDataValue = msr.TopLeftLatLon.Latitude;
            lat.MetaDataValue2 = msr.BottomRightLatLon.Latitude;
            lat.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
            lat.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.range;
            lat.MetaName = "maplatitude";

            Cms.WebSearch.SearchData.MetaData lon = new Jallavik.Cms.WebSearch.SearchData.MetaData();
            lon.MetaDataValue = msr.TopLeftLatLon.Longitude;
            lon.MetaDataValue2 = msr.BottomRightLatLon.Longitude;
            lon.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
            lon.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.range;
            lon.MetaName = "maplongitude";

            // TimeOption 1 with a usable start date filters on a range from that date to itself.
            // DateTime.MinValue and MaxValue count as unset.
            if (msr.Time.TimeOption == 1 && msr.Time.StartDate > DateTime.MinValue && msr.Time.StartDate < DateTime.MaxValue)
            {
                Cms.WebSearch.SearchData.MetaData time = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                time.MetaDataValue = msr.Time.StartDate;
                time.MetaDataValue2 = msr.Time.StartDate;
                time.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                time.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.range;
                time.MetaName = "mapdate";
                mrtd.MetaDataNameList = new Jallavik.Cms.WebSearch.SearchData.MetaData[] { lat, lon, time };
            }
            else if (msr.Time.TimeOption == -1)
            {
                Cms.WebSearch.SearchData.MetaData time = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                // For TimeOption -1 the comparison depends on which dates are set. Both dates give
                // a range from the start to the day after the end, so an end on day E covers all
                // of day E. A start alone uses greaterThan. An end alone uses lessThan with the
                // day after as its second value. With neither, only the map box is searched.
                if (msr.Time.StartDate > DateTime.MinValue && msr.Time.StartDate < DateTime.MaxValue &&
                    msr.Time.EndDate > DateTime.MinValue && msr.Time.EndDate < DateTime.MaxValue)
                {
                    time.MetaDataValue = msr.Time.StartDate;
                    time.MetaDataValue2 = msr.Time.EndDate.AddDays(1);
                    time.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                    time.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.range;
                    time.MetaName = "mapdate";
                    mrtd.MetaDataNameList = new Jallavik.Cms.WebSearch.SearchData.MetaData[] { lat, lon, time };
                }
                else if (msr.Time.StartDate > DateTime.MinValue && msr.Time.StartDate < DateTime.MaxValue)
                {
                    time.MetaDataValue = msr.Time.StartDate;
                    time.MetaDataValue2 = msr.Time.StartDate;
                    time.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                    time.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.greaterThan;
                    time.MetaName = "mapdate";
                    mrtd.MetaDataNameList = new Jallavik.Cms.WebSearch.SearchData.MetaData[] { lat, lon, time };
                }
                else if (msr.Time.EndDate > DateTime.MinValue && msr.Time.EndDate < DateTime.MaxValue)
                {
                    time.MetaDataValue = msr.Time.EndDate;
                    time.MetaDataValue2 = msr.Time.EndDate.AddDays(1);
                    time.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                    time.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.lessThan;
                    time.MetaName = "mapdate";
                    mrtd.MetaDataNameList = new Jallavik.Cms.WebSearch.SearchData.MetaData[] { lat, lon, time };
                }
                else
                {
                    mrtd.MetaDataNameList = new Jallavik.Cms.WebSearch.SearchData.MetaData[] { lat, lon };
                }
            }
            else
            {
                // Any other TimeOption searches by the map box alone.
                mrtd.MetaDataNameList = new Jallavik.Cms.WebSearch.SearchData.MetaData[] { lat, lon };
            }

            // The centre comes from the client's searchlocation and is passed with the folder,
            // recursion and language settings.
            mrtd.CurrentLatitude = msr.CenterLatLon.Latitude;
            mrtd.CurrentLongitude = msr.CenterLatLon.Longitude;
            int totalrecord = 0;
            mrtd.Category = msr.Category;
            mrtd.FolderID = FolderId;
            mrtd.Recursive = Recursive;
            mrtd.LanguageID = LanguageID;

            // Same operator mapping as in the two user searches.
            switch (SelectedCategoryLogicalType)
            {
                case LogicalType.And:
                    mrtd.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.and;
                    break;
                case LogicalType.Not:
                    mrtd.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.not;
                    break;
                default:
                    mrtd.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.or;
                    break;
            }
            // A page index of 0 is treated as the first page, so the skip count below becomes (1 -
            // 1) * PageSize = 0.
            if (msr.PageIndex == 0)
            {
                msr.PageIndex = 1;
            }

            // Asks for one page: PageIndex 2 with PageSize 10 skips 10 records and takes 10.
            // totalrecord is filled by reference and later sent as Count.
            Jallavik.Cms.WebSearch.SearchData.MapResponseData[] mrd = sm.Search(mrtd, System.Web.HttpContext.Current, (msr.PageIndex - 1) * PageSize, PageSize, ref totalrecord);
            // With no results, res stays empty instead of becoming an items array with no entries.
            if (mrd != null && mrd.Length > 0)
            {

                // Example: a distance of 3.456 becomes 3.456 * 1.61 = 5.56416, which the rounding
                // below turns into 5.56.
                if (DistanceUnit == Unit.Kilometers)
                {
                    MiKmConvertor = 1.61;
                }
                System.Text.StringBuilder content = new System.Text.StringBuilder();
                // Matches tags that are still HTML-encoded after RemoveHTML, such as &lt;b&gt;,
                // and removes them from the summary and description.
                Regex content1 = new Regex("&lt;[^>]*&gt;", RegexOptions.IgnoreCase);
                for (int i = 0; i < mrd.Length; i++)
                {
                    // jsontemplate has eight placeholders and no braces, so each item is wrapped
                    // here. Summaries have HTML removed, leftover encoded tags stripped by the
                    // regex and trailing line breaks trimmed.
                    content.Append(@"{" + string.Format(jsontemplate, EkFunctions.NormalizeData(mrd[i].Title), EkFunctions.NormalizeData(mrd[i].Quicklink),
                                            mrd[i].Latitude, mrd[i].Longitude, Math.Round(mrd[i].Distance * MiKmConvertor, 2, MidpointRounding.AwayFromZero),
                                            EkFunctions.NormalizeData(mrd[i].Address), EkFunctions.NormalizeData(content1.Replace(EkFunctions.RemoveHTML(mrd[i].Summary), "")).TrimEnd(new char[] { '\r', '\n' }),
                                            EkFunctions.NormalizeData(content1.Replace(EkFunctions.RemoveHTML(mrd[i].Description), ""))) + "}");
                    // A comma goes between items only, never after the last one.
                    if (i < mrd.Length - 1)
                    {
                        content.Append(",");
                    }
                }

                // Count is sent as a quoted string. The remaining line breaks become <br/>, so the
                // JSON holds no raw newlines.
                res = @"{""items"":[" + content.ToString() + @"],""Count"":""" + totalrecord + @"""}";
                res = res.Replace("\r\n", "<br/>");
                res = res.Replace("\n", "<br/>");
            }
            return res;
        }

        private string SearchUserData(MapSearchRequest msr)
        {
            string res = "";

            // _api is needed below for the default avatar image path.
            if (_api == null) { _api = new ContentAPI(); }

            Jallavik.Cms.UserSearchAPI sm = new Jallavik.Cms.UserSearchAPI();
            Cms.WebSearch.SearchData.MapRequestData mrtd = new Jallavik.Cms.WebSearch.SearchData.MapRequestData();

            mrtd.SearchText = msr.SearchAddress;
            mrtd.CurrentPage = msr.PageIndex;

            Cms.WebSearch.SearchData.MetaData lat = new Jallavik.Cms.WebSearch.SearchData.MetaData();
            lat.MetaDataValue = msr.TopLeftLatLon.Latitude;
            lat.MetaDataValue2 = msr.BottomRightLatLon.Latitude;
            lat.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
            lat.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.range;
            lat.MetaName = "maplatitude";

            Cms.WebSearch.SearchData.MetaData lon = new Jallavik.Cms.WebSearch.SearchData.MetaData();
            lon.MetaDataValue = msr.TopLeftLatLon.Longitude;
            lon.MetaDataValue2 = msr.BottomRightLatLon.Longitude;
            lon.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
            lon.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.range;
            lon.MetaName = "maplongitude";

            Cms.WebSearch.SearchData.MetaData membersonly = null;
            // With MembersOnly, a third filter requires contenttype equal to 1.
            if (MembersOnly)
            {
                membersonly = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                membersonly.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                membersonly.MetaDataValue = 1;
                membersonly.MetaName = "contenttype";
                membersonly.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
            }

            if (membersonly != null)
            {
                mrtd.MetaDataNameList = new Jallavik.Cms.WebSearch.SearchData.MetaData[] { lat, lon, membersonly };
            }
            else
            {
                mrtd.MetaDataNameList = new Jallavik.Cms.WebSearch.SearchData.MetaData[] { lat, lon};
            }

            mrtd.CurrentLatitude = msr.CenterLatLon.Latitude;
            mrtd.CurrentLongitude = msr.CenterLatLon.Longitude;
            int totalrecord = 0;
            mrtd.Category = msr.Category;

            switch (SelectedCategoryLogicalType)
            {
                case LogicalType.And:
                    mrtd.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.and;
                    break;
                case LogicalType.Not:
                    mrtd.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.not;
                    break;
                default:
                    mrtd.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.or;
                    break;
            }

            if (msr.PageIndex == 0)
            {
                msr.PageIndex = 1;
            }
            // No skip or take arguments are passed here; the page number travels only in
            // mrtd.CurrentPage.
            Jallavik.Cms.UserSearchData[] mrd = sm.Search(mrtd, System.Web.HttpContext.Current, ref totalrecord);
            if (mrd != null && mrd.Length > 0)
            {

                if (DistanceUnit == Unit.Kilometers)
                {
                    MiKmConvertor = 1.61;
                }
                System.Text.StringBuilder content = new System.Text.StringBuilder();
                for (int i = 0; i < mrd.Length; i++)
                {
                    string tmp = string.Empty;
                    // Without TemplateUserProfile the QLink stays empty. With site path /,
                    // template profile.aspx, parameter id and user 42, the link is
                    // /profile.aspx?id=42.
                    if (TemplateUserProfile.Length > 0)
                        tmp = _sitePath + EkFunctions.NormalizeData(TemplateUserProfile) + "?" + TemplateParamName + "=" + mrd[i].UserID;
                    // For users, the Summary slot carries the first and last name and the
                    // Description slot the avatar URL. It falls back to who.jpg under the
                    // application image path when the user has no avatar.
                    content.Append(@"{" + string.Format(jsontemplate, EkFunctions.NormalizeData(mrd[i].DisplayName), tmp,
                                            mrd[i].Latitude, mrd[i].Longitude, Math.Round(mrd[i].Distance * MiKmConvertor, 2, MidpointRounding.AwayFromZero),
                                            EkFunctions.NormalizeData(mrd[i].Address), EkFunctions.NormalizeData(mrd[i].FirstName) + " " + EkFunctions.NormalizeData(mrd[i].LastName), EkFunctions.NormalizeData((string.IsNullOrEmpty(mrd[i].Avatar) ? _api.AppImgPath + "who.jpg" : mrd[i].Avatar))) + "}");
                    if (i < mrd.Length - 1)
                    {
                        content.Append(",");
                    }
                }

                res = @"{""items"":[" + content.ToString() + @"],""Count"":""" + totalrecord + @"""}";
                res = res.Replace("\r\n", "<br/>");
                res = res.Replace("\n", "<br/>");
            }
            return res;
        }

        private string SearchFindUser(MapFindUserSearchRequest fur)
        {
            string res = "";

            if (_api == null) { _api = new ContentAPI(); }

            Jallavik.Cms.UserSearchAPI sm = new Jallavik.Cms.UserSearchAPI();
            Cms.WebSearch.SearchData.MapRequestData mrtd = new Jallavik.Cms.WebSearch.SearchData.MapRequestData();

            // The free-text search is left empty; the name and location are matched through
            // metadata filters instead.
            mrtd.SearchText = string.Empty;
            mrtd.CurrentPage = fur.PageIndex;

            Cms.WebSearch.SearchData.MetaData mq;

            System.Collections.ArrayList mqmd = new System.Collections.ArrayList();
            //Search Friend Nickname
            if (fur.FindName.Length > 0)
            {
                // The name is tested for equality against subject, author, last author and title,
                // joined with or at precedence 1. Each @ is first replaced by _, so a@b becomes
                // a_b.
                mq = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                mq.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                mq.MetaDataValue = fur.FindName.Replace("@", "_");
                mq.MetaName = "docsubject";
                mq.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                mq.Precedence = 1;
                mqmd.Add(mq);

                mq = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                mq.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                mq.MetaDataValue = fur.FindName.Replace("@", "_");
                mq.MetaName = "docauthor";
                mq.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                mq.Precedence = 1;
                mqmd.Add(mq);

                mq = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                mq.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                mq.MetaDataValue = fur.FindName.Replace("@", "_");
                mq.MetaName = "doclastauthor";
                mq.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                mq.Precedence = 1;
                mqmd.Add(mq);

                mq = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                mq.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                mq.MetaDataValue = fur.FindName.Replace("@", "_");
                mq.MetaName = "doctitle";
                mq.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                mq.Precedence = 1;
                mqmd.Add(mq);
            }

            //Search Friend Location
            if (fur.FindLocation.Length > 0)
            {
                // A location adds an equality test on mapaddress, joined with and, at the same
                // precedence 1.
                mq = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                mq.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                mq.MetaDataValue = fur.FindLocation.Replace("@", "_");
                mq.MetaName = "mapaddress";
                mq.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                mq.Precedence = 1;
                mqmd.Add(mq);
            }

            //Search within location
            mq = new Jallavik.Cms.WebSearch.SearchData.MetaData();
            // The map box filters use precedence 0, unlike the name and location tests.
            mq.MetaDataValue = fur.TopLeftLatLon.Latitude;
            mq.MetaDataValue2 = fur.BottomRightLatLon.Latitude;
            mq.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
            mq.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.range;
            mq.MetaName = "maplatitude";
            mq.Precedence = 0;
            mqmd.Add(mq);

            mq = new Jallavik.Cms.WebSearch.SearchData.MetaData();
            mq.MetaDataValue = fur.TopLeftLatLon.Longitude;
            mq.MetaDataValue2 = fur.BottomRightLatLon.Longitude;
            mq.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
            mq.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.range;
            mq.MetaName = "maplongitude";
            mq.Precedence = 0;
            mqmd.Add(mq);

            //Limit results to members
            if (MembersOnly)
            {
                // Same contenttype filter as in SearchUserData, but at precedence 0.
                mq = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                mq.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                mq.MetaDataValue = 1;
                mq.MetaName = "contenttype";
                mq.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                mq.Precedence = 0;
                mqmd.Add(mq);
            }

            // ToArray with the element type gives a typed MetaData array. With no name and no
            // location it holds only the two box filters, or three with MembersOnly.
            mrtd.MetaDataNameList = (Cms.WebSearch.SearchData.MetaData[])mqmd.ToArray(typeof(Cms.WebSearch.SearchData.MetaData));

            mrtd.CurrentLatitude = fur.CenterLatLon.Latitude;
            mrtd.CurrentLongitude = fur.CenterLatLon.Longitude;
            int totalrecord = 0;
            mrtd.Category = fur.Category;

            switch (SelectedCategoryLogicalType)
            {
                case LogicalType.And:
                    mrtd.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.and;
                    break;
                case LogicalType.Not:
                    mrtd.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.not;
                    break;
                default:
                    mrtd.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.or;
                    break;
            }

            if (fur.PageIndex == 0)
            {
                fur.PageIndex = 1;
            }
            // As in SearchUserData, no skip or take is passed; the page number is carried in
            // mrtd.CurrentPage.
            Jallavik.Cms.UserSearchData[] msd = sm.Search(mrtd, System.Web.HttpContext.Current, ref totalrecord);

            if (msd != null && msd.Length > 0)
            {

                if (DistanceUnit == Unit.Kilometers)
                {
                    MiKmConvertor = 1.61;
                }
                System.Text.StringBuilder content = new System.Text.StringBuilder();
                for (int i = 0; i < msd.Length; i++)
                {
                    string tmp = string.Empty;
                    if (TemplateUserProfile.Length > 0)
                        tmp = _sitePath + EkFunctions.NormalizeData(TemplateUserProfile) + "?" + TemplateParamName + "=" + msd[i].UserID;
                    // Items are formatted the same way as in SearchUserData.
                    content.Append(@"{" + string.Format(jsontemplate, EkFunctions.NormalizeData(msd[i].DisplayName), tmp,
                                            msd[i].Latitude, msd[i].Longitude, Math.Round(msd[i].Distance * MiKmConvertor, 2, MidpointRounding.AwayFromZero),
                                            EkFunctions.NormalizeData(msd[i].Address), EkFunctions.NormalizeData(msd[i].FirstName) + " " + EkFunctions.NormalizeData(msd[i].LastName), EkFunctions.NormalizeData((string.IsNullOrEmpty(msd[i].Avatar) ? _api.AppImgPath + "who.jpg" : msd[i].Avatar))) + "}");
                    if (i < msd.Length - 1)
                    {
                        content.Append(",");
                    }
                }

                res = @"{""items"":[" + content.ToString() + @"],""Count"":""" + totalrecord + @"""}";
                res = res.Replace("\r\n", "<br/>");
                res = res.Replace("\n", "<br/>");
            }
            return res;
        }

        private string GetMapDataForContent()
        {
            string res = "";
            string address = "";
            double latitude = 0;
            double longtitude = 0;

            // One startup item is built only when search results are disabled and a content ID is
            // set; otherwise the script receives an empty string.
            if (!EnableSearchResult && ContentId > 0)
            {
                _api2 = new Jallavik.Cms.API.Content.Content();
                // Reads the published version of the content.
                ContentData cd = _api2.GetContent(ContentId, ContentAPI.ContentResultType.Published);

                if (cd != null && cd.MetaData != null)
                {
                    for (int i = 0; i < cd.MetaData.Length; i++)
                    {
                        // Metadata names match regardless of case. A coordinate that fails to
                        // parse leaves 0, and a later entry with the same name overwrites an
                        // earlier one.
                        switch (cd.MetaData[i].Name.ToLower())
                        {
                            case "mapaddress":
                                address = cd.MetaData[i].Text;
                                break;
                            case "maplatitude":
                                double.TryParse(cd.MetaData[i].Text, out latitude);
                                break;
                            case "maplongitude":
                                double.TryParse(cd.MetaData[i].Text, out longtitude);
                                break;
                        }
                    }

                    // The item is emitted only with an address and both coordinates non-zero, so a
                    // point at exactly 0 latitude or 0 longitude is skipped.
                    if (!string.IsNullOrEmpty(address) && (latitude != 0) && (longtitude != 0))
                    {
                        if (DistanceUnit == Unit.Kilometers)
                        {
                            MiKmConvertor = 1.61;
                        }
                        // The single item puts an Id field before the template fields, uses
                        // distance 0, and puts the teaser in Summary with an empty Description.
                        // Unlike search results, it has no Count.
                        res = @"{""items"":[{""Id"":""" + ContentId.ToString() + @""","
                                                + string.Format(jsontemplate, EkFunctions.NormalizeData(cd.Title), EkFunctions.NormalizeData(cd.Quicklink),
                                                    latitude, longtitude, 0,
                                                    EkFunctions.NormalizeData(address), EkFunctions.NormalizeData(cd.Teaser), "") + "}]}";
                        res = res.Replace("\r\n", "<br/>");
                        res = res.Replace("\n", "<br/>");
                    }
                }
            }

            return res;
        }

        private string GetMapDataForUser()
        {
            string res = "";
            
            if (!EnableSearchResult && ContentId > 0)
            {
                _uapi = new Jallavik.Cms.API.User.User();
                UserData ud = null;
                try
                {
                    // A failed lookup is treated like a missing user, which leaves the result
                    // empty.
                    ud = _uapi.GetUser(ContentId, false, false);
                }
                catch
                {
                    ud = null;
                }

                // Same rule as for content: an address and two non-zero coordinates are required.
                if (ud != null && !string.IsNullOrEmpty(ud.Address) && (ud.Latitude != 0) && (ud.Longitude != 0))
                {
                    if (DistanceUnit == Unit.Kilometers)
                    {
                        MiKmConvertor = 1.61;
                    }
                    string tmp = string.Empty;
                    // The profile link is built as in the user searches, with ContentId as the
                    // user ID.
                    if (TemplateUserProfile.Length > 0)
                        tmp = _sitePath + EkFunctions.NormalizeData(TemplateUserProfile) + "?" + TemplateParamName + "=" + ContentId;
                    res = @"{""items"":[{""Id"":""" + ContentId.ToString() + @""","
                                            + string.Format(jsontemplate, EkFunctions.NormalizeData(ud.DisplayUserName), tmp,
                                                ud.Latitude, ud.Longitude, 0,
                                                EkFunctions.NormalizeData(ud.Address), EkFunctions.NormalizeData(ud.FirstName) + " " + EkFunctions.NormalizeData(ud.LastName), EkFunctions.NormalizeData((string.IsNullOrEmpty(ud.Avatar) ? _uapi.AppImgPath + "who.jpg" : ud.Avatar))) + "}]}";
                    res = res.Replace("\r\n", "<br/>");
                    res = res.Replace("\n", "<br/>");
                }
            }

            return res;
        }

        private string GetMapDataByParam()
        {
            // SearchData decides whether ContentId names a content item or a user for the startup
            // item.
            if (((int)SearchData) == (int)MapData.Content)
            {
                return GetMapDataForContent();
            }
            else
                return GetMapDataForUser();

        }

        /// <summary>                
        /// Makes TreeView 
        /// </summary>
        /// <param name="xml">XML of the category tree</param> 
        protected string MakeTreeViewMarkUp(string xml, string searchHandler)
        {
            string htmlString = "";
            try
            {
                // Create a new XmlNode object
                System.Xml.XmlDocument doc = new System.Xml.XmlDocument();

                // An empty or malformed XML string, such as the empty result when MapCategory is
                // 0, throws here and is caught below, so the tree markup becomes empty.
                doc.LoadXml(xml);

                if (doc != null)
                {
                    System.Xml.XmlElement root_element;
                    root_element = doc.DocumentElement;
                    // Call the TraverseAllNodes procedure 
                    // passing the root element of the XML document
                    if (root_element != null)
                    {
                        // The root tree element has no text attribute, so it adds no item itself;
                        // only its descendants become list items inside this list.
                        htmlString = @"<ul id=""taxonomyFilter"">";
                        TraverseAllNodes(root_element, searchHandler, ref htmlString);
                        htmlString += "</ul>";
                    }
                }
            }
            catch { htmlString = ""; }

            return htmlString;
        }

        /// <summary>                
        /// Traverse a tree     
        /// </summary>
        /// <param name="node">XML Node</param> 
        private void TraverseAllNodes(System.Xml.XmlNode node, string searchHandler, ref string markup)
        {
            if (node != null)
            {
                bool ischild = false;
                // only nodes with text, path and id attributes produce a list item
                if (node.Attributes["text"] != null && node.Attributes["text"].Value.ToString().Length > 0 &&
                    node.Attributes["path"] != null && node.Attributes["path"].Value.ToString().Length > 0 &&
                    node.Attributes["id"] != null && node.Attributes["id"].Value.ToString().Length > 0)
                {
                    // A node with children opens a nested list, and the closing step below ends it
                    // after the recursion.
                    if (node.HasChildNodes)
                    {
                        markup = markup + "<li>";
                        // Backslashes in the path are doubled and apostrophes escaped because the
                        // finished markup is placed in the single-quoted MapXml string. The
                        // category ID goes into a data attribute, and IsChecked supplies the
                        // checked attribute.
                        markup = markup + "<input class=\"searchTaxonomyPath\" type=\"checkbox\" onclick=\"" + searchHandler + "\" value=\"" + node.Attributes["path"].Value.ToString().Replace("\\", "\\\\").Replace("'", "\\'") + "\" data-jallavik-MapCategoryId=\"" + node.Attributes["id"].Value.ToString() + "\" " + IsChecked(node.Attributes["checked"]) + "/>";
                        markup = markup + "<span class=\"folder\">" + node.Attributes["text"].Value.ToString().Replace("'", "\\'") + "</span>";
                        markup = markup + "<ul>";
                        ischild = true;
                    }
                    else
                    {
                        markup = markup + "<li>";
                        markup = markup + "<input class=\"searchTaxonomyPath\" type=\"checkbox\" onclick=\"" + searchHandler + "\" value=\"" + node.Attributes["path"].Value.ToString().Replace("\\", "\\\\").Replace("'", "\\'") + "\" data-jallavik-MapCategoryId=\"" + node.Attributes["id"].Value.ToString() + "\" " + IsChecked(node.Attributes["checked"]) + "/>";
                        markup = markup + "<span class=\"file\">" + node.Attributes["text"].Value.ToString().Replace("'", "\\'") + "</span>";
                    }
                }

                // Loop through Child Nodes
                foreach (System.Xml.XmlNode cNode in node.ChildNodes)
                {
                    TraverseAllNodes(cNode, searchHandler, ref markup);
                }

                // Closing runs after every descendant has been appended, so child items land
                // inside the parent's nested list before its </ul></li>.
                if (node.Attributes["text"] != null && node.Attributes["text"].Value.ToString().Length > 0 &&
                    node.Attributes["path"] != null && node.Attributes["path"].Value.ToString().Length > 0)
                {
                    if (ischild)
                    {
                        markup = markup + "</ul>";
                    }
                    markup = markup + "</li>";
                }
            }
        }

        /// <summary>                
        /// Check set checked attribute
        /// </summary>
        /// <param name="attrChecked">XmlAttribute</param> 
        private string IsChecked(System.Xml.XmlAttribute attrChecked)
        {
            if (attrChecked != null)
            {
                // The test ignores case, so True and TRUE both check the box; a missing attribute
                // or any other value leaves it unchecked.
                if (attrChecked.Value.ToLower() == "true")
                {
                    return "checked=\"checked\"";
                }
            }
            return "";
        }


        /// <summary>                
        /// Populate Map Category
        /// </summary>
        /// <param name="categoryid">long</param> 
        private string GetMapCategory(long categoryid)
        {
            if (_api == null) { _api = new ContentAPI(); }
            string res = "";
            int displaytype = 0;
            // Content maps to display type 0 and User to 1 for the category lookup.
            if (((int)SearchData) == (int)MapData.Content)
            {
                displaytype = 0;
            }
            else
                displaytype = 1;

            // The two formats differ only in whether the element is self-closed; items with
            // children use the open form so sub-items can be nested before </item>. With
            // CustomIcon, placeholder {3} fills im0, im1 and im2; otherwise it receives an empty
            // string.
            if (CustomIcon)
            {
                treeformat = "<item text=\"{0}\" id=\"{1}\" child=\"{2}\" im0=\"{3}\" im1=\"{3}\" im2=\"{3}\" call=\"true\" path=\"{4}\" />";
                treechildformat = "<item text=\"{0}\" id=\"{1}\" child=\"{2}\" im0=\"{3}\" im1=\"{3}\" im2=\"{3}\" call=\"true\" path=\"{4}\" >";
            }
            else
            {
                treeformat = "<item text=\"{0}\" id=\"{1}\" child=\"{2}\"  call=\"true\" {3} path=\"{4}\" />";
                treechildformat = "<item text=\"{0}\" id=\"{1}\" child=\"{2}\" call=\"true\" {3} path=\"{4}\" >";
            }

            MapCategoryData[] tree = null;
            // Get Tree
            if (categoryid > 0)
            {
                // Besides returning the tree, the lookup fills CategoryPath by reference.
                tree = _api.EkContentRef.GetMapCategory(categoryid, displaytype, ref CategoryPath);
            }

            // Check for Null 
            if (tree != null && tree.Length > 0)
            {
                System.Text.StringBuilder content = new System.Text.StringBuilder();
                // Builds XML with a tree root whose items nest the same way as the categories;
                // child is 1 or 0 from HasChildren.
                content.Append(@"<?xml version=""1.0"" encoding=""iso-8859-1""?><tree id=""0"">");
                for (int i = 0; i < tree.Length; i++)
                {
                    if (tree[i].HasChildren)
                    {
                        content.Append(string.Format(treechildformat, EkFunctions.NormalizeData(tree[i].CategoryTitle), tree[i].CategoryId, ((tree[i].HasChildren) ? 1 : 0), (CustomIcon ? CreateIconPath(tree[i].CategoryPath, CategoryPath) : ""), EkFunctions.NormalizeData(tree[i].CategoryPath)));
                        content.Append(CreateSubCategory(tree[i].Category));
                        content.Append("</item>");
                    }
                    else
                    {
                        content.Append(string.Format(treeformat, EkFunctions.NormalizeData(tree[i].CategoryTitle), tree[i].CategoryId, ((tree[i].HasChildren) ? 1 : 0), (CustomIcon ? CreateIconPath(tree[i].CategoryPath, CategoryPath) : ""), EkFunctions.NormalizeData(tree[i].CategoryPath)));
                    }
                }
                content.Append("</tree>");
                res = content.ToString();
            }
            return res;
        }

        private string CreateSubCategory(MapCategoryData[] data)
        {
            System.Text.StringBuilder content = new System.Text.StringBuilder();
            if (data != null && data.Length > 0)
            {
                for (int i = 0; i < data.Length; i++)
                {
                    // Recurses once per level, so the XML depth matches the category depth; a null
                    // or empty child array adds nothing.
                    if (data[i].HasChildren)
                    {
                        content.Append(string.Format(treechildformat, EkFunctions.NormalizeData(data[i].CategoryTitle), data[i].CategoryId, ((data[i].HasChildren) ? 1 : 0), (CustomIcon ? CreateIconPath(data[i].CategoryPath, CategoryPath) : ""), EkFunctions.NormalizeData(data[i].CategoryPath)));
                        content.Append(CreateSubCategory(data[i].Category));
                        content.Append("</item>");
                    }
                    else
                    {
                        content.Append(string.Format(treeformat, EkFunctions.NormalizeData(data[i].CategoryTitle), data[i].CategoryId, ((data[i].HasChildren) ? 1 : 0), (CustomIcon ? CreateIconPath(data[i].CategoryPath, CategoryPath) : ""), EkFunctions.NormalizeData(data[i].CategoryPath)));
                    }

                }
            }
            return content.ToString();
        }

        private string CreateIconPath(string path, string rootpath)
        {
            try
            {
                // Removes the root path and its separator, turns the remaining backslashes into
                // underscores and adds .png: root \Places with path \Places\Food\Cafe gives
                // \Places/Food_Cafe.png. A path not longer than the root throws, which yields an
                // empty string.
                return rootpath + "/" + path.Substring(rootpath.Length + 1, path.Length - rootpath.Length - 1).Replace("\\", "_") + ".png";
            }
            catch
            { return ""; }
        }
        private void InitPath()
        {
            _sitePath = "";
            _appPath = "";

            // Each path ends with a slash unless it is just /. A site path of /cms becomes /cms/,
            // and an app path of workarea then gives /cms/workarea/.
            _sitePath = GetAppSetting("ek_SitePath");
            if ((_sitePath != "/") && (_sitePath.Substring(_sitePath.Length - 1) != "/"))
            {
                _sitePath = _sitePath + "/";
            }

            _appPath = _sitePath + GetAppSetting("ek_AppPath");
            if ((_appPath != "/") && (_appPath.Substring(_appPath.Length - 1) != "/"))
            {
                _appPath = _appPath + "/";
            }
        }

        #region CallBack
        /// <summary>
        /// ASP.NET calls this after RaiseCallbackEvent, so it returns whatever that call stored:
        /// the JSON text or an empty string.
        /// </summary>
        public string GetCallbackResult()
        {
            return _callbackresult;
        }

        public void RaiseCallbackEvent(string eventArgs)
        {
            try
            {
                PostBackData = new System.Collections.Specialized.NameValueCollection();

                // The argument string has the form context&args, so it is parsed like a query
                // string. The parsed collection also becomes PostBackData for the rest of the
                // request.
                PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);

                string searchtext = PostBackData["searchtext"];
                string searchlocation = PostBackData["searchlocation"];
                string topleftlatlon = PostBackData["topleftlatlon"];
                string bottomrightlatlon = PostBackData["bottomrightlatlon"];
                // The category text is HTML-decoded before use.
                string category = System.Web.HttpUtility.HtmlDecode(PostBackData["category"]);
                string mode = PostBackData["mode"];
                int timeoption = 1;
                // An empty timeoption keeps 1. A missing one is null, so it passes this test, and
                // Convert.ToInt32(null) gives 0.
                if (PostBackData["timeoption"] != "")
                    timeoption = Convert.ToInt32(PostBackData["timeoption"]);
                string starttime = PostBackData["starttime"];
                string endtime = PostBackData["endtime"];
                // A missing pageindex converts to 0, which the searches treat as page 1. Text that
                // is not a number throws, and the catch below returns an empty result.
                int pageindex = Convert.ToInt32(PostBackData["pageindex"]);
                string currentView = string.Empty;
                if (PostBackData["currentview"] != null)
                    currentView = PostBackData["currentview"].ToLower();

                // Other options
                MapSearchRequest msr = null;
                // Only the find view builds the request type that GetMapData routes to
                // SearchFindUser, with searchtext as the name and searchaddr as the location.
                if ("find" == currentView)
                {
                    msr = new MapFindUserSearchRequest();
                    if (PostBackData["searchtext"] != null)
                        ((MapFindUserSearchRequest)msr).FindName = PostBackData["searchtext"];
                    if (PostBackData["searchaddr"] != null)
                        ((MapFindUserSearchRequest)msr).FindLocation = PostBackData["searchaddr"];
                }
                else
                {
                    msr = new MapSearchRequest();
                }

                msr.PageIndex = pageindex;
                // LatLon parses the two corners and the centre from the posted text.
                msr.TopLeftLatLon = new LatLon(topleftlatlon);
                msr.BottomRightLatLon = new LatLon(bottomrightlatlon);
                msr.CenterLatLon = new LatLon(searchlocation);
                msr.Time = new MapTime(timeoption, starttime, endtime);
                msr.SearchAddress = searchtext;
                msr.Category = category;
                // ForceCategory fills an empty category with the posted ActualCategoryPath if it
                // is present, and otherwise with the path looked up for MapCategory.
                if (this.MapCategory > 0 && string.IsNullOrEmpty(msr.Category) && this.ForceCategory)
                {
                    if (PostBackData["ActualCategoryPath"] != null)
                    {
                        msr.Category = PostBackData["ActualCategoryPath"];
                    }
                    else
                    {
                        msr.Category = ((Jallavik.Cms.CommonApi)Connection.api).EkContentRef.GetPathByCatId(this.MapCategory);
                    }
                }

                _callbackresult = GetMapData(msr);
            }
            catch
            {
                // Any failure while parsing or searching leaves an empty result for the client.
                _callbackresult = "";
            }
        }
        #endregion

    }
}
