/*
 * Builds a calendar web part around a RadScheduler and feeds it events through an
 * EventRadScheduleProvider built from a list of CalendarDataSource entries. BuildOutput is reached
 * from Fill during rendering, from the Text getter when the control is dirty, and from EkItems
 * when no scheduler or provider exists yet. BuildOutput works in two stages. It first builds the
 * control tree once per scheduler instance, then rebuilds the provider whenever the control is
 * dirty or the configured sources no longer match a snapshot taken at the last rebuild.
 * ShowEditForm leaves an ID in the request items, and Page_PreRenderComplete, hooked during
 * BuildOutput, reads it to open the edit form. CategoryID and CalendarDataSource are the
 * markup-persisted settings, and CalendarDataSource.Equals drives the snapshot comparison.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls.WebParts;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.IO;
using System.Web.UI.WebControls;
using System.Diagnostics;
using Telerik.Web.UI;

using Jallavik.Cms.Controls.CalendarProvider;
using Jallavik.Cms.Controls.WebCalendarForms;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// ParseChildren(true) makes the page parser treat inner markup as property values, which is
    /// how DataSource entries can be declared between the control's tags.
    /// </summary>
    [ToolboxData("<{0}:WebCalendar runat=server></{0}:WebCalendar>"),
    System.Web.UI.ParseChildren(true)]

    public class WebCalendar : EkWebPart
    {
        #region Fields
        /// <summary>
        /// The configured sources exposed through DataSource; BuildOutput may append a dynamic
        /// source to this same list.
        /// </summary>
        private List<CalendarDataSource> _dataSource = new List<CalendarDataSource>();

        /// <summary>
        /// Snapshot of _dataSource taken each time the provider is rebuilt; areSourcesDirty
        /// compares the live list against it.
        /// </summary>
        private List<CalendarDataSource> _filleddatasources = new List<CalendarDataSource>();
        /// <summary>
        /// An empty value means BuildOutput adds no dynamic source.
        /// </summary>
        private string _DynamicParameter = "";
        /// <summary>
        /// All is Day, Week and Month combined (1 + 2 + 4 = 7), so every view is selectable by
        /// default.
        /// </summary>
        private DisplayStyle _DisplayType = DisplayStyle.All;
        private DefaultDisplayStyle _DefaultDisplay = DefaultDisplayStyle.Month;
        private bool _AllowEditing = true;
        private string _DisplayTemplatePath = "";
        private string _CssFile = "";
        private bool _IncludeJqueryTheme = true;
        private bool _includescriptmanager = true;
        private bool _useupdatepanel = true;
        private bool _enableViewState = true;
		/// <summary>
		/// Copied into MonthView.VisibleAppointmentsPerDay only when the scheduler is created.
		/// </summary>
		private int _monthViewAppointmentsPerDay = 5;
        #endregion

        #region Enums
        /// <summary>
        /// Values combine bitwise, and BuildOutput tests each bit with &amp;. For example, Day |
        /// Month gives 5, which makes the day and month views selectable but not the week view.
        /// </summary>
        [Flags()]
        public enum DisplayStyle
        {
            Day = 1,
            Week = 2,
            Month = 4,
            All = 7
        }
        /// <summary>
        /// A single choice rather than flags; BuildOutput maps Month and Week explicitly and sends
        /// any other value to the day view.
        /// </summary>
        public enum DefaultDisplayStyle
        {
            Day = 1,
            Week = 2,
            Month = 4
        }

        #endregion

        #region Properties

        /// <summary>
        /// Compares the live sources with the snapshot as a multiset under
        /// CalendarDataSource.Equals. With live [A, B] and snapshot [B, A], the counts match and
        /// each item is found and removed, so the result is false. With live [A, A] and snapshot
        /// [A, B], the first A removes the snapshot's A, the second A is then not found, and the
        /// result is true.
        /// </summary>
        private bool areSourcesDirty
        {
            get
            {
                if (_dataSource.Count != _filleddatasources.Count)
                {
                    return true;
                }
                // Removals happen on a copy so the snapshot itself survives, and removing each
                // match stops one snapshot entry from satisfying two live duplicates.
                List<CalendarDataSource> FilledListCopy = new List<CalendarDataSource>();
                FilledListCopy.AddRange(_filleddatasources);

                foreach (CalendarDataSource DS in _dataSource)
                {
                    CalendarDataSource FilledDataSource = FilledListCopy.Find(delegate(CalendarDataSource cds) { return DS.Equals(cds); });
                    if (FilledDataSource == null)
                    {
                        return true;
                    }
                    else
                    {
                        FilledListCopy.Remove(FilledDataSource);
                    }
                }

                if (FilledListCopy.Count > 0)
                {
                    return true;
                }

                return false;
            }
            // Setting true discards the snapshot, so the getter then reports dirty whenever at
            // least one source is configured. Setting false retakes the snapshot from the current
            // sources.
            set
            {
                if (value)
                {
                    _filleddatasources = new List<CalendarDataSource>();
                }
                else
                {
                    if (_filleddatasources == null)
                    {
                        _filleddatasources = new List<CalendarDataSource>();
                    }
                    if (_dataSource == null)
                    {
                        _dataSource = new List<CalendarDataSource>();
                    }
                    _filleddatasources.Clear();

                    foreach (CalendarDataSource DS in _dataSource)
                    {
                        // Builds an independent copy of each source's attribute values and
                        // category IDs, so later changes to the configured objects stay
                        // distinguishable from the snapshot.
                        CalendarDataSource tempDS = new CalendarDataSource();
                        tempDS.backColor = DS.backColor;
                        tempDS.defaultId = DS.defaultId;
                        tempDS.queryParam = DS.queryParam;
                        tempDS.sourceType = DS.sourceType;
                        tempDS.SelectedTaxID = DS.SelectedTaxID;
                        foreach (CategoryID Id in DS.CategoryIDs)
                        {
                            // New CategoryID objects keep the snapshot from sharing instances with
                            // the live list.
                            tempDS.CategoryIDs.Add(new CategoryID(Id.categoryId));
                        }

                        _filleddatasources.Add(tempDS);
                    }
                }
            }
        }

        /// <summary>
        /// Used as the design-time text in BuildOutput.
        /// </summary>
        protected string _controlname = "Web Calendar";
        /// <summary>
        /// The scheduler, created by BuildOutput; it stays null until then, and the range
        /// properties and EkItems check for that.
        /// </summary>
        RadScheduler rs;

        /// <summary>
        /// Returns a list of WebEvent items that are being displayed in the current range
        /// </summary>
        public List<Jallavik.Cms.Common.Calendar.WebEventData> EkItems
        {
            // Builds the output first if there is no scheduler or provider. In design time
            // BuildOutput returns before creating one, so callers get an empty list. The explicit
            // cast below throws InvalidCastException if the provider is of any other type.
            get
            {
                if (rs == null || rs.Provider == null)
                {
                    BuildOutput();
                }
                // cast the Provider
                if (rs != null && rs.Provider != null)
                {
                    EventRadScheduleProvider provider = (EventRadScheduleProvider)rs.Provider;
                    if (provider != null)
                    {
                        return provider.RenderedEvents;
                    }
                }
                return new List<Jallavik.Cms.Common.Calendar.WebEventData>();
            }
        }

        /// <summary>
        /// List of CalendarDateSource Objects that will be shown as events in the calendar
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Description("The datasources to be displayed.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public List<CalendarDataSource> DataSource
        {
            // Created on demand so callers never receive null.
            get
            {
                if (_dataSource == null)
                {
                    _dataSource = new List<CalendarDataSource>();
                }
                return _dataSource;
            }
        }

        /// <summary>
        /// With no scheduler the range reports MinValue here and MaxValue in VisibleRangeEnd, an
        /// unbounded range.
        /// </summary>
        public DateTime VisibleRangeStart
        {
            get
            {
                if (rs == null)
                {
                    return DateTime.MinValue;
                }
                else
                {
                    return rs.VisibleRangeStart;
                }
            }
        }
        public DateTime VisibleRangeEnd
        {
            get
            {
                if (rs == null)
                {
                    return DateTime.MaxValue;
                }
                else
                {
                    return rs.VisibleRangeEnd;
                }
            }
        }

        /// <summary>
        /// Dynamic parameter to check if passed
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [TypeConverter(typeof(DynamicCalendarTypeConverter))]
        [DefaultValue("None - Use Default")]
        [Personalizable()]
        [Description("The QueryString to check for a dynamic ID.")]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            // Unlike the other setters, this one calls SetDirty even when the value is unchanged,
            // and it does so before CheckForSpecialChars sees the value. BuildOutput turns a
            // non-empty value into a SystemCalendar source keyed by queryParam.
            set
            {
                SetDirty();
                CheckForSpecialChars("DynamicParameter", value);
                _DynamicParameter = value;
            }
        }

        /// <summary>
        /// WebCalendar.DisplayStyle enum, flagged enum to define which display options are allowed on the calendar.
        /// This also specifies which columns/buttons appear at the top of the calendar to switch between display styles
        /// </summary>
        [DefaultValue(DisplayStyle.All)]
        [Category("Jallavik")]
        [Bindable(true)]
        [Personalizable()]
        [Description("Specify the allowed Calendar view.")]
        public DisplayStyle DisplayType
        {
            get
            {
                return _DisplayType;
            }
            // Only a real change marks the control dirty and refreshes design-time output through
            // DesignTimeFill; the same pattern is used by DefaultDisplayType, AllowEventEditing
            // and DisplayTemplatePath.
            set
            {
                if (value != _DisplayType)
                {
                    SetDirty();
                    _DisplayType = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// WebCalendar.DefaultDisplayStyle Enum, specifies the default display style for the calendar
        /// </summary>
        [DefaultValue(DefaultDisplayStyle.Month)]
        [Category("Jallavik")]
        [Bindable(true)]
        [Description("Specify the default Calendar view.")]
        [Personalizable()]
        public DefaultDisplayStyle DefaultDisplayType
        {
            get
            {
                return _DefaultDisplay;
            }
            set
            {
                if (value != _DefaultDisplay)
                {
                    SetDirty();
                    _DefaultDisplay = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Boolean to specify whether or not to allow editing of events through the webcalendar usercontrol
        /// </summary>
        [DefaultValue(true)]
        [Category("Jallavik")]
        [Bindable(true)]
        [Description("Specify whether or not to allow editing of events.")]
        public bool AllowEventEditing
        {
            get
            {
                return _AllowEditing;
            }
            set
            {
                if (value != _AllowEditing)
                {
                    SetDirty();
                    _AllowEditing = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Boolean to specify whether the control should register ui.core.css, ui.theme.css and ui.datepicker.css.
        /// If you set this to false you must ensure you register your own stylesheet to handle these styles.
        /// </summary>
        [DefaultValue(true)]
        [Category("Jallavik")]
        [Bindable(true)]
        [Description("Boolean to specify whether the control should register ui.core.css, ui.theme.css and ui.datepicker.css. If you set this to false you must ensure you register your own stylesheet to handle these styles.")]
        public bool IncludeJqueryTheme
        {
            // Read only when the provider is rebuilt. The setter does not call SetDirty, so a new
            // value takes effect at the next rebuild triggered by something else.
            get { return _IncludeJqueryTheme; }
            set { _IncludeJqueryTheme = value; }
        }

        /// <summary>
        /// A Virtual path to a user control that contains client side logic to create the controls that display information on the calendar.
        /// </summary>
        [DefaultValue("Workarea\\WebCalendar\\DefaultTemplate\\Display.ascx")]
        [Category("Jallavik")]
        [Bindable(true)]
        [Description("Virtual Path to User Control that will be used to display events on the calendar. defaults to ApplicationPath + \"\\WebCalendar\\DefaultTemplate\\Display.ascx\"")]
        public string DisplayTemplatePath
        {
            get
            {
                return _DisplayTemplatePath;
            }
            set
            {
                if (value != _DisplayTemplatePath)
                {
                    SetDirty();
                    _DisplayTemplatePath = value;
                    DesignTimeFill();
                }
            }
        }
        #endregion Properties

        private Jallavik.Cms.Common.EkRequestInformation m_requestinfo;

        /// <summary>
        /// Fetched from ContentApi on first use and cached for the control's lifetime.
        /// </summary>
        public Jallavik.Cms.Common.EkRequestInformation RequestInformationRef
        {
            get
            {
                if (m_requestinfo == null)
                {
                    m_requestinfo = this.ContentApi.RequestInformationRef;
                }
                return m_requestinfo;
            }
        }

        /// <summary>
        /// The constructor sets the default; an empty string makes BuildOutput skip stylesheet
        /// registration.
        /// </summary>
        public string CssFile
        {
            get
            {
                return _CssFile;
            }
            set
            {
                _CssFile = value;
            }
        }

        /// <summary>
        /// When true, BuildOutput adds a ScriptManager only if the page does not already have one.
        /// </summary>
        public bool IncludeScriptManager
        {
            get
            {
                return _includescriptmanager;
            }
            set
            {
                _includescriptmanager = value;
            }
        }

        /// <summary>
        /// When true, BuildOutput wraps the scheduler in its own UpdatePanel unless an ancestor is
        /// already an UpdatePanel.
        /// </summary>
        public bool UseUpdatePanel
        {
            get
            {
                return _useupdatepanel;
            }
            set
            {
                _useupdatepanel = value;
            }
        }

        /// <summary>
        /// Stores the value in its own field without passing it to the base property; the inner
        /// scheduler's view state is switched off separately in BuildOutput.
        /// </summary>
        public override bool EnableViewState
        {
            get
            {
                return _enableViewState;
            }
            set
            {
                _enableViewState = value;
            }
        }

		/// <summary>
		/// Read only when the scheduler is created, so a change after that is not applied to the
		/// existing scheduler.
		/// </summary>
		public int MonthViewAppointmentsPerDay
        {
            get
            {
				return _monthViewAppointmentsPerDay;
            }
            set
            {
				_monthViewAppointmentsPerDay = value;
            }
        }

		private bool _enableAdaptiveRowHeight = false;

		/// <summary>
		/// Copied into MonthView.AdaptiveRowHeight at scheduler creation.
		/// </summary>
		public bool EnableAdaptiveRowHeight
		{
			get
			{
				return _enableAdaptiveRowHeight;
			}
			set
			{
				_enableAdaptiveRowHeight = value;
			}
		}

        /// <summary>
        /// True when DynamicParameter is blank or, after trimming, equals the converter's second
        /// standard value; otherwise false.
        /// </summary>
        protected bool Static
        {
            get
            {
                DynamicCalendarTypeConverter converter = new DynamicCalendarTypeConverter();

                TypeConverter.StandardValuesCollection values = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());
                if (values[1].ToString() == DynamicParameter.Trim() || DynamicParameter.Trim() == string.Empty)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        Jallavik.Cms.ContentAPI _contentapi;
        /// <summary>
        /// Created on first use and reused afterward.
        /// </summary>
        private Jallavik.Cms.ContentAPI ContentApi
        {
            get
            {
                if (_contentapi == null)
                {
                    _contentapi = new Jallavik.Cms.ContentAPI();
                }
                return _contentapi;
            }
        }

        /// <summary>
        /// Sets the default stylesheet path relative to the application path. Any failure leaves
        /// CssFile empty, which BuildOutput treats as no stylesheet.
        /// </summary>
        public WebCalendar()
        {
            try
            {
                _CssFile = RequestInformationRef.ApplicationPath + "WebCalendar/View/WebCalendar.css";

            }
            catch
            {

            }

        }

        /// <summary>
        /// Expects the request item set by ShowEditForm as three '~'-separated parts: folder ID,
        /// event ID, language. For example, "12~345~1033" loads event 345 with the content language
        /// switched to 1033, restores the original language, and looks up the appointment under
        /// folder 12. Any parse, lookup or missing-appointment failure is rethrown with the raw
        /// value in the message.
        /// </summary>
        void Page_PreRenderComplete(object sender, EventArgs e)
        {
            if (HttpContext.Current.Items.Contains("WebEditEvent"))
            {
                try
                {
                    Jallavik.Cms.Content.Calendar.WebEventManager manager = new Jallavik.Cms.Content.Calendar.WebEventManager();
                    string[] itms = HttpContext.Current.Items["WebEditEvent"].ToString().Split('~');
                    int origLang = manager.RequestInformation.ContentLanguage;
                    // The language is swapped only around GetItem so the event is read in the
                    // requested language without changing the manager's setting for later work.
                    manager.RequestInformation.ContentLanguage = int.Parse(itms[2]);
                    Jallavik.Cms.Common.Calendar.WebEventData eventItem = manager.GetItem(long.Parse(itms[1]));
                    manager.RequestInformation.ContentLanguage = origLang;

                    EventRadScheduleProvider provider = this.rs.Provider as EventRadScheduleProvider;
                    EventRadScheduleProvider.EventInfo info = new EventRadScheduleProvider.EventInfo(new EventRadScheduleProvider.CalendarData() { FolderID = long.Parse(itms[0]) }, eventItem);

                    Appointment ap = provider.GetAppointmentFromEvent(info);

                    if (ap == null)
                    {
                        throw new Exception("Appointment doesn't exist.");
                    }
                    // Opens the scheduler's advanced edit form for the appointment built from the
                    // loaded event.
                    this.rs.ShowAdvancedEditForm(ap); //display the edit form
                }
                catch(Exception ex)
                {
                    throw new Exception("Could not find a webevent with ID " + HttpContext.Current.Items["WebEditEvent"], ex);
                }
            }
        }


        /// <summary>
        /// Delegates all work to BuildOutput, which RenderContents reaches through this call.
        /// </summary>
        public override void Fill()
        {
            this.BuildOutput();
        }

        /// <summary>
        /// Returns the HTML unchanged because the wrapper element is written by RenderBeginTag
        /// instead.
        /// </summary>
        public override string Wrap(string Html)
        {
            return Html;
        }
        /// <summary>
        /// SuppressWrapperTags skips the opening tag entirely. The element ID is written without
        /// attribute encoding, and a style attribute is copied when present.
        /// </summary>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            if (SuppressWrapperTags)
            {
                return;
            }
            writer.AddAttribute(HtmlTextWriterAttribute.Id, this.ID, false);
            if (this.Attributes["style"] != null)
            {
                writer.AddAttribute("style", this.Attributes["style"]);
            }

            if (!DesignTime)
            {
                WrapTagTypeConverter converter = new WrapTagTypeConverter();

                TypeConverter.StandardValuesCollection values = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());

                if (WrapTag != values[0].ToString() || WrapTag != values[1].ToString())
                {
                    // An empty or "(custom)" wrap tag falls back to the converter's first standard
                    // value, and the change is stored in WrapTag itself.
                    if (WrapTag == string.Empty || WrapTag.ToLower() == "(custom)")
                    {
                        WrapTag = values[0].ToString();
                    }
                }
            }
            string tagToRender = WrapTag;
            // Design time always renders br, whatever WrapTag holds.
            if (DesignTime)
            {
                tagToRender = "br"; //they dont want any tags in the catalog entry preview!
            }
            writer.RenderBeginTag(tagToRender);
        }


        /// <summary>
        /// VerifyRenderingInServerForm throws when the control is not inside a server-side form.
        /// Reading Text can itself call BuildOutput when the control is dirty.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                this.Page.VerifyRenderingInServerForm(this);

                Title = "Calendar Control";
                bool DoClear = false;
                // Records whether Text was blank before Fill, so text that Fill generated for this
                // render can be cleared afterward and is not kept.
                if (Text.Trim() == string.Empty)
                {
                    DoClear = true;
                }

                this.Fill();
                // When Hide is set, the design-time placeholder is written instead of the
                // generated text.
                if (!Hide)
                {
                    writer.Write(this.Wrap(this.Text));
                }
                else
                {
                    writer.Write(DesignTimeParse("WebCalendar"));
                }
                if (DoClear)
                {
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception error)
            {
                // At design time errors are written into the page after the error notice;
                // otherwise they are rethrown.
                if (DesignTime)
                {
                    writer.Write(ErrorNotice);
                    writer.Write(error.ToString());
                }
                else
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// At design time only placeholder text is produced. Otherwise the PreRenderComplete
        /// handler is attached on each call, the control tree is built when needed, and the
        /// provider is rebuilt when the settings or sources have changed.
        /// </summary>
        protected override void BuildOutput()
        {
            if (DesignTime)
            {
                Text = DesignTimeParse(_controlname);
                return;
            }

            if (this.Page != null)
            {
                this.Page.PreRenderComplete += Page_PreRenderComplete;
            }

            // The tree is rebuilt when there is no scheduler yet or when ChildControlsCreated has
            // been reset; any existing child controls are removed first.
            if (rs == null || this.ChildControlsCreated == false)
            {
                _FillCount++;
                this.Controls.Clear();


                //We start in the current context to find our container
                Control container = this;

                bool inAjaxPanel = false;

                //we search up to the page for an updatepanel
                while (container.Parent != null)
                {
                    if ((container is UpdatePanel))
                    {
                        inAjaxPanel = true;
                        break;
                    }
                    container = container.Parent;
                }

                Control outterControl = this;
                // With a span wrap tag the scheduler goes straight into this control. Any other
                // tag gets an HtmlGenericControl of that tag name, which holds everything added
                // below.
                if (WrapTag != "span")
                {
                    outterControl = new HtmlGenericControl(WrapTag);
                    this.Controls.Add(outterControl);
                }
                rs = new RadScheduler();
                rs.ID = "InnerScheduler";
                rs.TimelineView.UserSelectable = false;
                // Each view is selectable only if its bit is set. For example, DisplayType 6 (Week
                // | Month) gives 6 & 1 = 0 (day off), 6 & 2 = 2 (week on) and 6 & 4 = 4 (month
                // on).
                rs.DayView.UserSelectable = (DisplayType & DisplayStyle.Day) == DisplayStyle.Day;
                rs.WeekView.UserSelectable = (DisplayType & DisplayStyle.Week) == DisplayStyle.Week;
                rs.MonthView.UserSelectable = (DisplayType & DisplayStyle.Month) == DisplayStyle.Month;

                // Each form template is given the scheduler it belongs to.
                rs.AdvancedInsertTemplate = new Jallavik.Cms.Controls.WebCalendarForms.AdvancedInsertTemplate(rs);
                rs.AdvancedEditTemplate = new Jallavik.Cms.Controls.WebCalendarForms.AdvancedEditTemplate(rs);
                rs.AppointmentTemplate = new Jallavik.Cms.Controls.WebCalendarForms.AppointmentTemplate(rs);

                // A skin name is set, but embedded skins, the base stylesheet and theming are all
                // turned off, so the scheduler's look comes from the stylesheet registered further
                // down.
                rs.Skin = "Vista";
                rs.EnableAjaxSkinRendering = false;
                rs.EnableEmbeddedBaseStylesheet = false;
                rs.EnableEmbeddedSkins = false;
                rs.EnableTheming = false;
                rs.EnableViewState = false;
				rs.MonthView.VisibleAppointmentsPerDay = MonthViewAppointmentsPerDay;
				rs.MonthView.AdaptiveRowHeight = EnableAdaptiveRowHeight;

                rs.OverflowBehavior = OverflowBehavior.Auto;

                // Both inserting and editing open the advanced form rather than inline editing.
                rs.AdvancedForm.Enabled = true;
                rs.StartEditingInAdvancedForm = true;
                rs.StartInsertingInAdvancedForm = true;

                // A flag keyed by ClientID records that the default view has been applied. While
                // the flag is present in view state, later rebuilds do not override a view the
                // user has picked.
                bool? canSetView = ViewState[this.ClientID + "WebCalendarViewSelected"] as bool?;

                if (!canSetView.HasValue || !canSetView.Value)
                {
                    //Set the intial View
                    if (DefaultDisplayType == DefaultDisplayStyle.Month)
                    {
                        rs.SelectedView = SchedulerViewType.MonthView;
                    }
                    else if (DefaultDisplayType == DefaultDisplayStyle.Week)
                    {
                        rs.SelectedView = SchedulerViewType.WeekView;
                    }
                    else
                    {
                        rs.SelectedView = SchedulerViewType.DayView;
                    }
                    ViewState.Add(this.ClientID + "WebCalendarViewSelected", true);
                }

                // Only the span case copies CssClass onto the scheduler, because in that case
                // there is no generated wrapper element to carry the styles.
                if (WrapTag == "span")
                {//if in update panel this tag will be used so our css styles will apply to child
                    rs.CssClass = CssClass;
                }

                // Inside the work area's content page the scheduler uses the user's culture and
                // gets client-side insert and edit handlers from a registered script. Everywhere
                // else it uses the content language's culture.
                if (RequestInformationRef.WorkAreaOperationMode && this.Page.Request.Path.Contains("content.aspx"))
                {
                    rs.Culture = Jallavik.Cms.Common.EkFunctions.GetCultureInfo(RequestInformationRef.UserCulture.ToString());
                    Jallavik.Cms.Framework.UI.JavaScript.Register(this, RequestInformationRef.ApplicationPath + "WebCalendar/View/WebCalendar.js", true);
                    rs.OnClientAppointmentInserting = "window.OnClientAppointmentInserting";
                    rs.OnClientAppointmentEditing = "window.OnClientAppointmentEditing";
                }
                else
                {
                    rs.Culture = Jallavik.Cms.Common.EkFunctions.GetCultureInfo(RequestInformationRef.ContentLanguage.ToString());
                }

                // Avoids a second ScriptManager, since the page is checked for an existing one
                // first.
                if (this.Page != null && ScriptManager.GetCurrent(this.Page) == null && IncludeScriptManager)
                {
                    ScriptManager s = new ScriptManager();
                    outterControl.Controls.Add(s);
                }

                // A conditional UpdatePanel refreshes only on its own triggers, and the
                // UpdateProgress is tied to it by the panel's fixed ID.
                if (!inAjaxPanel && UseUpdatePanel)
                {
                    UpdatePanel panel = new UpdatePanel();
                    panel.UpdateMode = UpdatePanelUpdateMode.Conditional;
                    panel.ID = "WebCalendarUpdatePanel";
                    panel.ContentTemplateContainer.Controls.Add(rs);

                    UpdateProgress up = new UpdateProgress();
                    up.ID = "WebCalendarUpdateProgress";
                    up.AssociatedUpdatePanelID = "WebCalendarUpdatePanel";
                    up.ProgressTemplate = new CompiledTemplateBuilder(new BuildTemplateMethod(BuildProgressTemplate));

                    outterControl.Controls.Add(panel);
                    outterControl.Controls.Add(up);
                }
                else
                {
                    outterControl.Controls.Add(rs);
                }

                if (CssFile != string.Empty)
                {
                    Jallavik.Cms.API.Css.RegisterCss(this, CssFile, "WebCalendarViewCSS", true);
                }
                Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace.Register(this, true);
                Jallavik.Cms.API.JS.RegisterJSInclude(this, RequestInformationRef.ApplicationPath + "WebCalendar/DefaultTemplate/Display.js", "WebCalDisplayJS");
                // Marking the children created makes later calls skip straight to the provider
                // stage.
                this.ChildControlsCreated = true;
            }

            if (Dirty || areSourcesDirty)
            {
                // Reuses a configured source whose queryParam matches the dynamic parameter;
                // otherwise a SystemCalendar source is appended to DataSource itself.
                if (DynamicParameter != string.Empty)
                {
                    CalendarDataSource source = null;

                    source = DataSource.Find(delegate(CalendarDataSource c) { return c.queryParam == DynamicParameter; });
                    if (source == null)
                    {
                        source = new CalendarDataSource();
                        source.queryParam = DynamicParameter;
                        source.sourceType = SourceType.SystemCalendar;
                        DataSource.Add(source);
                    }
                }

                // The provider is built from the current sources, including any dynamic source
                // just added, and receives the scheduler by reference.
                rs.Provider = new EventRadScheduleProvider(DataSource, AllowEventEditing, Language, ref rs);
                //Display Template Settings
                (rs.Provider as EventRadScheduleProvider).displayTemplatePath = this.DisplayTemplatePath;
                (rs.Provider as EventRadScheduleProvider).IncludeThemeCss = this.IncludeJqueryTheme;
                // The snapshot is taken after the dynamic source is added, so that source is part
                // of the snapshot and does not make the next check report dirty.
                this.SetClean();
                this.areSourcesDirty = false;
            }
        }

        /// <summary>
        /// Supplies the markup shown by the UpdateProgress while the panel is refreshing.
        /// </summary>
        protected void BuildProgressTemplate(Control container)
        {
            container.Controls.Add(new LiteralControl("<div class=\"ek_ajaxloader\"></div>"));
        }

        /// <summary>
        /// When the page holds a RadAjaxManager under the "RadAjaxManagerAdded" item, the scheduler
        /// is registered as both the trigger and the updated control, together with the loading
        /// panel field.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            if (this.Page.Items.Contains("RadAjaxManagerAdded"))
            {
                ((RadAjaxManager)this.Page.Items["RadAjaxManagerAdded"]).AjaxSettings.AddAjaxSetting(this.rs, this.rs, this.ralp);
            }
        }

        private RadAjaxLoadingPanel ralp;

        public override string Text
        {
            // Reading Text can build the whole control tree and provider when the control is dirty
            // or its sources have changed.
            get
            {
                if (this.Dirty || this.areSourcesDirty)
                {
                    BuildOutput();
                }
                return base.Text;
            }
            set
            {
                base.Text = value;
            }
        }

        /// <summary>Displays the insert form as a popup</summary>
        /// <param name="startdate">Specify the start date for the appointment</param>
        public void ShowInsertForm(DateTime startdate)
        {
            // Requires the scheduler to exist; calling this before BuildOutput has run throws
            // NullReferenceException.
            rs.ShowAdvancedInsertForm(startdate);
        }

        /// <summary>
        /// Show the advanced edit form for a given appointment. You must know the ID of the appointment before calling this method.
        /// </summary>
        /// <param name="AppointmentID"></param>
        public void ShowEditForm(string AppointmentID)
        {
            // Only records the ID, and Page_PreRenderComplete opens the form later, so the value
            // must use the folder~event~language form. Items.Add throws if an edit ID was already
            // added in the same request.
            HttpContext.Current.Items.Add("WebEditEvent", AppointmentID);
        }
    }

    /// <summary>
    /// Defines the IDs of the categories that this datasource will be limited to
    /// </summary>
    [ParseChildren(true), TypeConverter(typeof(ExpandableObjectConverter))]
    public class CategoryID
    {
        /// <summary>
        /// Backing value for categoryId; it is 0 when the parameterless constructor is used.
        /// </summary>
        private long id;

        public CategoryID()
        {

        }

        public CategoryID(long Id)
        {
            id = Id;
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        public long categoryId
        {
            get
            {
                return id;
            }
            set
            {
                id = value;
            }
        }
    }

    /// <summary>
    /// ParseChildren with "CategoryIDs" makes the inner markup of a data source fill its
    /// CategoryIDs list.
    /// </summary>
    [ParseChildren(true, "CategoryIDs"), TypeConverter(typeof(ExpandableObjectConverter))]
    public class CalendarDataSource
    {
        /// <summary>
        /// Starts with a fresh criteria object; Equals compares criteria through ToCacheKey.
        /// </summary>
        private Jallavik.Cms.Common.WebEventCriteria _criteria = new Jallavik.Cms.Common.WebEventCriteria();
        EventColor _backColor;
        SourceType _sourceType = SourceType.SystemCalendar;
        long _defaultSourceID;
        string _queryParam;
        List<CategoryID> _taxIDs;
        long _selectedTaxId;
        List<Jallavik.Cms.Common.Calendar.WebEventData> _eventlist;
        

        /// <summary>
        /// Creates both lists so CategoryIDs and eventList are non-empty references from the start.
        /// </summary>
        public CalendarDataSource()
        {
            _taxIDs = new List<CategoryID>();
            _eventlist = new List<Jallavik.Cms.Common.Calendar.WebEventData>();
        }

        public Jallavik.Cms.Common.WebEventCriteria Criteria
        {
            get
            {
                return _criteria;
            }
            set
            {
                _criteria = value;
            }
        }
        public List<Jallavik.Cms.Common.Calendar.WebEventData> eventList
        {
            get
            {
                return _eventlist;
            }
            set
            {
                _eventlist = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        public EventColor backColor
        {
            get
            {
                return _backColor;
            }
            set
            {
                _backColor = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        public SourceType sourceType
        {
            get
            {
                return _sourceType;
            }
            set
            {
                _sourceType = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        public long defaultId
        {
            get
            {
                return _defaultSourceID;
            }
            set
            {
                _defaultSourceID = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        public string queryParam
        {
            get
            {
                return _queryParam;
            }
            set
            {
                _queryParam = value;
            }
        }

        [NotifyParentProperty(true)]
        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        public List<CategoryID> CategoryIDs
        {
            get
            {
                // Created on demand so markup parsing and comparisons never see null.
                if (_taxIDs == null)
                {
                    _taxIDs = new List<CategoryID>();
                }
                return _taxIDs;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [PersistenceMode(PersistenceMode.Attribute)]
        [NotifyParentProperty(true)]
        public long SelectedTaxID
        {
            get
            {
                return _selectedTaxId;
            }
            set
            {
                _selectedTaxId = value;
            }
        }


        /// <summary>
        /// A null argument compares as unequal, and only the exact CalendarDataSource type can
        /// match. Categories and events are checked by count plus membership, not by position or
        /// multiplicity. For example, categories [1, 1, 2] and [1, 2, 2] have equal counts and each
        /// value exists in the other list, so they compare equal. Events match on Id and
        /// LanguageId. Criteria must both be null or have equal cache keys.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null) return (this == obj);
            // make sure it's the right type
            if (obj.GetType() != typeof(CalendarDataSource)) return false;
            CalendarDataSource comp = (CalendarDataSource)obj;
            if (
                comp._backColor == _backColor &&
                comp._defaultSourceID == _defaultSourceID &&
                comp._queryParam == _queryParam &&
                comp._selectedTaxId == _selectedTaxId &&
                comp._sourceType == _sourceType &&
                comp.CategoryIDs.Count == CategoryIDs.Count &&
                CategoryIDs.TrueForAll(
                    delegate(CategoryID c) {
                        return comp.CategoryIDs.Exists(
                            delegate(CategoryID i) {
                                return i.categoryId == c.categoryId;
                            });
                        }) &&
                eventList.Count == comp.eventList.Count &&
                eventList.TrueForAll(
                    delegate(Jallavik.Cms.Common.Calendar.WebEventData e) {
                        return comp.eventList.Exists(
                            delegate(Jallavik.Cms.Common.Calendar.WebEventData s) {
                                return e.Id == s.Id && e.LanguageId == s.LanguageId;
                            });
                        })
                   )
            {
                if (Criteria == null && comp.Criteria == null) return true;
                // When exactly one side has criteria, the sources differ, and this check also
                // keeps ToCacheKey from being called on null.
                if (Criteria == null || comp.Criteria == null) return false;
                if (Criteria.ToCacheKey() == comp.Criteria.ToCacheKey())
                {
                    return true;
                }
            }
            return false;

        }
    }
}
