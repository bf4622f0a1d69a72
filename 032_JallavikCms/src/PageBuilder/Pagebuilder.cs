/*
 * Builds and serves widget-based CMS pages. An abstract ASP.NET page holds the current layout
 * (PageData), the author's edit mode and staged/published view, and the widget menus. On Init it
 * calls ClearView, which gets a PageController from PageFactory. The controller loads the layout
 * from the page model, or from the shared cache for anonymous published views, merges in
 * master-page zones, and hands the result back through View, which raises PageUpdated. Per-author
 * state is kept in Session under keys built from the page id and content language. PageFactory
 * also finds a control's enclosing WidgetHost or DropZone by walking its parents.
 */
namespace Jallavik.Cms.PageBuilder
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Xml.Serialization;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Widget;
    using Jallavik.Cms.User;
    using Jallavik.Cms.Widget.Serialization;
    using System.Web.Script.Serialization;
    using Jallavik.Cms.Content;

    /// <summary>
    /// Derived pages supply Error and Notify and may assign WidgetMenuRepeater. Everything else
    /// reads or changes the layout held in _pageData, through Pagedata, View and the controller.
    /// </summary>
    public abstract class PageBuilder : System.Web.UI.Page, Jallavik.Cms.Interfaces.PageBuilder.IPageBuilder
    {
        #region Members
        /// <summary>
        /// Optional; when it is null, RenderWidgetMenu does nothing.
        /// </summary>
        public Repeater WidgetMenuRepeater;
        /// <summary>
        /// Ordered list of the menus that are bound to the repeater, while _menuDict indexes menus
        /// by title. A menu that exists only in _menuDict is never rendered.
        /// </summary>
        private List<PageBuilderMenu> _widgetMenus = new List<PageBuilderMenu>();
        private IDictionary<string, PageBuilderMenu> _menuDict = new Dictionary<string, PageBuilderMenu>();
        private ContentBase _baseData;
        private string _theme = "";
        /// <summary>
        /// Lifetime in seconds of cached anonymous page data; 0 turns caching off in
        /// PageController.
        /// </summary>
        private double _CacheInterval = 0.0;
        private PageData _pageData;
        /// <summary>
        /// Set as a side effect of the first Pagedata read. The session keys built in Status and
        /// viewType, and PageId, all use it, so they see 0 until then.
        /// </summary>
        private long _pageID;
        private long _defaultpageID;
        /// <summary>
        /// Internal so that PageController can read the current user's UserId and UniqueId.
        /// </summary>
        internal IUser uApi = null;    
        #endregion

        #region Ctor

        /// <summary>
        /// The Init handler is attached here so ClearView runs before controls load. ClearView reads
        /// Pagedata first, which sets _pageID, before Status and viewType are read.
        /// </summary>
        public PageBuilder()
        {
            uApi = ObjectFactory.GetUser();
            Init += PageBuilder_Init;
            InitComplete += PageBuilder_InitComplete;
        }

        #endregion

        #region Abstract Methods

       
        /// <summary>
        /// Handles display of error messages
        /// </summary>
        /// <param name="message"></param>
        public abstract void Error(string message);
        /// <summary>
        /// Handles display of success messages
        /// </summary>
        /// <param name="message"></param>
        public abstract void Notify(string message);

        #endregion
        /// <summary>
        /// Builds the client script that posts back to control with command as the event argument,
        /// with validation turned off. Trailing semicolons are trimmed and exactly one is appended,
        /// so "f()" and "f();;" both become "f();" and callers can safely join several references.
        /// </summary>
        public string GetUXPostBackEventReference(System.Web.UI.Control control, string command)
        {
            String retValue = string.Empty;
            ClientScriptManager cs = Page.ClientScript;
            PostBackOptions options = new PostBackOptions(control);
            options.PerformValidation = false;
            options.Argument = command;
            options.RequiresJavaScriptProtocol = false;
            options.AutoPostBack = false;
            retValue = cs.GetPostBackEventReference(options);
            return retValue.TrimEnd(new char[]{';'}) + ";";
        

        }
        #region Public Methods


        public List<PageBuilderMenu> WidgetMenus
        {
            get { return _widgetMenus; }
            set { _widgetMenus = value; }
        }


        /// <summary>
        /// Gets a widget menu for the given title. If title doesn't exist in defined menus it creates one and returns it.
        /// </summary>
        /// <param name="title"></param>
        /// <returns></returns>
        public PageBuilderMenu GetWidgetMenu(string title)
        {
            // Lazily creates a titled menu on first request. It only lands in _menuDict, not in
            // _widgetMenus, so it shows up in the repeater only after it is passed to
            // AddWidgetMenu.
            if (!_menuDict.ContainsKey(title))
            {
                _menuDict[title] = new PageBuilderMenu();
                _menuDict[title].Title = title;
            }
            return _menuDict[title];
        }

        /// <summary>
        /// Replaces any menu with the same title: the old object is removed from the list and the
        /// new one is appended, so a replaced menu moves to the end. The repeater is re-bound on
        /// every call.
        /// </summary>
        public void AddWidgetMenu(PageBuilderMenu widgetMenu)
        {
            if (_menuDict.ContainsKey(widgetMenu.Title))
            {
                // Removes by reference. If the dictionary entry came only from GetWidgetMenu and
                // was never added, List.Remove finds nothing and returns false, which is harmless.
                _widgetMenus.Remove(_menuDict[widgetMenu.Title]);
            }
            _menuDict[widgetMenu.Title] = widgetMenu;
            _widgetMenus.Add(widgetMenu);
            RenderWidgetMenu();
        }
        #endregion
        /// <summary>
        /// Path to current .css-theme folder.
        /// </summary>
        /// <returns></returns>
        public string Theme
        {
            // Normalises the stored name into a folder path: "" gives "Themes/TrueBlue/", "Dark"
            // gives "Themes/Dark/", and "Themes/Dark/" is returned unchanged.
            get
            {
                string theme = _theme;
                if (theme == "")
                {
                    theme = "TrueBlue";
                }

                if (!theme.StartsWith("Themes/"))
                    theme = "Themes/" + theme;

                if(!theme.EndsWith("/"))
                    theme = theme+ "/";

                return theme;
            }
            set
            {

                _theme = value;
            }
        }
        public ContentBase Basedata
        {
            get { return _baseData; }
            set { _baseData = value; }
        }

        public double CacheInterval
        {
            get
            {
                return _CacheInterval;
            }
            set
            {
                // Negative values are ignored and the previous interval is kept; 0 is accepted and
                // disables caching.
                if (value >= 0.0)
                {
                    _CacheInterval = value;
                }
            }
        }

        public PageData Pagedata
        {
            // Once _pageData is set it is returned as is, and _pageID is not recomputed.
            get
            {
                if (_pageData != null)
                {
                    return _pageData;
                }

                //try to retrieve page id. if we can't, try to use the default page id (wireframe control),
                //otherwise, simply default everything to 0.
                if(!(HttpContext.Current.Request.QueryString["Pageid"] != null && long.TryParse(HttpContext.Current.Request.QueryString["Pageid"], out _pageID)))
                {
                    //Use default page id if there is one, otherwise render nothing.
                    _pageID = (DefaultPageID > 0) ? DefaultPageID : 0;
                }
                

                // Only logged-in users with IsMembershipUser == 0 can pick up a session widget
                // bag. For anyone else the result stays null, which ClearView treats as the cue to
                // load from the database.
                if (uApi.IsLoggedIn && uApi.RequestInformation.IsMembershipUser == 0)
                {
                    // Both session entries are keyed by a shared prefix followed by the page id,
                    // so each page has its own bag and dirty flag.
                    PageData sessiondata = Session[EkFunctions.EkSessionWidgetBag + _pageID] as PageData;
                    object dirtyState = Session[EkFunctions.EkSessionWidgetDirty + _pageID];

                    //keeps session state from getting out of control
                    if (_pageID != 0 &&
                        dirtyState != null &&
                        (bool)dirtyState &&
                        sessiondata != null)
                    {// get from session

                        // The session copy is used only if it matches both this page and the
                        // current content language. Otherwise, only a bag with the fixed page id
                        // -100 and language 1033 is accepted.
                        if (sessiondata.pageID == _pageID && sessiondata.languageID == uApi.RequestInformation.ContentLanguage)
                        {
                            _pageData = sessiondata;
                        }
                        else if(sessiondata.pageID == -100 && sessiondata.languageID == 1033)
                        {
                            _pageData = sessiondata;
                        }
                    }
                }

                // This can be null; the getter itself never reads the database.
                return _pageData;
            }
            set
            {
                _pageData = value;
            }
        }

        /// <summary>
        /// Used only when the query string has no parseable Pageid, so it must be set before the
        /// first Pagedata read to take effect.
        /// </summary>
        public long DefaultPageID
        {
            get
            {
                return _defaultpageID;
            }
            set
            {

                _defaultpageID = value;
            }
        }
        /// <summary>
        /// Removing the handler before adding it keeps exactly one subscription, even though
        /// AddWidgetMenu calls this once per menu. Delegate removal matches on target and method,
        /// so the new delegate instance removes the old one.
        /// </summary>
        public void RenderWidgetMenu()
        {
            if (WidgetMenuRepeater != null)
            {
                WidgetMenuRepeater.ItemDataBound -= new RepeaterItemEventHandler(repWidgetMenus_ItemDataBound);
                WidgetMenuRepeater.ItemDataBound += new RepeaterItemEventHandler(repWidgetMenus_ItemDataBound);
                WidgetMenuRepeater.DataSource = _widgetMenus;
                WidgetMenuRepeater.DataBind();
            }
        }
        private void PageBuilder_InitComplete(object sender, EventArgs e)
        {
        }

        private void PageBuilder_Init(object sender, EventArgs e)
        {
            ClearView();
        }

        /// <summary>
        /// For logged-in, non-membership users with UserId &gt; 0, the mode comes from Session,
        /// e.g. key "pageedit_42_lang_3" for page 42 in language 3. A missing value and a stored
        /// AnonViewing both become AuthorViewing, so such a user never gets AnonViewing. Everyone
        /// else always gets AnonViewing.
        /// </summary>
        public Mode Status
        {
            get
            {
                if (uApi.IsLoggedIn && uApi.RequestInformation.IsMembershipUser == 0 && uApi.RequestInformation.UserId > 0)
                {
                    if (Session["pageedit_" + _pageID + "_lang_" + uApi.RequestInformation.ContentLanguage] == null)
                    {
                        return Mode.AuthorViewing;
                    }
                    else if ((Mode)Session["pageedit_" + _pageID + "_lang_" + uApi.RequestInformation.ContentLanguage] == Mode.AnonViewing)
                    {
                        return Mode.AuthorViewing;
                    }
                    else
                    {
                        return (Mode)Session["pageedit_" + _pageID + "_lang_" + uApi.RequestInformation.ContentLanguage];
                    }

                }
                return Mode.AnonViewing;
            }
            set
            {
                // For users outside the same gate as the getter, the assignment is silently
                // dropped.
                if (uApi.IsLoggedIn && uApi.RequestInformation.IsMembershipUser == 0 && uApi.RequestInformation.UserId > 0)
                {
                    Session["pageedit_" + _pageID + "_lang_" + uApi.RequestInformation.ContentLanguage] = value;
                 }     
            }
        }

        /// <summary>
        /// Falls back to Published whenever Status is AnonViewing or nothing is stored, so
        /// anonymous visitors always get the published layout.
        /// </summary>
        public layoutVersion viewType {
            get
            {
            if (Status == Mode.AnonViewing || Session["pageview_" + _pageID + "_lang_" + uApi.RequestInformation.ContentLanguage] == null)
                {
                    return layoutVersion.Published;
                }
                  return (layoutVersion)Session["pageview_" + _pageID + "_lang_" + uApi.RequestInformation.ContentLanguage];
            }
            set
            {
                // Same user gate as Status; for other users the value is not stored.
                if (uApi.IsLoggedIn && uApi.RequestInformation.IsMembershipUser == 0 && uApi.RequestInformation.UserId > 0)
                {
                    Session["pageview_" + _pageID + "_lang_" + uApi.RequestInformation.ContentLanguage] = value;
                }

            }
        }

        /// <summary>
        /// Regroups the current widgets by DropID, then by column, and renumbers Order from 1
        /// within each group. Widgets with ColumnID -1 are grouped by ColumnGuid instead. The list
        /// is rebuilt with zones in sorted DropID order; within a zone, numeric columns come first
        /// in ascending order, then the Guid groups. Example: a column holding Orders 5, 9 and 7
        /// becomes 1, 2 and 3, in the order 5, 7, 9. Pagedata must not be null.
        /// </summary>
        public void reOrderWidgets()
        {
            SortedDictionary<string, SortedDictionary<long, List<WidgetData>>> widgetlist = new SortedDictionary<string, SortedDictionary<long, List<WidgetData>>>();
            SortedDictionary<string, SortedDictionary<System.Guid, List<WidgetData>>> placeholderwidgetlist = new SortedDictionary<string, SortedDictionary<System.Guid, List<WidgetData>>>();

            foreach (WidgetData widget in Pagedata.Widgets)
            {
                if (!(widgetlist.ContainsKey(widget.DropID)))
                {
                    widgetlist.Add(widget.DropID, new SortedDictionary<long, List<WidgetData>>());
                    // Both dictionaries always get an entry for a zone together, so the later
                    // placeholderwidgetlist[id] lookup for each key of widgetlist always succeeds.
                    placeholderwidgetlist.Add(widget.DropID, new SortedDictionary<System.Guid, List<WidgetData>>());
                }
                if (widget.ColumnID == -1)
                {   
                    if (!(placeholderwidgetlist[widget.DropID].ContainsKey(widget.ColumnGuid)))
                    {
                        placeholderwidgetlist[widget.DropID].Add(widget.ColumnGuid, new List<WidgetData>());
                    }
                    placeholderwidgetlist[widget.DropID][widget.ColumnGuid].Add(widget);
                }
                else
                {
                    if (!(widgetlist[widget.DropID].ContainsKey(widget.ColumnID)))
                    {
                      widgetlist[widget.DropID].Add(widget.ColumnID, new List<WidgetData>());
                    }
                    widgetlist[widget.DropID][widget.ColumnID].Add(widget);
                }
            }
            // Clearing is safe here because every widget is already held in one of the grouped
            // lists, and Pagedata returns the same instance on each read.
            Pagedata.Widgets.Clear();
            foreach (string id in widgetlist.Keys)
            {

                foreach (long column in widgetlist[id].Keys)
                {        
                    List<WidgetData> widget = widgetlist[id][column];
                    // List.Sort is not stable, so widgets with equal Order values may come out in
                    // either order.
                    widget.Sort(delegate(WidgetData l, WidgetData r)
                    {
                        return l.Order.CompareTo(r.Order);
                    });
                    long i = 0;
                    widget.ForEach(delegate(WidgetData w)
                    {

                        // Pre-increment makes the numbering start at 1, not 0.
                        w.Order = ++i;
                        Pagedata.Widgets.Add(w);
                    });
                }
                foreach (System.Guid columnguid in placeholderwidgetlist[id].Keys)
                {
                    List<WidgetData> widget = placeholderwidgetlist[id][columnguid];
                    widget.Sort(delegate(WidgetData l, WidgetData r)
                    {
                        return l.Order.CompareTo(r.Order);
                    });
                    long i = 0;
                    widget.ForEach(delegate(WidgetData w)
                    {

                        w.Order = ++i;
                        Pagedata.Widgets.Add(w);
                    });
                }
            }
        }
        /// <summary>
        /// Editing mode or a staged view loads the staged layout; anything else loads the published
        /// one. forceDBRead is false, so a session layout that is already present is kept.
        /// </summary>
        public void ClearView()
        {
            PageData current = Pagedata;
            if (Status == Mode.Editing || viewType == layoutVersion.Staged) {
                ClearView(layoutVersion.Staged, false);
            }
            else {
                ClearView(layoutVersion.Published, false);
            }
        }
        public void ClearView(layoutVersion preview, bool forceDBRead) {

            // The database is hit only when there is no layout yet, or when forceDBRead is true.
            // Show pushes the result back through View, which already raises PageUpdated, so a
            // load here raises the event twice: once from View and once below.
            if (Pagedata == null || forceDBRead) {

                PageFactory.GetController(this).Show(_pageID, (preview == layoutVersion.Staged) ? true: false);
            }
           if (PageUpdated != null) {
                PageUpdated(this, new EventArgs());
            }
        }

        /// <summary>
        /// Replaces the layout and notifies subscribers. PageController calls this after every
        /// successful load or change.
        /// </summary>
        public void View(PageData newview) {
            Pagedata = newview;
             if (PageUpdated != null) {
                PageUpdated(this, new EventArgs());
            }
        }
        
        /// <summary>
        /// Each outer repeater item must contain a Repeater with ID "repWidgetMenuItems"; it is
        /// bound to that menu's Items.
        /// </summary>
        void repWidgetMenus_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            PageBuilderMenu widgetMenu = e.Item.DataItem as PageBuilderMenu;
            Repeater repWidgetMenuItems = e.Item.FindControl("repWidgetMenuItems") as Repeater;
            // This handler is attached on every data bind of the outer item, and the outer handler
            // is attached once per repeater by RenderWidgetMenu.
            repWidgetMenuItems.ItemDataBound += new RepeaterItemEventHandler(repWidgetMenuItems_ItemDataBound);
            repWidgetMenuItems.DataSource = widgetMenu.Items;
            repWidgetMenuItems.DataBind();
        }

        /// <summary>
        /// Each inner item must contain a LinkButton with ID "lbBtn". Its text and tooltip come
        /// from the menu item, and Click is wired to the item's Callback.
        /// </summary>
        void repWidgetMenuItems_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            PageBuilderMenuItem menuItem = e.Item.DataItem as PageBuilderMenuItem;
            LinkButton linkBtn = e.Item.FindControl("lbBtn") as LinkButton;
            linkBtn.Text = menuItem.Title;
            linkBtn.Click += menuItem.Callback;
            linkBtn.ToolTip = menuItem.ToolTip;
        }

        public event System.EventHandler PageUpdated;

        /// <summary>
        /// Reads 0 until Pagedata has been evaluated at least once in this request.
        /// </summary>
        public long PageId
        {
            get
            {
                return _pageID;
            }
          
        }

      
    }

    #region [ Page Factory ]
    /// <summary>
    /// Mediates between a PageBuilder and the IPageModel. Each successful change or load stores the
    /// resulting layout in _currentView and pushes it to the page through UpdateView. A failed call
    /// leaves the page's layout untouched.
    /// </summary>
    public class PageController : IPageController
    {
        #region Members

        private IPageModel _dataModel;
        private PageBuilder _page;
        private PageData _currentView;
        #endregion

        #region Ctor

        public PageController(PageBuilder page)
        {
            _page = page;
            _dataModel = PageFactory.GetModel();     
        }
        #endregion

        #region Public Methods
 
        public void UpdateView()
        {
            _page.View(_currentView);
        }
        /// <summary>
        /// Passes an empty string as the model's final argument and does not update the view.
        /// </summary>
        public bool Create(string title, long folderid, string aliasname, int languageid, long wireframeid, string metaInfoXml, string summary, out PageData pageinfo, bool isAllowToSearch)
        {
            return _dataModel.Create(title, folderid, aliasname, languageid,  wireframeid, metaInfoXml, summary, out pageinfo, isAllowToSearch, "");
        }

        /// <summary>
        /// CleanLayout runs first, so zones owned by the master (or, on a master page, the
        /// non-master zones) are never saved.
        /// </summary>
        public bool Save(PageData pageinfo)
        {
            pageinfo = CleanLayout(pageinfo);
            if (_dataModel.Save(pageinfo))
            {
                _currentView = pageinfo;
                UpdateView();
                return true;

            }
            return false;
        }

        public bool CheckIn(PageData pageinfo)
        {
            if (_dataModel.CheckIn(pageinfo))
            {
                _currentView = pageinfo;
                UpdateView();
                return true;

            }
            return false;
        }

        public bool CheckOut(PageData pageinfo)
        {
            if (_dataModel.CheckOut(pageinfo))
            {
                _currentView = pageinfo;
                UpdateView();
                return true;
            }
            return false;
        }

        public bool Revert(PageData pageinfo)
        {
            if (_dataModel.Revert(pageinfo))
            {
                _currentView = pageinfo;
                UpdateView();
                return true;
            }
            return false;
        }

        /// <summary>
        /// After a successful publish with caching on, the page is re-read in non-preview mode and
        /// both cache entries are overwritten with clones. Anonymous visitors then get the
        /// published version without waiting for the old entries to expire.
        /// </summary>
        public bool Publish(PageData pageinfo)
        {
            pageinfo = CleanLayout(pageinfo);
            if (_dataModel.Publish(pageinfo))
            {
                if (_page.CacheInterval > 0.0) {

                    PageData staged = null;
                    ContentBase basedata = null;

                    Get(pageinfo.pageID, out staged, out basedata, false);

                    // Only the page data is checked for null; basedata is cloned as returned.
                    if (staged != null)
                    {
                        PutCache(getUniqueID(pageinfo.pageID) + "_basedata", CloneContentBase(basedata));
                        PutCache(getUniqueID(pageinfo.pageID) + "_pagedata", staged.Clone());
                    }
                }
                _currentView = pageinfo;
                UpdateView();
                return true;

            }
            return false;
        }

        /// <summary>
        /// Loads the page and, if it has a master (masterID &gt; 0), appends the master's master
        /// zones and the master widgets whose DropID matches one of those zones. Unlike the
        /// four-argument overload, it does not first remove the page's own copies of those zones.
        /// </summary>
        public bool Get(long id, out PageData pageinfo, bool preview)
        {

            if (_dataModel.Get(id, out pageinfo, preview)) {
                if (pageinfo.masterID > 0) {
                    PageData masterpagedata = null;
                    if (_dataModel.Get(pageinfo.masterID, out masterpagedata, preview)) {
                        List<DropZoneData> masterlist = masterpagedata.Zones.FindAll(delegate(DropZoneData d) { return (d.isMasterZone); });
                        List<WidgetData> additionallist = masterpagedata.Widgets.FindAll(delegate(WidgetData w) { return masterlist.Exists(delegate(DropZoneData dz) { return (dz.DropZoneID == w.DropID);});});
                        pageinfo.Widgets.AddRange(additionallist);
                        pageinfo.Zones.AddRange(masterlist);
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// When the first read reports failure for an existing page that is checked out
        /// (ContentStatus "O") and the request has a logged-in user, the page is re-read as a
        /// preview. Then the master's shared zones and widgets are merged in place of the page's
        /// own copies of them.
        /// </summary>
        public bool Get(long id, out PageData pageinfo, out ContentBase contentdata, bool preview)
        {
            if (!_dataModel.Get(id, out pageinfo, out contentdata, preview)) {
               
                if (pageinfo.pageID > 0 && contentdata.ContentStatus == "O" && _page.uApi.RequestInformation.UserId > 0) {

                    if (!_dataModel.Get(id, out pageinfo, out contentdata, true)) {
                        return false;
                    }

                    //page is checked out, show checked out version to author, staged to visitors
                    if (contentdata.UserId != _page.uApi.RequestInformation.UserId) {
                        _dataModel.Get(id, out pageinfo, out contentdata, preview);
                    }
                }
            }
            if (pageinfo.masterID > 0) {
                PageData masterpagedata = null;
                if (_dataModel.Get(pageinfo.masterID, out masterpagedata, preview))
                {
                    List<DropZoneData> masterlist = masterpagedata.Zones.FindAll(delegate(DropZoneData d) { return (d.isMasterZone); });

                    // The master zone ids drive both the filtering below and MasterZonesIDList,
                    // which records which zones came from the master.
                    List<string> masterzoneslist = new List<string>();
                    masterzoneslist.AddRange(masterlist.ConvertAll(delegate(DropZoneData dz) { return dz.DropZoneID; }));

                    pageinfo.MasterZonesIDList = masterzoneslist;

                    List<WidgetData> additionallist = masterpagedata.Widgets.FindAll(delegate(WidgetData w) { return masterzoneslist.Contains(w.DropID); });

                    // Removing before adding keeps each master zone id only once. Example: with
                    // master zones "header" and "footer", a page holding widgets in "header" and
                    // "body" keeps its "body" widgets and gains the master's "header" and "footer"
                    // widgets.
                    pageinfo.Widgets.RemoveAll(delegate(WidgetData w) { return masterzoneslist.Contains(w.DropID); });
                    pageinfo.Zones.RemoveAll(delegate(DropZoneData d) { return masterzoneslist.Contains(d.DropZoneID); });

                    pageinfo.Widgets.AddRange(additionallist);
                    pageinfo.Zones.AddRange(masterlist);
                }
            }
            else {
                return true;
            }

            return false;
        }

        /// <summary>
        /// On success, the page is shown an empty PageData whose Widgets list is empty rather than
        /// null.
        /// </summary>
        public bool Delete(PageData pageinfo)
        {
            if (_dataModel.Delete(pageinfo))
            {
                pageinfo = new PageData();
                pageinfo.Widgets = new List<WidgetData>();
                _currentView = pageinfo;
                UpdateView();
                return true;

            }
            return false;
        }
               
        /// <summary>
        /// Delegates to the model; the current view is not changed.
        /// </summary>
        public bool Copy(PageData input, long folderid, string aliasname, int languageid,  long wireframeid, string metaInfoXml, string summary, out PageData output, bool isAllowToSearch)
        {
           
            return _dataModel.Copy(input, folderid, aliasname, languageid, wireframeid, metaInfoXml, summary, out output, isAllowToSearch);
        }

        /// <summary>
        /// Main load path. The cache is used only when CacheInterval &gt; 0, the request is
        /// anonymous (UserId and UniqueId both 0), the view is Published and this is not a preview.
        /// Objects are cloned both on the way in and on the way out, so changes made during a
        /// request (reOrderWidgets, CleanLayout) never touch the shared cached copy. If _dataModel
        /// is null, nothing is loaded and no update is raised.
        /// </summary>
        public void Show(long id, bool preview)
        {
            PageData pageData = null;
            ContentBase baseData = null;
            if (_dataModel != null)
            {
                //try get from cache if cache interval is provided, user is anonymous, viewType is published and not just a preview.
                if (_page.CacheInterval > 0.0 && _page.uApi.RequestInformation.UserId == 0 && _page.uApi.RequestInformation.UniqueId == 0 && _page.viewType == layoutVersion.Published && preview == false)
                {
                    //if this throws something, don't worry about it, we need to retrieve it from
                    //db anyway.
                    try
                    {
                        // Base data and page data are cached under separate keys, so one can be
                        // present without the other. A missing page data entry sends the request
                        // to the database, which then also replaces baseData.
                        ContentBase cbase = (ContentBase)GetCache(getUniqueID(id) + "_basedata");
                        if (cbase != null)
                        {
                            baseData = CloneContentBase(cbase);
                        }
                        PageData pagedata = (PageData)GetCache(getUniqueID(id) + "_pagedata");
                        if (pagedata != null)
                        {
                            pageData = pagedata.Clone();
                        }
                    }
                    catch (Exception) { 
                        // Any cast or clone failure ends up on the database path below.
                        pageData = null;
                    }
                }

                //if pagedata is not in cache, retrieve from db and attempt to cache it.
                if (pageData == null)
                {
                    // The out parameters overwrite baseData even if the cache already supplied it.
                    Get(id, out pageData, out baseData, preview);

                    // The same cache condition is checked again, so only anonymous published
                    // non-preview loads are stored.
                    if (_page.CacheInterval > 0.0 && _page.uApi.RequestInformation.UserId == 0 && _page.uApi.RequestInformation.UniqueId == 0 && _page.viewType == layoutVersion.Published && preview == false) {
                        //do not cache object if it is null
                        if (pageData != null)
                        {
                            try
                            {
                                //cache a clone of the pagedata
                                PageData copy = pageData.Clone();
                                if (copy != null)
                                {
                                    PutCache(getUniqueID(id) + "_pagedata", copy);                                 
                                }
                            }
                            //try/catch just in case something gets corrupted at the last second.
                            catch (Exception) { }
                        }

                        if (baseData != null)
                        {
                            try
                            {
                                ContentBase copy = CloneContentBase(baseData);
                                if (copy != null)
                                {
                                    PutCache(getUniqueID(id) + "_basedata", copy);
                                }
                            }
                            //try/catch just in case something gets corrupted at the last second.
                            catch (Exception) { }
                        }
                    };//end of caching
                }               
                 // This can be null if nothing was loaded; the page then receives a null layout
                 // through View.
                 _currentView = pageData;
                _page.Basedata = baseData;
                 
                UpdateView();
            }


        }

        /// <summary>
        /// Finds the first widget in this controller's current view whose DropID matches. It
        /// returns false when no view has been set on this instance or when nothing matches.
        /// </summary>
        public bool myWidget(string DropID, out WidgetData widgetinfo)
        {
            widgetinfo = null;

            if (_currentView != null && _currentView.Widgets != null)
            {
                widgetinfo = _currentView.Widgets.Find(delegate(WidgetData w) { return w.DropID == DropID; });
            }

            if (widgetinfo != null) {
                return true;
            }
            return false;
        }
        #endregion


        #region Private Methods
        /// <summary>
        /// Deep copy by a serialize/deserialize round trip through a string, so the copy and the
        /// original share no object references.
        /// </summary>
        private ContentBase CloneContentBase(ContentBase orig)
        {
            string serializedPageData = PBXmlSerializer.SerializeObject<ContentBase>(orig);
          
            return PBXmlSerializer.DeserializeObject<ContentBase>(serializedPageData);
        }     
        /// <summary>
        /// Callers cast the result and treat null as a cache miss.
        /// </summary>
        private object GetCache(string identifier)
        {
            object cacheobj = null;
            cacheobj = Jallavik.Cms.Context.Cache.Get(identifier);
            return cacheobj;

        }

        /// <summary>
        /// Checks the interval again, so a zero interval never writes to the cache. The expiry is
        /// CacheInterval seconds: 30.0 gives 30 seconds.
        /// </summary>
        private void PutCache(string identifier, object cacheitem)
        {
            if (_page.CacheInterval > 0.0)
            {
                Jallavik.Cms.Context.Cache.Put(identifier, cacheitem, new TimeSpan().Add(TimeSpan.FromSeconds(_page.CacheInterval)));
            }

        }

        /// <summary>
        /// The key includes the page id and the model's current content language, so each language
        /// version is cached separately. For example, page 42 in language 3 gives
        /// "pagebuilder_42_language_3", to which callers append "_pagedata" or "_basedata".
        /// </summary>
        private string getUniqueID(long pageid)
        {
            return ("pagebuilder_" + pageid.ToString() + "_language_" + _dataModel.RequestInformation.ContentLanguage.ToString());
        }
        #endregion

        #region Private

        /// <summary>
        /// Prepares a layout for saving by keeping only the zones this page owns. A page with a
        /// master loses its master zones and the widgets in them, which Get merges back on load. A
        /// page whose content subtype is PageBuilderMasterData instead loses its non-master zones.
        /// Any other page is returned unchanged. The instance is changed in place and returned.
        /// </summary>
        private PageData CleanLayout(PageData pagedata)
        {
            if (pagedata.masterID > 0)
            {
                List<DropZoneData> dzlist = pagedata.Zones.FindAll(delegate(DropZoneData dz) { return (dz.isMasterZone); });

                pagedata.Widgets.RemoveAll(delegate(WidgetData w) { return dzlist.Exists(delegate(DropZoneData dz) { return (dz.DropZoneID == w.DropID); }); });

                foreach (DropZoneData dz in dzlist) {
                    pagedata.Zones.Remove(dz);
                }

                return pagedata;
            }
            else {
                // A content lookup that throws is swallowed, and the page is then treated as an
                // ordinary page and left unchanged.
                IContentManager newContentEntityApi = ObjectFactory.GetContent();
                ContentData pageContent = null;
                try
                {
                    pageContent = newContentEntityApi.GetItem(pagedata.pageID, false);
                }
                catch (Exception) { }
                if (pageContent != null && pageContent.SubType == Common.EkEnumeration.CMSContentSubtype.PageBuilderMasterData )
                {
                    List<DropZoneData> dzlist = pagedata.Zones.FindAll(delegate(DropZoneData dz) { return (dz.isMasterZone == false); });

                    pagedata.Widgets.RemoveAll(delegate(WidgetData w) { return dzlist.Exists(delegate(DropZoneData dz) { return (dz.DropZoneID == w.DropID); }); });

                    foreach (DropZoneData dz in dzlist)
                    {
                        pagedata.Zones.Remove(dz);
                    }

                    return pagedata;
                }
                else{ return pagedata; }
            }
         
        }
        #endregion

    }

    /// <summary>
    /// Static creation and lookup helpers shared by the page and by widget controls.
    /// </summary>
    public class PageFactory
    {
        public static IPageModel GetModel()
        {
            return ObjectFactory.GetPageModel();
        }
        /// <summary>
        /// A new controller is created on every call, so no _currentView is shared between calls.
        /// </summary>
        public static IPageController GetController(PageBuilder page)
        {
            return new PageController( page);
        }
        /// <summary>
        /// Walks up the Parent chain starting at obj itself and returns the first WidgetHost found.
        /// It returns null when the top of the tree is reached without one, or when obj is null.
        /// </summary>
        public static WidgetHost GetHost(UserControl obj) {
            Control control = obj;
            while (!(control is WidgetHost))
            {
                if (control == null) {
                    return null;
                }
                control = control.Parent;
            }
            return control as WidgetHost;
        }
        /// <summary>
        /// Same parent walk as GetHost, but it stops at the nearest DropZone.
        /// </summary>
        public static DropZone GetDropZone(UserControl obj)
        {
            Control control = obj;
            while (!(control is DropZone))
            {
                if (control == null) {
                    return null;
                }
                control = control.Parent;
            }
            return control as DropZone;
        }
    }
    #endregion
}
