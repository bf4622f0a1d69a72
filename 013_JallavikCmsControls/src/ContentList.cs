/*
 * Loads CMS content items by ID list, meta tag or query-string ID and renders them as a list
 * through a markup file, a loaded HTML template, or XSLT over a generated XML document. Fill
 * drives each request. It either restores items, rows, XML and text from the cache, or runs
 * ReadAll (which calls PopulateData and builds display text plus one ContentRow per item) and then
 * BuildOutput to choose the final Text. The row table backs enumeration, binding and the indexer,
 * while the raw item array feeds XML, RSS and markup. AJAX callbacks enter through
 * RaiseCallbackEvent, which formats one item or forces Fill.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Xml;
using System.Collections;
using System.Web.SessionState;
using System.ComponentModel;
using System.Web.UI.WebControls;
using System.Collections.Specialized;
using System.Web.UI.WebControls.WebParts;
using System.Configuration;
using Jallavik.Cms;
using Jallavik.Cms.UI.CommonUI;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.User;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls.CmsWebService;
using Jallavik.Cms.API;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.API.Content;
using Jallavik.Cms.Framework.Content;
using Jallavik.Cms.Framework.UI;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// State is held in two parallel forms: _item2, the content array returned by the connection,
    /// and _item, a typed dataset whose first table gets one ContentRow per item in the same order.
    /// Most property setters call SetDirty and DesignTimeFill when the value changes; Fill only
    /// does work while the control is dirty or a callback forces it.
    /// </summary>
    [ToolboxData("<{0}:ContentList runat=server></{0}:ContentList>")]
	[DefaultProperty("ContentIds")]
    public class ContentList : Jallavik.Cms.Controls.EkXsltWebPart, IEnumerator, IEnumerable, IListSource, IDataSource, ICallbackEventHandler
    {
        #region Members

        private bool _random;
        private bool _getHtml;
        /// <summary>
        /// Raw items from the last load or cache hit. Null means nothing has been loaded yet, which
        /// EkItems, ValidateItem, GetRssFeed and CreateXml test for; ReadAll replaces an empty
        /// result with a zero-length array so later checks see a finished load.
        /// </summary>
        private Jallavik.Cms.Common.ContentBase[] _item2;
        private long _itemDefaultContentID;
        private EkWebControl.ItemLinkTargets _itemLinkTarget;
        /// <summary>
        /// RecordsAffected from the content request; passed as {1} to the markup repeater and outer
        /// HTML, and kept in the cache entry so a cache hit can restore it.
        /// </summary>
        private int _totalRecords;
        /// <summary>
        /// Set by RaiseCallbackEvent so that Fill runs during a callback even when the control is
        /// not dirty.
        /// </summary>
        private bool _ExecuteFillOnCallBack;
        private MarkupData _markupData;
        /// <summary>
        /// Parameters handed to Markup.ReadMarkup: either the callback's parsed arguments or, at
        /// runtime, the current request's Params when no callback has supplied any.
        /// </summary>
        private NameValueCollection _postBackData;
        /// <summary>
        /// Set in CreateXml's finally block even when building the document throws, so XmlDoc and
        /// CreateXml do not trigger another Fill on every access.
        /// </summary>
        private bool _hasCalledCreateXml;
        /// <summary>
        /// Limits ValidateItem to one Fill attempt per instance, even if that attempt leaves _item2
        /// null.
        /// </summary>
        private bool _hasCalledValidate;
        /// <summary>
        /// True when the content request reported private content; Fill then does not write a cache
        /// entry for this result.
        /// </summary>
        private bool _privateExists;
        private bool _getAnalyticsData;
        /// <summary>
        /// The last content request. ReadAll reads its LibraryType to pick the image layout, and
        /// Fill stores it in the cache entry and restores it on a hit.
        /// </summary>
        private Jallavik.Cms.Common.ContentRequest _request;
        private String _markupLanguage = "";
        /// <summary>
        /// HTML template from LoadTemplate, loaded only when no markup file is set. A template
        /// containing "div" selects the ul/li layout; any other template selects the table layout.
        /// </summary>
        private String _contentTemplate = "";
        private string _dynamicParameter = string.Empty;
        private string _contentIds = "0";
        private string _metaTag = "";
        /// <summary>
        /// Starts at 1 and grows by one for each row added in ReadAll; it is passed as {2}, the
        /// item number, to the markup repeater.
        /// </summary>
        private int CurrentItemIndex = 1;
        /// <summary>
        /// The obsolete Direction and the current OrderByDirection are both kept. PopulateData
        /// sorts ascending when either of them is Ascending, and both default to Descending.
        /// </summary>
        private CmsWebService.OrderByDirection _direction = CmsWebService.OrderByDirection.Descending;
        private Jallavik.Cms.Common.EkEnumeration.OrderByDirection _orderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending;
        /// <summary>
        /// Shared by OrderBy and the obsolete OrderKey. PopulateData casts it to the common enum,
        /// and an enum-to-enum cast maps by underlying numeric value, not by name.
        /// </summary>
        private CmsWebService.ContentListOrderBy _order = CmsWebService.ContentListOrderBy.OrderOfTheIds;
            /// <summary>
            /// Gets the rss feed of the listed content.
            /// </summary>
            /// <returns></returns>
        public string GetRssFeed()
        {
            // Before anything is loaded, the connection builds the feed from the ID list and
            // language; once items are loaded, the feed is generated from that array in its loaded
            // order.
            if (_item2 == null)
            {
                return Connection.GetRssForContentList(ContentIds, Language, OrderBy.ToString());
            }
            return Connection.GenerateRssForContents(_item2, Language, OrderBy.ToString());
        }
        private void ValidateItem()
        {
            // Called by IDataSource.GetView, so a data-bound consumer triggers loading the first
            // time a view is requested.
            if (_item2 == null && !_hasCalledValidate)  {
                _hasCalledValidate = true;
                Fill();
            }
        }
        private long GetContentParameter()
        {
            try
            {
                // The special name "id" (any case) reads the ekfrm parameter when present;
                // otherwise the key named by DynamicParameter is read. Example: DynamicParameter
                // "ID" with ?ekfrm=25&ID=30 returns 25, and with only ?ID=30 it returns 30.
                if ("id" == DynamicParameter.ToLowerInvariant() && this.Page.Request.QueryString["ekfrm"] != null)
                {
                    return Convert.ToInt64(this.Page.Request.QueryString["ekfrm"]);
                }
                if (this.Page.Request.QueryString[DynamicParameter] != null)
                {
                    return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
                }
                return 0;
            }
            catch
            {
                // Any failure, such as a non-numeric value or a missing Page, returns 0, which
                // Fill treats as no override.
                return 0;
            }
        }
        /// <summary>
        /// Chooses between toolbar-wrapped and plain output in RenderContents and ToString.
        /// </summary>
        private bool WrapMe = true;
        /// <summary>
        /// Enumerator position. It starts at -1 so the first MoveNext reaches row 0.
        /// </summary>
        private int _index = -1;
        /// <summary>
        /// Typed dataset whose first table holds the ContentRow built for each item; a cache hit
        /// replaces the whole object.
        /// </summary>
        private ContentItem _item = new ContentItem();

	    #endregion

        #region Properties
		[Bindable(true)]
		[TypeConverter(typeof(DynamicContentIDTypeConverter))]
		[DefaultValue("None - Use Default"), Category("Jallavik"), Description("Gets or Sets the QueryString parameter to read a Content ID dynamically. Set to \"Use Default\" if you wish to always display the default ContentID (static.)")]
        public string DynamicParameter
        {
			get { return _dynamicParameter; }
			// The value passes through CheckForSpecialChars before it is stored. Unlike most
			// setters this one does not call SetDirty; GetContentParameter reads the value on each
			// runtime Fill.
			set { CheckForSpecialChars("DynamicParameter", value); _dynamicParameter = value; }
	    }
        [Obsolete("Use OrderBy to sort the results ")]
        [Browsable(false)]
        [Bindable(true)]
        [DefaultValue(CmsWebService.ContentListOrderBy.OrderOfTheIds), Category("Jallavik"), Description("Sort the list by one of these values: Title, DateModified, DateCreated, LastEditorFname, LastEditorLname or OrderOfTheIds.")]
		public CmsWebService.ContentListOrderBy OrderKey {
			get { return _order; }
			// Routes through the OrderBy setter, which does its own change check and dirty
			// marking, so SetDirty and DesignTimeFill run a second time here.
			set { if (_order != value) { OrderBy = value; SetDirty(); this.DesignTimeFill();} }
		}
        [Bindable(true)]
        [DefaultValue(CmsWebService.ContentListOrderBy.OrderOfTheIds), Category("Jallavik"), Description("Sort the list by one of these values: Title, DateModified, DateCreated, LastEditorFname, LastEditorLname or OrderOfTheIds.")]
        public CmsWebService.ContentListOrderBy OrderBy {
            get { return _order; }
            // Setting the same value does nothing. A changed sort order marks the control dirty,
            // so the next Fill reloads using it.
            set { if (_order != value) { _order = value; SetDirty(); this.DesignTimeFill(); } }
        }
        [Obsolete("Use OrderByDirection Property")]
        [Bindable(true), Category("Jallavik"), Browsable(false), Description("The direction (ascending or descending) that you wish your sorted results to be displayed.")]
        [Personalizable, WebBrowsable(true), WebDisplayName("Direction"), WebDescription("Direction")]
        public CmsWebService.OrderByDirection Direction
        {
            get { return _direction; }
            set
            {
                if (_direction != value)
                {
                    // Still honoured by PopulateData. Example: OrderByDirection Descending
                    // combined with Direction Ascending still produces an ascending request.
                    _direction = value; SetDirty(); this.DesignTimeFill();
                }
            }
        }
        [Bindable(true), Category("Jallavik"), DefaultValue(Common.EkEnumeration.OrderByDirection.Descending), Description("Direction for sorting results, 'ascending' or 'descending'.")]
        public Common.EkEnumeration.OrderByDirection OrderByDirection
        {
            get { return _orderByDirection; }
            set
            {
                if (_orderByDirection != value)
                {
                    _orderByDirection = value; SetDirty(); this.DesignTimeFill();
                }
            }
        }
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(0)]
        [Description("Set this property to True to grab a single, random piece of content from the content list.")]
        public bool Random
        {
            get { return _random; }
            set
            {
                if (_random != value)
                {
                    // Passed to LoadContentListByIds and included in the cache key, so random and
                    // ordered lists are cached separately.
                    _random = value; SetDirty(); this.DesignTimeFill();
                }
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(false)]
        [Description("If set to true, retrieves the content (Html body) of every content block in the content list for display.")]
        public bool GetHtml
        {
            get { return _getHtml; }
            set
            {
                if (_getHtml != value)
                {
                    // Copied into the content request as GetHtml and included in the cache key.
                    _getHtml = value; SetDirty(); this.DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("If set to true, retrives the analytics data of every content block in the list summary for diaplay")]
        [Personalizable, WebBrowsable]
        public bool GetAnalyticsData {
			get { return _getAnalyticsData; }
			set {
			    if ( _getAnalyticsData != value ) {
				    // Copied into the content request. CreateXml writes AnalyticsInfo children
				    // only for items that carry analytics data.
				    _getAnalyticsData = value;
					SetDirty(); this.DesignTimeFill();
				}
			}
		}
		[Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(EkWebControl.ItemLinkTargets._self)]
        [Description("The target attribute of the link.")]
        public EkWebControl.ItemLinkTargets LinkTarget
		{
			get { return this._itemLinkTarget; }
			// Marks the control dirty even when the value is unchanged. Any target other than
			// _self adds a TARGET attribute to item links in ReadAll, and _blank also suppresses
			// the hidden AJAX input in Render.
			set {SetDirty(); this._itemLinkTarget = value; this.DesignTimeFill();}
		}
		[Browsable(true)]
		[Bindable(true), Description("Determines whether or not to display an icon next to your navigation lists. NOTE: Only works with ecmSummary AND ecmTeaser."), Category("Jallavik"), DefaultValue(false)]
		public bool IncludeIcons {
			get { return _IncludeIcons;}
			// ReadAll and RaiseCallbackEvent set the backing field to true whenever a markup file
			// is used, whatever this property holds.
			set { if (_IncludeIcons != value) { _IncludeIcons = value; SetDirty();this.DesignTimeFill(); } }
		}
        /// <summary>
        /// Gets or Sets the meta tag value.  Once this value is set, associated content(s) will be listed.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("Gets or Sets the meta tag value.  Once this value is set, associated content(s) will be listed.")]
		public string MetaTag
		{
			get { return _metaTag; }
			// Copied into the request by PopulateData and part of the cache key, but this setter
			// does not mark the control dirty.
			set {_metaTag = value;}
		}
        /// <summary>
		/// Gets or Sets the Default ContentID for this Control.
		/// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("Gets or Sets the Default ContentID for this Control."), Personalizable, WebBrowsable]
		public long DefaultContentID
		{
			get { return this._itemDefaultContentID; }
			// A changed value is stored only if IsValid accepts it; a rejected value leaves the
			// old ID in place without any error. Fill also writes here at runtime when the query
			// string carries a positive ID.
			set {if (value != this._itemDefaultContentID) { if (IsValid(value)) { SetDirty(); this._itemDefaultContentID = value; this.DesignTimeFill();}  }}
		}

		/// <summary>
		/// The comma separated list of content IDs you wish to display.
		/// </summary>
		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue("0")]
        [Description("The comma separated list of content IDs you wish to display.")]
        [Personalizable, WebBrowsable]
        public string ContentIds {
			get {return _contentIds;}
			// Empty strings are ignored, so this setter can never empty the list, and semicolons
			// become commas. Example: "12;15" is stored as "12,15", which the cache key turns into
			// "12_15".
			set {if (_contentIds != value){ if(value.Length > 0)
					{
						if(value.IndexOf(";") != -1)
						{
							value = value.Replace(";", ",");
						}
						_contentIds = value; SetDirty(); this.DesignTimeFill();
					}
				}
			}
		}		
        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("Set this property to true to hide the drop down menu next to a content item when a membership user is logged-in. Note: This only affects membership users; CMS400.NET users will always see the drop down menu when they are logged-in.")]
        private bool _memberMenuActive;
        /// <summary>
        /// Passed to WrapDmsMenu for every item in ReadAll; the setter does not mark the control
        /// dirty.
        /// </summary>
        public bool MemberMenuActive
        {
            get { return _memberMenuActive; }
            set {
                _memberMenuActive = value;
            }
        }
        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description(""), Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        private long _communityDocumentsGroupId;
        /// <summary>
        /// Passed to WrapDmsMenu for every item in ReadAll; the setter does not mark the control
        /// dirty.
        /// </summary>
        public long CommunityDocumentsGroupId
        {
            get { return _communityDocumentsGroupId; }
            set {
                _communityDocumentsGroupId = value;
            }
        }

		/// <summary>
		/// Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).
		/// </summary>
		[Bindable(true),
        Category("Jallavik"),
        Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
        DefaultValue(0), Personalizable, WebBrowsable]
		 public virtual double CacheInterval {
				// Seconds. Passed to PutCache when Fill stores an entry and to GetContentToShow
				// for callback lookups; the default is 0.
				get { return ( _cacheInterval ); }
				set { if (_cacheInterval != value) { _cacheInterval = value;	SetDirty();this.DesignTimeFill();}}
		}
        /// <summary>
        /// Enter name of a markup file that manages the display of this server control.
        /// </summary>
		[Bindable(true), Category("Jallavik"), DefaultValue(""), Description("Enter name of a markup file that manages the display of this server control."), Personalizable, WebBrowsable]
		public String MarkupLanguage {
            get { return _markupLanguage; }
			set {
				// Every assignment marks the control dirty. A non-empty file name switches ReadAll
				// to the markup path, and OnInit and Render then add the AJAX scripts and styles.
				SetDirty();
				_markupLanguage = value;
				this.DesignTimeFill();
			}
		}

        #endregion

        #region Content Retrieval and Tool-Bar
        /// <summary>
        /// Surrounds the given HTML with the wrapping HTML needed to create the editing Tool-Bar.
		/// </summary>
		public override string Wrap(string Html){  
		string html;
			// The HTML is wrapped in the editing toolbar only at runtime outside preview mode; at
			// design time or in preview it is returned unchanged.
			if (RunTime){
				if (Connection.contentapi.CmsPreview == false){
					// Any failure while creating or rendering the toolbar falls back to the bare
					// HTML, so a toolbar problem still leaves the list visible.
					try{
                        Jallavik.Cms.ToolBar.EkWebMenu ToolBar;
                        ToolBar = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.contentapi.CreateToolbarObj();
				        ToolBar.MenuContent.Append(Html); 
                        // The toolbar takes its language from the request's content language, not
                        // from this control's LanguageID.
                        ToolBar.ObjectInformation.ObjectLanguage = Connection.contentapi.RequestInformationRef.ContentLanguage;
                        ToolBar.DisplayType.DisplayType = ToolBar.DisplayType.ContentList;
        				html = ToolBar.Render().ToString();
					}
					catch{
						html = Html;
					}
				}
				else{
					return Html;
				}
			}
			else{
				return Html;
			}
        return html;
		}

#endregion

#region Data Methods
		/// <summary>
		/// Reads the content from the content management system and builds the display text of the list.
		/// </summary>	
        private void ReadAll() {
            // At runtime the items are fetched only while none are held. At design time every call
            // re-reads them, but only when the web service connection exists.
            if (base.RunTime) {
				if(_item2 == null) {
					PopulateData();
				}
			}
			else {
				if (CmsConnection.WSExists == false){ return;}
				PopulateData();
			}
			// Display text and rows are built only for a non-empty result; an empty or null result
			// falls to the final else, which stores a zero-length array.
			if (_item2 != null && _item2.Length > 0){
				_DisplayText = new StringBuilder();
				if (MarkupLanguage.Length > 0) {
					_IncludeIcons = true;
					// Outside a callback the markup reads the current request's parameters; a
					// callback has already filled _postBackData from its own arguments.
					if (_postBackData == null && RunTime) {
						_postBackData = HttpContext.Current.Request.Params;
					}
					_markupData = Markup.ReadMarkup(MarkupLanguage, "ContentList", this.Page, _postBackData);
				}
				else {
					_contentTemplate = LoadTemplate();
					if (_contentTemplate.Length > 0) {
						// The template text decides the layout: any occurrence of "div" produces a
						// ul of li entries, otherwise a full-width table is opened.
						if (_contentTemplate.IndexOf("div") != -1){
							_DisplayText.Append("<ul id=\"" + this.ID + "_ul \">");
						}else{
							// Library type 1 replaces the loaded template with an image row: {0}
							// image source, {1} alt text and {2} a prefix, filled in the loop with
							// QuickLink, Title and the content image.
							if (_request.LibraryType == 1){
								_contentTemplate = "<tr><td>{2}<img src=\"{0}\" alt=\"{1}\" /></td></tr>";
							}
							_DisplayText.Append("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width=\"100%\">");
						}
					}
				}
				int cnt = _item2.Length; 
				// Rows are cleared first so that re-reading the items does not duplicate them;
				// Reset and the MoveNext after each added row move the enumerator along with the
				// rows.
				_item.Tables[0].Rows.Clear();
				this.Reset();
				string _teaserText = "";
				string target="";
				for (int i = 0; i  < cnt; i++)
				{
					try
					{
						ContentItem.ContentRow r =(ContentItem.ContentRow) _item.Tables[0].NewRow();
					   r.DateModified = this._item2[i].DateModified;
					   r.ID = this._item2[i].Id;
					   r.Title = HttpUtility.HtmlDecode(_item2[i].Title);
					   r.QuickLink = HttpUtility.HtmlDecode(_item2[i].QuickLink);
					   target="";
				    // Example: LinkTarget _blank gives the attribute TARGET="_blank" on each link
				    // built by WrapDmsMenu.
				    if (LinkTarget != EkWebControl.ItemLinkTargets._self)
					    {
						    target =  " TARGET=\"" + this.LinkTarget.ToString() + "\"";
					    }
					    // A link containing javascript: has its TARGET attribute dropped, whatever
					    // LinkTarget is set to.
					    if (_item2[i].QuickLink.ToLower().IndexOf("javascript:") > -1)
					    {
						    //can't use javascript with a self target hyperlink
						    target =  "";
					    }

						_teaserText="";
						// Forms and archived forms get an empty teaser in the row and in the
						// template output.
						if (Jallavik.Cms.Common.EkEnumeration.CMSContentType.Forms != _item2[i].ContentType && Jallavik.Cms.Common.EkEnumeration.CMSContentType.Archive_Forms != _item2[i].ContentType)
						{
							_teaserText = _item2[i].Teaser;
						}
						r.Teaser =_teaserText;
					   r.Html = this._item2[i].Html;
					   r.StartDate = _item2[i].StartDate;
					   r.EndDate = _item2[i].EndDate;
					   r.LastEditorFname = _item2[i].LastEditorFname;
					   r.LastEditorLname = _item2[i].LastEditorLname;
					   r.Hyperlink = _item2[i].HyperLink;
					   r.DisplayStartDate = _item2[i].DisplayStartDate;
					   r.FolderID =_item2[i].FolderId;
					   r.ContentStatus = _item2[i].ContentStatus;
               		   r.Language =(long)_item2[i].Language;
					   r.DisplayDateModified = _item2[i].DisplayDateModified;
					   r.DisplayEndDate = _item2[i].DisplayEndDate;
					   r.EndDateAction = Convert.ToInt32(_item2[i].EndDateAction);
					   r.Comment = _item2[i].Comment;

                        string quicklink = r.QuickLink;
                        // For asset content types with asset info present, the stored file name
                        // becomes {22} in the markup repeater; the row's QuickLink itself is
                        // unchanged.
                        if (EkConstants.IsAssetContentType(Convert.ToInt64(_item2[i].ContentType), true))
                        {
                            if (_item2[i].AssetInfo != null)
                                quicklink = _item2[i].AssetInfo.FileName;
                        }

                        // Link HTML for the item, used as {10} in markup, as the HyperLink field
                        // in div templates and as {0} in table templates.
                        string outerhtml = WrapDmsMenu(_item2[i], target, IncludeIcons, MemberMenuActive, CommunityDocumentsGroupId);
                        if (MarkupLanguage.Length > 0) {
							// Repeater placeholders are positional: {0} server, {1} total records,
							// {2} item number, {3} ID, {4} language, {5} title, {6} type, {7}
							// teaser, {8} html, {9} quick link, {10} link HTML, {11} image, {12}
							// target, {13} status, {14} folder, {15}/{16} editor last/first name,
							// {17}/{18} display created/modified, {19} comment, {20}/{21} image
							// and thumbnail, {22} file path. {7} receives the item's own teaser
							// even for forms.
							_DisplayText.Append(string.Format(_markupData.View[0].Repeater, this.ServerName, this._totalRecords, this.CurrentItemIndex, _item2[i].Id, _item2[i].Language, _item2[i].Title, _item2[i].ContentType.ToString(), _item2[i].Teaser, _item2[i].Html, _item2[i].QuickLink, outerhtml, GetContentImage(this.EkItems[i]), this.LinkTarget.ToString(), EkFunctions.GetItemStatusEnum(_item2[i].ContentStatus), _item2[i].FolderId, _item2[i].LastEditorLname, _item2[i].LastEditorFname, _item2[i].DisplayDateCreated, _item2[i].DisplayDateModified, _item2[i].Comment, _item2[i].Image, _item2[i].ImageThumbnail, quicklink));
                        }else if (_contentTemplate.Length > 0){
                            if (_contentTemplate.IndexOf("div") != -1){
                                _DisplayText.Append("<li>");
                                // Div templates are formatted once per field, with {0} as the
                                // field name and {1} as its value, and the pieces are joined
                                // inside one li.
                                _DisplayText.Append(String.Format(_contentTemplate ,"Title", _item2[i].Title));
                                _DisplayText.Append(String.Format(_contentTemplate ,"Teaser", _teaserText));								
                                _DisplayText.Append(String.Format(_contentTemplate ,"QuickLink", _item2[i].QuickLink));
                                _DisplayText.Append(String.Format(_contentTemplate, "HyperLink", outerhtml));
                                _DisplayText.Append(String.Format(_contentTemplate ,"DateModified", _item2[i].DisplayDateModified));
                                _DisplayText.Append(String.Format(_contentTemplate ,"LastEditorFname", _item2[i].LastEditorFname));
                                _DisplayText.Append(String.Format(_contentTemplate ,"LastEditorLname", _item2[i].LastEditorLname));
                                _DisplayText.Append("</li>");
                            }
                            else if (_request.LibraryType == 1){
                                _DisplayText.Append(String.Format(_contentTemplate, _item2[i].QuickLink, _item2[i].Title, this.GetContentImage(this.EkItems[i])));
                            }
                            else{
                                // Table templates receive {0} link HTML, {1} teaser and an empty
                                // {2}.
                                _DisplayText.Append(String.Format(_contentTemplate, outerhtml, _teaserText, ""));
                            }
                            
                        }

					   // The row is added only if every step above succeeded. An exception skips
					   // this item, stores its text in _Error and the loop continues, so Count can
					   // be lower than the number of items.
					   _item.Tables[0].Rows.Add(r); 
					   this.CurrentItemIndex += 1;
					   this.MoveNext(); 
					}
					catch (Exception Ex)
					{
						_Error =Ex.ToString();
					}

				}
				// The collected repeater output replaces [$ekrepeat] in the outer HTML, which is
				// then formatted with the same positional layout; only {0} server, {1} total
				// records and {12} target carry values, and the rest are blank.
				if (MarkupLanguage.Length > 0) {
                    string returnString = this._DisplayText.ToString();
					this._DisplayText.Length = 0;
					this._DisplayText.Append(string.Format(_markupData.View[0].OuterHtml.Replace("[$ekrepeat]", returnString), this.ServerName, this._totalRecords, "", "", "", "", "", "", "", "", "", "", this.LinkTarget.ToString(), "", "", "", "", "", "", "", "", ""));
				}
				else{
					// Closes whichever container was opened before the loop: ul for div templates,
					// table otherwise.
					if (_contentTemplate.Length > 0) {
                        if (_contentTemplate.IndexOf("div") != -1)
                        {
                            _DisplayText.Append("</ul>");
                        }else{
                            _DisplayText.Append("</table>");
                        }

					}
				}
			} else {_item2 =  new Jallavik.Cms.Common.ContentBase[0];}
		}

        private void PopulateData()
		{
		    // A new request is built from the current properties on every call. The connection
		    // fills in paging and privacy results on that same request, which is why it is passed
		    // by ref.
		    _request = new ContentRequest();
		    _request.Ids = @ContentIds.ToString(); 
			if (!(DesignTime))
				_request.PreviewMode = Connection.api.CmsPreview;
			_request.DynamicId = _itemDefaultContentID;
			_request.RetrieveSummary=true;
			_request.OrderBy = (Jallavik.Cms.Common.EkEnumeration.ContentListOrderBy)OrderBy;
                if(this.OrderByDirection == Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending || this.Direction == Cms.Controls.CmsWebService.OrderByDirection.Ascending){
                    _request.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending;
                }else{
                    _request.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending;
                }
			_request.GetHtml = GetHtml;
            _request.GetAnalyticsData = GetAnalyticsData;
			_request.MetaTag = MetaTag;
			// Random, LanguageID and the page go alongside the request; the results come back
			// through the request's PrivateExists, TotalPages and RecordsAffected.
			_item2 = Connection.LoadContentListByIds(ref _request, Random, LanguageID, Page);
			_privateExists = _request.PrivateExists;
			_totalPages = _request.TotalPages;
			_totalRecords = _request.RecordsAffected;
			NormalizeBaseArray(ref _item2);
		}
        #endregion

        #region Xml

        /// <summary>
		/// Builds the XMLDocument of the Content Summary
		/// </summary>
        protected override void CreateXml()
        {
			// Loads the items first when none are held and no XML has been built yet.
			if (_item2 == null && _hasCalledCreateXml == false)
			{
				Fill();
			}
			try{  
			
				// The document is built only while it is empty, so an existing document (one set
				// through XmlDoc or restored from the cache) is kept.
				if (_item2 != null && _item2.Length > 0 && _Doc.InnerXml == "") {
						// get # segments - each needs to be a child node.
						int cnt;
						cnt = _item2.Length;
						StringBuilder sbTemp;
                      sbTemp = new StringBuilder();
						sbTemp.Append("<Collection>");
						for (int i = 0;i  < cnt; i++)
						{
							sbTemp.Append("<Content>");
							sbTemp.Append("<ID>" + _item2[i].Id + "</ID>");

							sbTemp.Append("<Type>" + _item2[i].ContentType + "</Type>");
							sbTemp.Append("<Title>" + NormalizeXml(_item2[i].Title) + "</Title>");
							sbTemp.Append("<QuickLink>" + _item2[i].QuickLink + "</QuickLink>");
							if (Jallavik.Cms.Common.EkEnumeration.CMSContentType.Forms == _item2[i].ContentType || Jallavik.Cms.Common.EkEnumeration.CMSContentType.Archive_Forms == _item2[i].ContentType)
							{
								sbTemp.Append("<Teaser></Teaser>");
							}
							else
								sbTemp.Append("<Teaser>" + _item2[i].Teaser + "</Teaser>");
							sbTemp.Append("<Html>" + _item2[i].Html + "</Html>");
						    // Date elements pass through ConvertDateTimeUtcToClient with the
						    // current user's time zone, while the Display* elements carry the
						    // item's own display strings unchanged.
						    sbTemp.Append("<StartDate>" + EkFunctions.ConvertDateTimeUtcToClient(_item2[i].StartDate, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</StartDate>");
							sbTemp.Append("<DateModified>" + EkFunctions.ConvertDateTimeUtcToClient(_item2[i].DateModified, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateModified>");
							sbTemp.Append("<DateCreated>" + EkFunctions.ConvertDateTimeUtcToClient(_item2[i].DateCreated, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateCreated>");
						    sbTemp.Append("<EndDate>" + EkFunctions.ConvertDateTimeUtcToClient(_item2[i].EndDate, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</EndDate>");
							sbTemp.Append("<LastEditorFname>" + _item2[i].LastEditorFname + "</LastEditorFname>");
							sbTemp.Append("<LastEditorLname>" + _item2[i].LastEditorLname + "</LastEditorLname>");
							sbTemp.Append("<Hyperlink>" + _item2[i].HyperLink + "</Hyperlink>");
							sbTemp.Append("<DisplayStartDate>" + _item2[i].DisplayStartDate + "</DisplayStartDate>");
							sbTemp.Append("<FolderID>" + _item2[i].FolderId.ToString() + "</FolderID>");
							sbTemp.Append("<ContentStatus>" + _item2[i].ContentStatus.ToString() + "</ContentStatus>");
							sbTemp.Append("<Language>" + _item2[i].Language.ToString() + "</Language>");
							sbTemp.Append("<DisplayDateModified>" + _item2[i].DisplayDateModified + "</DisplayDateModified>");
						        sbTemp.Append("<DisplayDateCreated>" + _item2[i].DisplayDateCreated + "</DisplayDateCreated>");
							sbTemp.Append("<DisplayEndDate>" + _item2[i].DisplayEndDate + "</DisplayEndDate>");
							sbTemp.Append("<EndDateAction>" + _item2[i].EndDateAction.ToString() + "</EndDateAction>");
							sbTemp.Append("<Comment>" + _item2[i].Comment + "</Comment>");
							sbTemp.Append("<Image>" + _item2[i].Image + "</Image>");
							sbTemp.Append("<ImageThumbnail>" + _item2[i].ImageThumbnail + "</ImageThumbnail>");
							if (EkConstants.IsAssetContentType(Convert.ToInt64(_item2[i].ContentType), true))
							{
								// Title and file paths are passed through NormalizeXml. The
								// teaser and html keep their markup as elements of the document,
								// as in the other lists.
								sbTemp.Append("<FilePath>" + NormalizeXml(_item2[i].AssetInfo.FileName) + "</FilePath>");
							}
							else
							{
								sbTemp.Append("<FilePath>" + NormalizeXml(_item2[i].QuickLink) + "</FilePath>");
							}
							// The AnalyticsInfo element is always written; its children appear
							// only when the item has analytics data.
							sbTemp.Append("<AnalyticsInfo>");
								if (_item2[i].AnalyticsInfo != null)
								{
									sbTemp.Append("<ContentRatingAverage>" + (_item2[i].AnalyticsInfo.ContentRatingAverage.ToString() ?? string.Empty ) + "</ContentRatingAverage>");
									sbTemp.Append("<ContentRatingCount>" + (_item2[i].AnalyticsInfo.ContentRatingCount.ToString() ?? string.Empty) + "</ContentRatingCount>");
									sbTemp.Append("<ContentViewCount>" + (_item2[i].AnalyticsInfo.ContentViewCount.ToString() ?? string.Empty) + "</ContentViewCount>");
								}
							sbTemp.Append("</AnalyticsInfo>");
							sbTemp.Append("</Content>");
						}
						sbTemp.Append("</Collection>");
						// If the assembled string is not well-formed XML, LoadXml throws and the
						// catch below stores the exception text in _Error.
						_Doc.LoadXml(sbTemp.ToString());
				} else if (_item2 == null || _item2.Length == 0)
					_Doc.LoadXml("<Collection></Collection>");
			}
			catch(Exception Ex)
			{
				_Error =Ex.ToString();
			}
			finally
			{
				// Marked done on every path so XmlDoc does not call this again for the same
				// instance.
				_hasCalledCreateXml = true;
			}
		}
        public override XmlDocument XmlDoc
        {
            get
            {
                // At design time a blank document is loaded from empty.xml under the application
                // path, so the designer has XML to transform.
                if (DesignTime)
                {
                    if (_Doc.InnerXml.Trim().Length == 0)
                        _Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
                }
                else
                {
                    // At runtime the document is built on first access only.
                    if (_hasCalledCreateXml == false)
                    {
                        CreateXml();
                    }
                }
                return _Doc;
            }
            set
            {
                // Marks the control dirty. CreateXml leaves a non-empty assigned document in
                // place.
                SetDirty();
                _Doc = value;
            }
        }
		#endregion

		#region Fill
	    /// <summary>
		/// This method fills the lists data and calls the CreateXML method.  It is called automatically in the Text property, if it is not explicitly called.
		/// </summary>
		public override void  Fill()
		{
            // && binds tighter than ||, so this reads (Dirty and CallBackCheck) or a forced
            // callback fill. A clean control skips the whole body and keeps its current Text.
            if (Dirty == true && CallBackCheck() == true || _ExecuteFillOnCallBack == true) {
			_FillCount += 1;
			Title = " ";
            // A positive query-string ID overrides DefaultContentID for this request, before the
            // cache key is built. It goes through the property setter, so it also needs IsValid
            // and marks the control dirty.
            if (RunTime)
            {
                long dynamicId = GetContentParameter();
                if (dynamicId > 0)
                {
                    DefaultContentID = dynamicId;
                }
            }
            // GetCache computes its key with GetIdentifier. It returns null off page 1, in
            // preview, or for a logged-in user when the entry is private.
            CacheData clr = GetCache(GetIdentifier()) as CacheData;
			if (RunTime == true && clr != null && clr.Data != null && Cache.Cacheable(false)) {
				_item2 = clr.Data as Jallavik.Cms.Common.ContentBase[];
				_item = clr.ViewData as ContentItem;
				_privateExists = clr.Private;
				_Doc = clr.Document;
				_request = clr.Request as ContentRequest;
				_totalRecords = clr.RecordsAffected;
				// At cache levels other than 2, the stored display text goes back through
				// BuildOutput. At level 2 the stored final Text is reused as is and also becomes
				// the callback result.
				if(Cache.CacheLevel() != 2){ 
					_DisplayText = new StringBuilder(clr.DisplayText);
					BuildOutput();
			} else {
					Text = clr.Text;
					_callbackresult = clr.Text;
				}
			} else {
				// Cache miss, or not at runtime: load fresh, then build Text.
				ReadAll();	
				BuildOutput();
				//Only Caching the Content that the user sees, rather than all the data which might not all be used.
				if (RunTime && (!(Preview)) && _currentPage == 1 && !_privateExists && _item2 != null && Cache.Cacheable(false)) {
                            CreateXml();
						    clr = new CacheData();
						    clr.Data = _item2;
						    clr.Private = _privateExists;
						    clr.ViewData = _item;
						    clr.Text = Text;
						    clr.RecordsAffected = _totalRecords;
						    clr.DisplayText = (this._DisplayText == null) ? "" : this._DisplayText.ToString();
						    clr.Document = _Doc;
						    clr.Request = _request;
						    // Stored under the same key GetCache reads, for CacheInterval seconds.
						    PutCache(GetIdentifier(), clr, CacheInterval);
				}
			}
			// Clears the dirty flag so later calls in this request skip the body unless a property
			// changes.
			SetClean();
            }
			}
		private string _identifier = "";
		private string _callbackresult = "";
		/// <summary>
		/// Page 1 by default. Callbacks set it from __ecmcurrentpage, and both cache read and cache
		/// write apply only on page 1.
		/// </summary>
		private int _currentPage = 1;
		private int _totalPages = 1;
		/// <summary>
		/// Returns the cache key describing the items to be fetched.
		/// </summary>
		private string GetIdentifier(){
			if(string.IsNullOrEmpty(this._identifier)) {
				// Built once per instance, from the XSLT hash, IDs, default ID, tag, flags,
				// language, whether a user is logged in, sort order, directions and markup file.
				// For example, IDs "12,15", default 0, no tag, flags false and language 1033 give
				// "listsummary_<hash>12_15_0" + "00" + "1033_0", followed by the sort and markup
				// parts, for an anonymous visitor.
				this._identifier = "listsummary_" + (EkFunctions.GetComputeHash(this.DisplayXslt)) + this.ContentIds.Replace(",", "_") + "_" + this.DefaultContentID.ToString() + MetaTag + this.GetIntFromBool(GetHtml) + this.GetIntFromBool(Random) + this.LanguageID + "_" + ((Connection.UserID() > 0) ? "1" : "0") + "_" + this.OrderBy.ToString() + "_" + this.OrderByDirection.ToString() + "_" + this.Direction.ToString() + "_" + this.MarkupLanguage;
            }
			return this._identifier;
		}
		#endregion

		#region Server Control
        
        /// <summary>
        /// Renders controls specific to display. Must call base class also to render defaults.
        /// </summary>
		protected override void Render(System.Web.UI.HtmlTextWriter writer)
		{
			// The loader, item-show and bubble scripts are emitted only for a markup-driven list
			// on a normal request. Each builds callback arguments in the form
			// pagerequest=...&__ecmid=..., which RaiseCallbackEvent parses.
			if (RunTime == true && this.Page.IsCallback == false && MarkupLanguage != "") 
			{
					string callback = Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
					// The loader puts context first, then "&", then the extra arguments, so the
					// pagerequest pair leads the string. Results go to IAjax.DisplayResult and
					// errors to IAjax.DisplayError.
					writer.Write("<script type=\"text/javascript\" language=\"javascript\"> <!-- \n function __LoadContentList" + this.ClientID + "(args,context){args=context+\"&\"+args;" + callback + ";}");
					writer.Write("function OnContentListItemShow(id,tag){__LoadContentList" + this.ClientID + "(IAjax.getArguements(),'pagerequest=showcontent&__ecmid='+id+'&control=" + this.ClientID + "&__ecmdiv='+tag);}");
					// The bubble request also sends its width and the mouse X and Y from the
					// event.
					writer.Write("function OnContentListBubble(id,width,event){__LoadContentList" + this.ClientID + "(IAjax.getArguements(),'pagerequest=bubble&__ecmid='+id+'&control=" + this.ClientID + "&bubblewidth='+width+'&X='+EBubble.EventX(event)+'&Y='+EBubble.EventY(event));} \n // --> \n </script>");
					// The hidden input is skipped when links open in a new window (_blank).
					if (this.LinkTarget != EkWebControl.ItemLinkTargets._blank) {
						writer.Write("<input type=\"hidden\" class=\"storeuserData\" id=\"__EkAjaxHidden" + this.ID + "\" name=\"__EkAjaxHidden" + this.ID + "\" value=\"\"/>");
					}
			}
			base.Render(writer);
		}
		/// <summary>
		/// The identifier parameter is not used; the key always comes from GetIdentifier.
		/// </summary>
		protected override object GetCache(string identifier) {
			if (Preview == false && _currentPage == 1) {
				CacheData clr = Cache.GetCache(GetIdentifier()) as CacheData;
				if (clr == null) {
					return null;
				}
				else {
					// A missing cookie or missing user_id leaves 0, because Convert.ToInt64 of a
					// null string is 0; a non-numeric value throws.
					long userid = 0;
					HttpCookie cookie = CommonApiBase.GetEcmCookie();
					if (cookie != null) {
						userid = Convert.ToInt64(cookie["user_id"]);
					}
					// Anonymous visitors get any entry, while logged-in users only get one not
					// marked private. Example: user_id 42 with a private entry returns null, which
					// forces a fresh read.
					if ((userid == 0) || ((userid > 0) && (clr.Private == false))) {
						return clr;
					} else {
						return null;
					}
				}
			} else {
				return null;
			}
		}
		protected override void OnInit(EventArgs e)
		{
		// DoInitFill is turned off before base.OnInit runs. Loading happens through Fill, which is
		// called from RenderContents, EkItems, ValidateItem, CreateXml and callbacks.
		this.DoInitFill = false;
		if (RunTime) {
			if (!this.Page.IsCallback) {
				// Menu CSS and scripts are registered on normal runtime requests only, not during
				// callbacks.
				this.RegisterAllDmsMenuCssAndScripts();
			}
		}
		// The bubble, user-data styles and the ajax.js include are needed only by the markup
		// path's callback scripts.
		if (RunTime && Page.IsCallback == false && MarkupLanguage != "") {
			RegisterBubbleImgPath();
			RegisterBubbleStyleTag();
			RegisterUserDataStyleTag();
			API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
		}
		base.OnInit(e);
		}
		/// <summary>
		/// Renders the contents of the control to the specified writer. This method is used primarily by control developers.
		/// </summary>
		/// <param name="writer">A System.Web.UI.HtmlTextWriter that represents the output stream to render HTML content on the client. </param>
		protected override void RenderContents(System.Web.UI.HtmlTextWriter writer)
		{
		try
		{
				// Records whether Text was blank before Fill, so ClearText runs after writing only
				// when the text was produced during this render.
				bool cleardt = false;
			if (Text.Trim() == string.Empty)
				{
					//Content not set in Design.
					cleardt = true;
				}
				this.Fill();
				// A hidden control writes only a placeholder naming its IDs and row count.
				if (!Hide)
				{
                    if (WrapMe)
                    {
                        writer.Write(Wrap(Text));
                    }
                    else
                    {
                        writer.Write(Text);
                    }
				}
				else
				{
					writer.Write(this.DesignTimeParse("ContentList[ContentIds = " + ContentIds + "] - Count: " + Count));
				}
				if (cleardt)
					this.ClearText();
				base.RenderContents(writer);						
				}
				catch(Exception Ex)
				{
					// Any failure while filling or writing replaces the output with ErrorNotice
					// and keeps the details in _Error.
					writer.Write(ErrorNotice);
					_Error = Ex.ToString();
				}
		}
		#endregion

		#region Overrides
        /// <summary>
        /// Sets the textual HTML output of the content list.
        /// </summary>
        protected override void BuildOutput()
        {
            String _displaytext = String.Empty;
            // Only a blank Text is rebuilt; text that is already set is left as is.
            if (Text.Trim() == string.Empty)
            {
				try
				{
                    // ReadAll sets _contentTemplate only when no markup file is set, so this
                    // branch is the template path; markup and XSLT output go through
                    // GetDisplayString.
                    if (_DisplayText != null && _DisplayText.ToString().Length > 0 && _contentTemplate.Length > 0)
                    {
                        Text = _DisplayText.ToString();
                        _displaytext = Text;
                    }
                    else
                    {
                        //recreate XMLDoc so user can set it.
                        if (_item2 != null && _item2.Length > 0 && XmlDoc.InnerXml == "")
                        {
                            CreateXml();
                        }
                        else if (_item2 == null || _item2.Length == 0)
                            _hasCalledCreateXml = true;

                        _displaytext = this.GetDisplayString();
                        Text = _displaytext;
                        
                    }
                    // The text is HTML-decoded once, whichever branch produced it.
                    Text = HttpUtility.HtmlDecode(Text);
                    if (RunTime)
                    {
                        // At runtime, a logged-in visitor sees "No Items" when no IDs or default
                        // ID are set, no rows exist and ek_UserMenuType is "0".
                        if (ContentIds.Length == 0 && _itemDefaultContentID == 0 && Count == 0 && (ConfigurationManager.AppSettings["ek_UserMenuType"] == "0"))
                        {
                            ApplicationAPI appAPI = new ApplicationAPI();
                            if (this.Connection.LoggedInRT())
                            {
                                Text = "No Items";
                            }
                        }
                    }
                    else
                    {
                        // At design time an empty result shows a placeholder with the IDs and row
                        // count.
                        if (_displaytext.Trim() != string.Empty)
                        {
                            Text = _displaytext;
                        }
                        else
                        {
                            Text = this.DesignTimeParse("ContentList[ContentIds = " + ContentIds + "] - Count: " + Count);
                        }
                    }
				}
				catch (WsDneException)
				{
					// A missing web service or a null reference shows the bare placeholder; any
					// other exception adds "- Error" and stores its text in _Error.
					Text = this.DesignTimeParse("ContentList[ContentIds = " + ContentIds + "]");	
				}
                catch (NullReferenceException)
                {
                    Text = this.DesignTimeParse("ContentList[ContentIds = " + ContentIds + "]");	
				}
				catch (Exception Ex)
				{
					Text = this.DesignTimeParse("ContentList[ContentIds = " + ContentIds + "] - Error");
					_Error =Ex.ToString();
				}
      
			}
        }

        /// <summary>
		/// returns the HTML output of this control (wrapped if Wrap property is set to true)..
        /// </summary>
		public override string ToString()
		{
			// Same choice as RenderContents: wrapped output when WrapMe is set.
			if (this.WrapMe == true)
			{
				return Wrap(Text);	
			}
			else
			{
				return Text;
			}
		}

        public override bool SuppressWrapperTags
        {
            get
            {
                // Always reports false; assignments still go to the base property.
                return false;
            }
            set
            {
                base.SuppressWrapperTags = value;
            }
        }
		#endregion

		#region IList Members
    [Browsable(false)]
    public bool IsSynchronized { get { return _item.Tables[0].Rows.IsSynchronized; } }
    [Browsable(false)]
    public int Count { get { return _item.Tables[0].Rows.Count; } }
    public void CopyTo(System.Array array, int index) { _item.Tables[0].Rows.CopyTo(array, index); }
    [Browsable(false)]
    public Object SyncRoot { get { return _item.Tables[0].Rows.SyncRoot; } }
                [Browsable(false)]
		public IEnumerator GetEnumerator()
		{
			// Returns the row collection's own enumerator, independent of _index.
			return _item.Tables[0].Rows.GetEnumerator();
		}
		public void Reset()
		{
			// Sets the position to row 0 rather than before it, so after Reset the first MoveNext
			// points at row 1.
			_index = 0;
		}
		[Browsable(false)]
		public object Current
		{
			get
			{
				// With no rows it returns string.Empty instead of a row.
				if (this.Count > 0) {
					return _item.Tables[0].Rows[_index];
				} else {
					return string.Empty;
				}
			}
		}
		public bool MoveNext()
		{
			_index += 1;
			// Advances first, then reports whether the new position is still inside the rows.
			return _index < _item.Tables[0].Rows.Count;
		}
		#endregion

		#region IDataSource Members
		DataSourceView IDataSource.GetView(string viewName) {
			// Ensures a load has been attempted before the view is handed to a data-bound control.
			ValidateItem();
			if (_dsv == null) {
				// Created once over _item and reused; a later cache hit replaces _item but not
				// this view.
				_dsv = new EkDataSourceView(this, this.ID, _item);
			}
			return _dsv;
		}
		ICollection IDataSource.GetViewNames() {
			// Exposes a single view named after the control's ID.
			return new System.Collections.ArrayList(1) { this.ID };
		}
		private static readonly object OnDataSourceChanged = new object();
		event EventHandler IDataSource.DataSourceChanged {
			// Handlers are kept in the control's Events list under a static key shared by all
			// instances.
			add { Events.AddHandler(OnDataSourceChanged, value); } remove { Events.RemoveHandler(OnDataSourceChanged, value); } } 
		#endregion

		#region IControl Members
		[Browsable(false)]
		public ContentItem.ContentRow this[int i]
		{
			// An index outside the rows throws from the row collection.
			get { return (ContentItem.ContentRow) _item.Tables[0].Rows[i]; }
		}
        [Browsable(false)]
        public Common.ContentBase[] EkItems
        {
            get
            {
                // Fills on first access. The result can still be null if Fill did nothing because
                // the control was not dirty.
                if (_item2 == null)
                {
                    Fill();
                }
                return _item2;
            }
        }
        #endregion

		#region IListSource Members
		/// <summary>
		/// Delegates to the table's IListSource, so binding sees the same ContentRow rows as the
		/// indexer.
		/// </summary>
		public bool ContainsListCollection {get {return ((IListSource)_item.Tables[0]).ContainsListCollection;}
		}
		public System.Collections.IList  GetList()
		{
		return ((IListSource)_item.Tables[0]).GetList();
		}
		#endregion

		#region The Callback Methods (Interface to ICallbackEventHandler)
		public string GetCallbackResult()
		{
		// Wraps the result in the editing toolbar when callbackwrap is set; the item-show and
		// bubble path clears it, so those results are returned as formatted.
		if (callbackwrap)
		{
			_callbackresult = this.Wrap(_callbackresult);
		}
		return _callbackresult;
		}
		public void RaiseCallbackEvent(string eventArgs)
		{
		_callbackresult = "";
		_postBackData = new NameValueCollection();
		// The arguments arrive as a query string. A missing __ecmcurrentpage gives page 0, which
		// turns off both cache read and cache write for this callback, and a missing __ecmid gives
		// 0.
		_postBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);
		_currentPage = Convert.ToInt32(_postBackData["__ecmcurrentpage"]);
		long id = Convert.ToInt64(_postBackData["__ecmid"]);
		string req = _postBackData["pagerequest"];
		// Forces Fill to run during this callback even if the control is clean.
		this._ExecuteFillOnCallBack = true;
		if (req == "bubble" || req == "showcontent")
		{
			Jallavik.Cms.Common.ContentBase content;
			content = this.GetContentToShow(id, LanguageID, CacheInterval);
			// Only an item with a positive ID is formatted; otherwise the result stays empty and
			// no Fill runs.
			if (!(content == null)) { if (content.Id > 0)
			{
				MarkupData md = Markup.ReadMarkup(MarkupLanguage, "ContentList", this.Page, _postBackData);
				// Markup output always includes icons, as in ReadAll.
				_IncludeIcons = true;
				if (req == "bubble")
				{
					// BubbleFormat uses the repeater's placeholder positions, with {1} and {2}
					// blank and {10} holding the raw hyperlink instead of menu HTML.
					_callbackresult = string.Format(md.BubbleFormat, new object[]{this.ServerName, "", "", content.Id, content.Language, content.Title,
					content.ContentType.ToString(), content.Teaser, content.Html, content.QuickLink, content.HyperLink, this.GetContentImage(content), this.LinkTarget.ToString(), Jallavik.Cms.Common.EkFunctions.GetItemStatusEnum(content.ContentStatus), content.FolderId, content.LastEditorLname, content.LastEditorFname,
					content.DisplayDateCreated, content.DisplayDateModified, content.Comment, content.Image, content.ImageThumbnail});
				}
				else
				{
					// The markup path is made relative to the application root and its backslashes
					// are doubled. It is sent with the URL-encoded target div, the client ID and
					// the control type as toolbar arguments.
					string mup = HttpContext.Current.Server.MapPath(MarkupLanguage).Replace(HttpContext.Current.Request.PhysicalApplicationPath, "");
					string args = "&amp;ctlupdateid=" + HttpUtility.UrlEncode(_postBackData["__ecmdiv"]) + "&amp;ctlmarkup=" + mup.Replace("\\", "\\\\") + "&amp;cltid=" + this.ClientID + "&amp;ctltype=ContentList" ;
					_callbackresult = string.Format(md.ContentFormat, this.ServerName, "", "", content.Id, content.Language, content.Title, content.ContentType.ToString(), content.Teaser, content.Html, content.QuickLink, content.HyperLink, this.GetContentImage(content), this.LinkTarget.ToString(), Jallavik.Cms.Common.EkFunctions.GetItemStatusEnum(content.ContentStatus), content.FolderId, content.LastEditorLname, content.LastEditorFname, content.DisplayDateCreated, content.DisplayDateModified, content.Comment, content.Image, content.ImageThumbnail);
					_callbackresult = WrapAjaxToolBar(_callbackresult, content, args);
				}
			    // Decoded once here, after any toolbar wrapping, before it is returned.
			    _callbackresult = HttpUtility.HtmlDecode(_callbackresult);
				callbackwrap = false;
				return;
			}
			}
		} else {
			// Any other request reloads the whole list through Fill, bypassing the dirty check.
			Fill();
		}
		} 
		#endregion
    }
}
