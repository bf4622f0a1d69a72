/*
 * Hosts one page-builder widget inside a drop zone: it finds the widget's stored record in the
 * page's data, loads the widget's user control from the Widgets folder, and moves values between
 * that record and the control's properties. The record is found by matching the enclosing drop
 * zone's ID, ColumnID, ColumnGuid and SortOrder, so these must be set before any member that reads
 * PBWidgetInfo. On load, properties marked as global data take values from the widget type's XML
 * settings. Properties marked as data members take values from the instance's stored settings, an
 * older plain XML layout, or attribute defaults. Saving reflects the data members back into a
 * serialized list stored on the record, while the host also manages child columns nested under the
 * widget and forwards edit, minimize, maximize, load, create and close requests to whichever
 * handlers the widget subscribed.
 */
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Interfaces.Context;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using System.Web;
using System.Web.Caching;
using System.Web.UI;
using System.Web.UI.WebControls;	
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using Jallavik.Cms.Widget;
using Jallavik.Cms.Widget.Serialization;
using Newtonsoft.Json;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.PageBuilder
{
    /// <summary>
    /// Most members cast Page to PageBuilder, so the host only works on a PageBuilder page, and
    /// ZoneID depends on the host sitting inside a drop zone in the control tree.
    /// </summary>
    public class WidgetHost : UserControl, IWidgetHost
    {
        static IWidgetTypeModel _widgetTypeModel;

        /// <summary>
        /// The field is static, so one widget type model is shared by every host in the process;
        /// the getter creates it through ObjectFactory on first access and reuses it afterwards.
        /// </summary>
        static IWidgetTypeModel widgetTypeModel

        {

                get

                {

                    if (_widgetTypeModel == null)

                    {

                        _widgetTypeModel = ObjectFactory.GetWidgetTypeModel();

                    }

                    return _widgetTypeModel;


                }

        }

        static IWidgetModel _widgetModel;

        /// <summary>
        /// Same lazy, process-wide pattern as widgetTypeModel, for the widget model.
        /// </summary>
        static IWidgetModel widgetModel

        {

                get

                {

                    if (_widgetModel == null)

                    {

                        _widgetModel = ObjectFactory.GetWidgetModel();
                    }

                    return _widgetModel;
                }


        }

        string title;

        /// <summary>
        /// Defaults are no expansion and an empty help file until a widget sets them.
        /// </summary>
        private Expandable _expandOptions = Expandable.DontExpand;
        private string _helpfile = "";
        /// <summary>
        /// Menu items a widget adds here are handed to the page in OnLoad; an empty menu is never
        /// registered.
        /// </summary>
        private PageBuilderMenu _menu = new PageBuilderMenu();
        public PageBuilderMenu Menu
        {
            get { return _menu; }
            set { _menu = value; }
        }

        /// <summary>
        /// Recomputed on every read by walking up the parent chain to the nearest DropZone and
        /// returning its ID; if the walk reaches the top without one, the result is an empty
        /// string, which then matches only a record whose DropID is also empty.
        /// </summary>
        public string ZoneID 
        {
            get
            {
                Control c = this;
                while (!(c is DropZone) && c.Parent != null)
                {
                    c = c.Parent;
                }

                if (!(c is DropZone))
                {
                    return "";
                }

                return c.ID;
            }
        }

	    /// <summary>
	    /// ColumnID, ColumnGuid and SortOrder are plain stored values, but together with ZoneID
	    /// they form the lookup key for this widget's record, so changing one makes PBWidgetInfo
	    /// point to a different record or to none.
	    /// </summary>
	    long _columnid;
        public long ColumnID
        {

		      get { return _columnid;}
		      set { _columnid= value;}	
	    }

        Guid _columnGuid;

        public Guid ColumnGuid
        {

		    get { return _columnGuid;}
		    set { _columnGuid= value;}	
	    }

        long _sortorder;
        public long SortOrder
        {

		      get { return _sortorder;}
		      set { _sortorder= value;}	
	    }

        /// <summary>
        /// Set only by LoadWidget and stays null until a matching record was found and its control
        /// loaded; the data-member load and save methods do nothing while it is null.
        /// </summary>
        UserControl _InternalWidget;

	    public UserControl InternalWidget
        {
            get {return _InternalWidget;}

	}

        /// <summary>
        /// Resolves the hosting DropZone control through PageFactory on every access; used for
        /// view-state updates and deletes, unlike the DropZone property below, which returns the
        /// zone's data record.
        /// </summary>
        private DropZone _dropZone
        {
            get { return PageFactory.GetDropZone(this);}
        }

        /// <summary>
        /// The menu is added to the page before base.OnLoad runs, so handlers of the Load event
        /// already find it registered.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {

            if (this._menu.Items.Count > 0)
            {
                ((PageBuilder)this.Page).AddWidgetMenu(this._menu);
            }

            base.OnLoad(e);


            
        }



        /// <summary>
        /// Builds the control path as application path + "/Widgets/" + ControlURL, e.g.
        /// ApplicationPath "/cms" and ControlURL "News/List.ascx" give
        /// "/cms/Widgets/News/List.ascx", then fills the control's properties; with no matching
        /// record nothing is loaded.
        /// </summary>
        protected void LoadWidget()
        {
            try
            {
                WidgetData WidgetDetails = this.PBWidgetInfo;

                if (WidgetDetails != null)
                {
                    this._InternalWidget = (UserControl)this.LoadControl(HttpContext.Current.Request.ApplicationPath + "/Widgets/" + WidgetDetails.ControlURL);
                    this.LoadWidgetDataMembers();
                }
            }

            catch (Exception ex)
            {
                // Any failure is rethrown with the record's fields in the message and the original
                // exception as inner exception, so the log shows which record failed to load.
                throw new Exception(String.Format("PBWidgetInfo = {{ Guid: {0}, ColumnID: {1}, ControlURL: {2}, DropID: {3}, ID: {4}, Minimized: {5}, Order: {6}, Settings: {7} }}",

                    PBWidgetInfo.ColumnGuid,
                    PBWidgetInfo.ColumnID,
                    PBWidgetInfo.ControlURL,
                    PBWidgetInfo.DropID,
                    PBWidgetInfo.ID,
                    PBWidgetInfo.Minimized,
                    PBWidgetInfo.Order,
                    PBWidgetInfo.Settings),

                    ex);
            }
        }

        /// <summary>
        /// Replaces the record's whole settings string: the record is fetched once, removed from
        /// the page's widget list, updated, added back, and then the hosting drop zone is told to
        /// update its view state.
        /// </summary>
        private void SaveSetting(string settings)
        {

            WidgetData WidgetDetails = this.PBWidgetInfo;
			((PageBuilder)this.Page).Pagedata.Widgets.Remove(WidgetDetails);
            WidgetDetails.Settings = settings;
            ((PageBuilder)this.Page).Pagedata.Widgets.Add(WidgetDetails);
            this._dropZone.UpdateViewState();
        }

        /// <summary>
        /// Writes one key into the record's KeyValues in place; unlike the other overload it
        /// touches neither the widget list nor the drop zone's view state.
        /// </summary>
        private void SaveSetting(string key, string value)
        {
            (this.PBWidgetInfo.KeyValues)[key] = value;
        }

        /// <summary>
        /// Looks the record up afresh on each read: the first widget whose DropID, ColumnID,
        /// ColumnGuid and Order equal ZoneID, ColumnID, ColumnGuid and SortOrder, or null when none
        /// matches.
        /// </summary>
        public WidgetData PBWidgetInfo
        {
            get {
                return ((PageBuilder)this.Page).Pagedata.Widgets.Find
                (
                    delegate(WidgetData w) 
                    {
                        return (w.DropID == this.ZoneID && w.ColumnID == this.ColumnID && w.ColumnGuid == this._columnGuid && w.Order == this.SortOrder);
                    }
                );
            }
        }

        /// <summary>
        /// Caches the zone data record after the first non-null lookup; a null result is looked up
        /// again on the next access.
        /// </summary>
        private DropZoneData _dz;

        /// <summary>
        /// Finds the zone record whose DropZoneID equals this widget record's DropID; once cached
        /// it is not refreshed, even if the record's DropID changes.
        /// </summary>
        private DropZoneData DropZone
        {
            get
            {
                if (_dz == null)
                {
                    _dz = ((PageBuilder)this.Page).Pagedata.Zones.Find(
                        delegate(DropZoneData d)
                        {
                            return (d.DropZoneID == this.PBWidgetInfo.DropID);
                        }
                        );
                }

                return _dz;

            }
        }

        /// <summary>
        /// Creates a hidden column with a fresh Guid, full width (100 percent) and columnID -1.
        /// </summary>
        private ColumnData CreateColumn()
        {
            return CreateColumn(Guid.NewGuid());
        }

        /// <summary>
        /// Same column shape but with the caller's Guid, which AddColumn(Guid) uses to recreate a
        /// column under a known Guid.
        /// </summary>
        private ColumnData CreateColumn(Guid guid)
        {

            return new ColumnData
            {
                columnID = -1,
                Display = false,
                Guid = guid,
                unit = Units.percent,
                width = 100
            };
        }

        /// <summary>
        /// The new column is appended to the zone's column list but inserted into this widget's
        /// child list at index, so only the child list reflects the position; the new Guid is
        /// returned to the caller.
        /// </summary>
        public Guid InsertColumn(int index)
        {
            ColumnData childColumn = CreateColumn();
            DropZone.Columns.Add(childColumn);
            PBWidgetInfo.ChildColumns.Insert(index, childColumn);
            return childColumn.Guid;
        }

        /// <summary>
        /// Like InsertColumn, but appends to the child list as well.
        /// </summary>
        public Guid AddColumn()
        {
            ColumnData childColumn = CreateColumn();
            DropZone.Columns.Add(childColumn);
            PBWidgetInfo.ChildColumns.Add(childColumn);
            return childColumn.Guid;
        }

        /// <summary>
        /// Reuses the given Guid instead of a fresh one and returns nothing, since the caller
        /// already holds it.
        /// </summary>
        public void AddColumn(Guid guid)
        {
            ColumnData childColumn = CreateColumn(guid);
            DropZone.Columns.Add(childColumn);
            PBWidgetInfo.ChildColumns.Add(childColumn);
        }

        /// <summary>
        /// Removes every column with the Guid from both the widget's child list and the zone's
        /// list; a Guid that matches nothing leaves both unchanged.
        /// </summary>
        public void RemoveColumn(Guid guid)
        {
            PBWidgetInfo.ChildColumns.RemoveAll(delegate
            (ColumnDataSerialize c)
            {
                return (c.Guid == guid);
            });

            DropZone.Columns.RemoveAll(delegate
            (ColumnDataSerialize c)
            {
                return (c.Guid == guid);
            });
        }

        /// <summary>
        /// True when at least one of this widget's child columns has the Guid; the zone's list is
        /// not consulted.
        /// </summary>
        public bool ContainsColumn(Guid guid)
        {
            return PBWidgetInfo.ChildColumns.FindAll(delegate
            (ColumnDataSerialize c)
            {
                return (c.Guid == guid);
            }).Count > 0;
        }

        /// <summary>
        /// Converts the widget's serializable child-column list through ColumnData's converter.
        /// </summary>
        public List<ColumnData> GetColumns()
        {
            return ColumnData.ConvertFromColumnDataSerializeList(PBWidgetInfo.ChildColumns);
        }

        /// <summary>
        /// Same four-part lookup as PBWidgetInfo.
        /// </summary>
        public WidgetData WidgetInfo
        {
            get
            {
                return ((PageBuilder)this.Page).Pagedata.Widgets.Find
                (
                    delegate(WidgetData w)
                    {
                        return (w.DropID == this.ZoneID && w.ColumnID == this.ColumnID && w.ColumnGuid == this._columnGuid && w.Order == this.SortOrder);
                    }
                );
            }
        }

        /// <summary>
        /// Returns the record's settings string, or an empty string when no record matches; OnEdit
        /// passes this value to the edit handlers.
        /// </summary>
        private string mySettings()
        {
            var _widgetData = PBWidgetInfo;
            if(_widgetData == null){return "";}
            return _widgetData.Settings;
        }

        public string Title
        {
            get {return this.title;}
            set {this.title = value;}
        }

        /// <summary>
        /// Editable only in Editing mode, and even then not when the page has a master (masterID
        /// above 0) whose zone list contains this widget's zone; e.g. with masterID 5 and
        /// MasterZonesIDList holding this zone's ID the result is false.
        /// </summary>
        public bool IsEditable
        {
            get
            {
                PageBuilder _page = this.Page as PageBuilder; 
				if (_page.Status == Mode.Editing)
				{
                    if(_page.Pagedata.masterID > 0 && _page.Pagedata.MasterZonesIDList != null && _page.Pagedata.MasterZonesIDList.Contains(this.DropZone.DropZoneID))
                    {
                        return false;
                    }
                    else return true;
				}
                else return false;
            }
        }

        public Expandable ExpandOptions
        {
            get { return _expandOptions; }
            set { _expandOptions = value; }

        }

        public string HelpFile
        {
            get { return _helpfile; }
            set { _helpfile = value; }
        }

        /// <summary>
        /// Save(settings) replaces the stored settings string, while Save(key, value) sets one
        /// entry in KeyValues.
        /// </summary>
        public void Save(string settings) {SaveSetting(settings);}
        public void Save(string key, string value) {SaveSetting(key, value);}

        /// <summary>
        /// Builds the drop info from the same four values that locate this widget's record and
        /// hands it to the hosting drop zone's DeleteWidget.
        /// </summary>
        public void Delete()
        {
            IWidgetDropInfo _widget = new WidgetDropInfo();

            _widget.ColumnID = this.ColumnID;
            _widget.dropZoneID = this.ZoneID;
            _widget.OrderID = this.SortOrder;
            _widget.columnGuid = this._columnGuid;
            this._dropZone.DeleteWidget(_widget);
        }

        /// <summary>
        /// Looks up the widget type by the record's ID and, when found, applies its global settings
        /// and the record's own settings to the loaded control; nothing happens if the control was
        /// not loaded or the type is unknown.
        /// </summary>
        public void LoadWidgetDataMembers()
        {
                if (this._InternalWidget != null)
                {
                    WidgetTypeData widget = null;
                    
                    if(widgetTypeModel.FindByID(PBWidgetInfo.ID, out widget))
                    {                    
                            this.PopulateWidgetProperties(ref _InternalWidget, ref widget, PBWidgetInfo.Settings);
                    }
                    
                }
        }

        /// <summary>
        /// SaveWidgetProperties returns true in every path, so a loaded control always triggers a
        /// save of the serialized list, even when that list is empty.
        /// </summary>
        public void SaveWidgetDataMembers()
        {
            if (this._InternalWidget != null)
            {
                List<dataStore> _settings = new List<dataStore>();
                if (this.SaveWidgetProperties(ref _InternalWidget, out _settings))
                {
                    this.Save(dataStore.Serialize(_settings));
                }
            }
        }

        /// <summary>
        /// Edit counts as supported only when at least one handler is subscribed; minimize,
        /// maximize and close follow the same rule.
        /// </summary>
        public bool EditSupported()
        {
            return this.HostEdit != null;
        }

        /// <summary>
        /// Is UX enabled and permitted on the current template and for the current device? 
        /// </summary>
        public bool IsUxEnabled
        {
            // A new context service is created on every read, and both checks must pass: toolbar
            // enabled for the template and the device reported as HTML5.
            get
            {
                bool isUxEnabled = false;
                ICmsContextService service = ServiceFactory.CreateCmsContextService();
                if (service.IsToolbarEnabledForTemplate && service.IsDeviceHTML5)
                {
                    isUxEnabled = true;
                }

                return isUxEnabled;
            }
        }
        /// <summary>
        /// Raises Edit with the current settings string; when UX is not enabled it also registers a
        /// script that calls the client function destroyResizables after 500 ms. With no handlers
        /// neither happens.
        /// </summary>
        public virtual void OnEdit() 
        {
            if (this.HostEdit != null)
            {
                this.HostEdit(this.mySettings());

                if (!this.IsUxEnabled)
                {
                    JavaScriptResolver.RegisterJavaScriptBlock(this, "setTimeout(function() {Jallavik.PageBuilder.WidgetHost.destroyResizables();}, 500);", true);
                }
            }
        }

        /// <summary>
        /// Each public event below forwards add and remove to a private event, so the host can test
        /// for subscribers and raise the event itself.
        /// </summary>
        private event EditDelegate HostEdit;

        public event EditDelegate Edit
        {
            add { this.HostEdit += value; }
            remove { this.HostEdit -= value; }
        }

        public bool MinimizeSupported()
        {
            return this.HostMinimize != null;
        }

        /// <summary>
        /// Raises Minimize only when handlers are subscribed; OnMaximize, OnLoad, OnCreate and
        /// OnClose behave the same way.
        /// </summary>
        public void OnMinimize() 
        {
            if(this.HostMinimize != null)
                this.HostMinimize();
        }

        private event MinimizeDelegate HostMinimize;

        public event MinimizeDelegate Minimize
        {
            add { this.HostMinimize += value; }
            remove { this.HostMinimize -= value; }
        }

        public bool MaximizeSupported()
        {
            return this.HostMaximize != null;
        }

        public void OnMaximize() 
        {
            if(this.HostMaximize != null)
                this.HostMaximize();
        }

        private event MaximizeDelegate HostMaximize;

        public event MaximizeDelegate Maximize
        {
            add { this.HostMaximize += value; }
            remove { this.HostMaximize -= value; }
        }

        /// <summary>
        /// Parameterless overload, separate from the OnLoad(EventArgs) override above; it raises
        /// only the IWidgetHost Load event.
        /// </summary>
        public void OnLoad() 
        {
            if(this.HostLoad != null)
                this.HostLoad();
        }

        private event LoadDelegate HostLoad;

        /// <summary>
        /// Implemented explicitly so it does not collide with the Load event inherited from
        /// Control; widgets reach it only through an IWidgetHost reference.
        /// </summary>
        event LoadDelegate IWidgetHost.Load
        {
            add { this.HostLoad += value; }
            remove { this.HostLoad -= value; }
        }

        public void OnCreate() 
        {
            if(this.HostCreate != null)
                this.HostCreate();
        }

        private event CreateDelegate HostCreate;

        public event CreateDelegate Create
        {
            add { this.HostCreate += value; }
            remove { this.HostCreate -= value; }
        }

        public bool CloseSupported() 
        {
            return this.HostClose != null;
        }

        public void OnClose() 
        {
            if(this.HostClose != null)
                this.HostClose();
        }

        private event CloseDelegate HostClose;

        public event CloseDelegate Close
        {
            add { this.HostClose += value; }
            remove { this.HostClose -= value; }
        }


        private Dictionary<string, string> _keySettings;
        /// <summary>
        /// Reads one entry from the record's KeyValues, the store that Save(key, value) writes.
        /// </summary>
        public string GetSetting(string key){return PBWidgetInfo.KeyValues[key];}

        /// <summary>
        /// Iterate over the Properties marked for saving, call their getters, and collect their values
        /// </summary>
        public bool SaveWidgetProperties(ref UserControl userControl, out List<dataStore> Settings)
        {
            // Settings starts empty, so a null control or a failed scan still returns true with an
            // empty list. Each WidgetDataMember property's current value is recorded with its name
            // and declared type, which PopulateWidgetProperties later uses to match it back.
            Settings = new List<dataStore>();
            if (userControl != null)
            {
                WidgetProperties properties;
                if (getWidgetProperties(ref userControl, out properties))
                {
                    List<WidgetProperties.PropertyData> localData = properties.FilterByType(typeof(WidgetDataMember));
                    foreach (WidgetProperties.PropertyData data in localData)
                    {
                        dataStore store = new dataStore();
                        store.Value = data.propertyInfo.GetValue(userControl, null);
                        store.Property = data.propertyInfo.Name;
                        store.Type = data.propertyInfo.PropertyType;
                        Settings.Add(store);
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Loads a separate instance of the control at ApplicationPath + "/Widgets/" + controlUrl
        /// only to scan its properties; that instance is not added to the page here.
        /// </summary>
        public bool getWidgetProperties(string controlUrl, out WidgetProperties widgetProperties)
        {
            widgetProperties = new WidgetProperties();
            UserControl _user = new UserControl();
            _user = (UserControl)_user.LoadControl(HttpContext.Current.Request.ApplicationPath + "/Widgets/" + controlUrl);
            return this.getWidgetProperties(ref _user, out widgetProperties);
        }

        /// <summary>
        /// Scan a UserControl instance for Properties marked as saveable. Store in a WidgetProperties structure. 
        /// </summary>
        public bool getWidgetProperties(ref UserControl userControl, out WidgetProperties widgetProperties)
        {
            // The scan is cached per control type under "WidgetProperties_" plus the type's full
            // name, so reflection runs once per type until the entry is dropped; any exception
            // returns false with the empty object created here.
            widgetProperties = new WidgetProperties();

            try
            {
                string WidgetCachedDataMember = "WidgetProperties_" + userControl.GetType().FullName;
                object cacheItem = Jallavik.Cms.Context.Cache[WidgetCachedDataMember];
                if (cacheItem == null)
                {

                    // GetProperties() returns public properties only; a property gets one entry
                    // per attribute implementing IWidgetDataStore, and its type is added to Types
                    // once, to be passed to the deserializer for stored settings.
                    PropertyInfo[] properties = userControl.GetType().GetProperties();

                    foreach (PropertyInfo info in properties)
                    {
                        object[] property = info.GetCustomAttributes(true);
                        if (property != null && property.Length > 0)
                        {
                            foreach (object attribute in property)
                            {
                                IWidgetDataStore settings = attribute as IWidgetDataStore;
                                if (settings != null)
                                {
                                    widgetProperties.PropertyList.Add(new WidgetProperties.PropertyData(info, settings));
                                    if (!widgetProperties.Types.Contains(info.PropertyType))
                                        widgetProperties.Types.Add(info.PropertyType);
                                }
                            }
                        }
                    }

                    // The entry depends on the directory holding the control type's module file,
                    // so a change there evicts it and forces a rescan; failing to cache is ignored
                    // and the scan just repeats next time.
                    var _widgetFileInfo = System.IO.Path.GetDirectoryName(userControl.GetType().Module.FullyQualifiedName);
                    try
                    {
                        Jallavik.Cms.Context.Cache.Put(WidgetCachedDataMember, widgetProperties, new CacheDependency(_widgetFileInfo));
                    }
                    catch
                    {
                        //Do nothing, can't cache it.  
                    }
                }
                else
                {
                    widgetProperties = cacheItem as WidgetProperties;
                }

                return true;

            }

            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Given a Widget Definition, try to deserialize the Global settings from it. 
        /// </summary>
        public bool GetSettingsFromWidgetType(WidgetTypeData widgetType, out List<GlobalWidgetPropertySettings> globalProperties)
        {
            // globalProperties stays the empty list unless deserialization succeeds, so callers
            // can iterate it after a false result; false covers a null type, empty Settings, or
            // XML that fails to deserialize.
            globalProperties = new List<GlobalWidgetPropertySettings>();
            if (widgetType != null && !String.IsNullOrEmpty(widgetType.Settings))
            {
                try
                {
                    globalProperties = Jallavik.Cms.Widget.Serialization.PBXmlSerializer.DeserializeObject<List<GlobalWidgetPropertySettings>>(widgetType.Settings);
                    return true;
                }
                catch { }
            }
            return false;
        }

        public bool PopulateWidgetProperties(ref UserControl userControl, ref WidgetTypeData widgetType, string localSettings)
        {
            //Get Widget Properties if able
            WidgetProperties properties;
            // Returns true in every path, including when the scan fails and no property is set.
            if (this.getWidgetProperties(ref userControl, out properties))
            {
                //Get Global Settings if able
                List<GlobalWidgetPropertySettings> globalProperties;
                // The result is ignored; on failure the list is empty, so every global property
                // falls back to its default below.
                this.GetSettingsFromWidgetType(widgetType, out globalProperties);

                //Set Global Settings
                var globalData = properties.FilterByType(typeof(GlobalWidgetData));
                if (globalProperties != null && globalData != null && globalData.Count > 0)
                {
                    foreach (var iter in globalData)
                    {
                        // A setting matches on both property name and declared type, so a stored
                        // value under the same name with another type is ignored; with no match
                        // and no default the property keeps its current value.
                        GlobalWidgetPropertySettings setting = globalProperties.Find(delegate(GlobalWidgetPropertySettings i)
                        {
                            return (i.PropertyName == iter.propertyInfo.Name && i.Type == iter.propertyInfo.PropertyType);
                        });
                        
                        if (setting != null)
                        {
                            iter.propertyInfo.SetValue(userControl, setting.value, null);
                        }
                        else if (iter.propertyAttribute.getDefault != null)
                        {
                            iter.propertyInfo.SetValue(userControl, iter.propertyAttribute.getDefault, null);
                        }
                    }
                }

                //Set localized parameters
                var localData = properties.FilterByType(typeof(WidgetDataMember));
                if (localData != null && localData.Count > 0)
                {
                    List<dataStore> localized = new List<dataStore>();
                    if (!String.IsNullOrEmpty(localSettings))
                    {
                        // For types with no ControlURL or with "targetedcontent" anywhere in it,
                        // case-insensitively, every "ColumnData>" becomes "ColumnDataSerialize>",
                        // e.g. "<ArrayOfColumnData>" becomes "<ArrayOfColumnDataSerialize>"; an
                        // opening tag with attributes, such as "<ColumnData id=...>", is untouched
                        // because it lacks that text.
                        if (String.IsNullOrEmpty(widgetType.ControlURL) || widgetType.ControlURL.ToLower().Contains("targetedcontent"))
                        {
                            StringBuilder _fixedxml = new StringBuilder(localSettings);
                            _fixedxml.Replace("ColumnData>", "ColumnDataSerialize>");
                            localSettings = _fixedxml.ToString();
                        }

                        //Migrating from a Widget Control directly serialized elsewhere? 
                        if (localSettings.StartsWith("<ArrayOfDataStore"))
                        {
                            localized = dataStore.Deserialize(localSettings, properties.Types.ToArray());
                        }
                        //Standard operation.
                        else if (localSettings.Contains("ArrayOfDataStore"))
                        {
                            localized = dataStore.Deserialize(localSettings, properties.Types.ToArray());
                        }
                    }

                    XmlDocument legacy = null;

                    //Try loading the old XML
                    if (localized.Count == 0 && !String.IsNullOrEmpty(localSettings))
                    {
                        try
                        {
                            legacy = new XmlDocument();
                            legacy.XmlResolver = null;
                            legacy.LoadXml(localSettings);
                        }
                        catch { legacy = null; }
                    }

                    foreach (var iter in localData)
                    {
                        // Matches on both name and declared type, as with global settings.
                        dataStore store = localized.Find(delegate(dataStore i)
                        {
                            return (i.Property == iter.propertyInfo.Name && i.Type == iter.propertyInfo.PropertyType);
                        });

                        bool valueSet = false;

                        if (store != null)
                        {
                            iter.propertyInfo.SetValue(userControl, store.Value, null);
                            valueSet = true;
                        }
                        else if (legacy != null)
                        {
                            try
                            {
                                // Legacy values are rebuilt under a "root" element and read back
                                // by an XmlSerializer given the same root name.
                                string rootNodeName = "root"; //Root tag name.

                                List<Type> innerTypes = new List<Type>();
                                // returnType is the first generic argument, else the array element
                                // type: List<LinkItem> and LinkItem[] both give LinkItem, while
                                // string gives null because GetElementType returns null for
                                // non-array types.
                                innerTypes.AddRange(iter.propertyInfo.PropertyType.GetGenericArguments());
                                innerTypes.Add(iter.propertyInfo.PropertyType.GetElementType());

                                Type returnType = innerTypes.Find(delegate(Type t) { return (t != null); });

                                //Find the nodes we want.
                                string _legacyPath = (iter.propertyAttribute as WidgetDataMember).getXmlPath;
                                // The XPath is the attribute's getXmlPath, or the property name
                                // when that is empty; a path without "/" gets "//" in front to
                                // match at any depth, e.g. property Links gives "//Links".
                                if(_legacyPath == ""){
                                    _legacyPath = iter.propertyInfo.Name;
                                }
                                if (!_legacyPath.Contains("/")) _legacyPath = "//" + _legacyPath;
                                var _legacyResult = legacy.SelectNodes(_legacyPath);

							
                                // With no matching nodes the property is left for the default
                                // below.
                                if (_legacyResult.Count > 0)
                                {
                                    //Fix up the XML a bit so the serializer doesn't fall over.
                                    XmlDocument _reCreate = new XmlDocument();
                                    var _xmldecl = _reCreate.CreateXmlDeclaration("1.0", "utf-8", null);
                                    var _reCreateEl = _reCreate.CreateElement(rootNodeName);

                                    // The declaration is inserted while the document is still
                                    // empty, so it comes first and the root element follows.
                                    _reCreate.InsertBefore(_xmldecl, _reCreate.DocumentElement);
                                    _reCreate.AppendChild(_reCreateEl);

                                    foreach (XmlNode thing in _legacyResult)
                                    {
                                        // Each match is copied under root, renamed to returnType's
                                        // name when there is one so the serializer finds its
                                        // default item element name, else keeping its own; e.g.
                                        // <Link href="a">x</Link> with LinkItem becomes <LinkItem
                                        // href="a">x</LinkItem>.
                                        string recreatetag = (returnType == null) ? thing.Name : returnType.Name;
								
							
                                        var _add = _reCreate.CreateElement(recreatetag);
                                        _add.InnerXml = thing.InnerXml;
                                        foreach (XmlAttribute _attrib in thing.Attributes)
                                        {
                                            var _attributeCopy = _reCreate.CreateAttribute(_attrib.Name);
                                            _attributeCopy.Value = _attrib.Value;
                                            _add.Attributes.Append(_attributeCopy);
                                        }
                                        _reCreateEl.AppendChild(_add);
                                    }

                                    var _fixedXml = _reCreate.OuterXml;

                                    // Built for the property's full type with "root" as root
                                    // element name, matching the rebuilt document.
                                    XmlSerializer _ser = PBXmlSerializer.GetXmlSerializer(iter.propertyInfo.PropertyType, null, new Type[]{}, new XmlRootAttribute(rootNodeName), null);

                                    using (StringReader sr = new StringReader(_fixedXml))
                                    {
                                        iter.propertyInfo.SetValue(userControl, _ser.Deserialize((TextReader)sr), null);
                                    }
                                    valueSet = true;
                                }
                            }
							catch { }

                            
                        }

                        // A default applies only when neither the stored list nor the legacy XML
                        // set a value and the attribute gives a non-null default; any error in the
                        // legacy path ends here as not set.
                        if (!valueSet && iter.propertyAttribute.getDefault != null)
                        {
                            iter.propertyInfo.SetValue(userControl, iter.propertyAttribute.getDefault, null);
                        }
                    }
                }
            }
            return true;

        }

        /// <summary>
        /// Property bag implementing IWidgetDropInfo; columnGuid starts as Guid.Empty and every
        /// other field at its type default until set.
        /// </summary>
        class WidgetDropInfo : IWidgetDropInfo
        {
            long _widgetTypeID;
            Guid _columnGuid = Guid.Empty;
            string _dropZoneID;
            long _ColumnID;
            long _OrderID;
            int _Width;
            string _Unit;
            string _CssClass;
            string _CssFramework;

            public long widgetTypeID
            {
                get { return _widgetTypeID; }
                set { _widgetTypeID = value; }
            }

            public Guid columnGuid
            {
                get { return _columnGuid; }
                set { _columnGuid = value; }
            }

            public string dropZoneID
            {
                get { return _dropZoneID; }
                set { _dropZoneID = value; }
            }

            public long ColumnID
            {

                get { return _ColumnID; }
                set { _ColumnID = value; }
            }

            public long OrderID
            {

                get { return _OrderID; }
                set { _OrderID = value; }
            }



            public int Width
            {
                get { return _Width; }
                set { _Width = value; }
            }

            public string Unit
            {
                get { return _Unit; }
                set { _Unit = value; }
            }

            public string CssClass
            {
                get { return _CssClass; }
                set { _CssClass = value; }
            }

            public string CssFramework
            {
                get { return _CssFramework; }
                set { _CssFramework = value; }
            }

        }
    }
}
