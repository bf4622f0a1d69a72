/*
 * Connects a RadScheduler to the calendar event service by turning each configured calendar source
 * into appointments and turning scheduler edits back into event calls. GetAppointments rebuilds
 * DataSources, VisibleEvents and RenderedEvents on every call, then builds one appointment per
 * event with an ID of the form folder.event.language_occurrence. Update and Delete parse that ID
 * back to find the event, and Insert reads the folder from the form's attributes. Every call goes
 * through one lazily created WebEventManager. AllowEditing gates all three write methods.
 */
namespace Jallavik.Cms.Controls.CalendarProvider
{
    using System;
    using System.Collections.Generic;
    using System.Web;

    using global::Telerik.Web.UI;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Common.Calendar;
    using Jallavik.Cms.Content.Calendar;

    /// <summary>
    /// The WebCalendar's scheduler provider: the events of its data sources (a calendar folder, a
    /// user's or a group's public calendar, event criteria, a given list) for the scheduler's
    /// visible range, through 030's WebEventManager; appointments saved in the scheduler's forms are
    /// added, updated and deleted there.
    /// </summary>
    public class EventRadScheduleProvider : SchedulerProviderBase
    {
        /// <summary>One calendar whose events are shown.</summary>
        public class CalendarData
        {
            /// <summary>
            /// Set only for folder, user and group sources, so it stays 0 for EventList and
            /// Criteria sources.
            /// </summary>
            public long FolderID { get; set; }
            public SourceType SourceType { get; set; }
            public EventColor BackColor { get; set; }
            /// <summary>
            /// Filled from the source's CategoryIDs and passed as the taxonomy filter when a
            /// folder's events are queried.
            /// </summary>
            public List<long> TaxonomyIDs { get; set; } = new List<long>();
            public long SelectedTaxID { get; set; }
        }

        /// <summary>An event with the calendar it came from; its key is folder.event.language.</summary>
        public class EventInfo
        {
            public EventInfo(CalendarData source, WebEventData eventDefinition)
            {
                Source = source;
                EventDefinition = eventDefinition;
            }

            public CalendarData Source { get; set; }
            public WebEventData EventDefinition { get; set; }

            public override string ToString()
            {
                // Uses the event's own folder only when there is no source, so events from
                // EventList or Criteria sources get 0 here. For folder 12, event 345 and language
                // 1033 the key is "12.345.1033".
                long folder = Source != null ? Source.FolderID : EventDefinition.FolderId;
                return folder + "." + EventDefinition.Id + "." + EventDefinition.LanguageId;
            }

            public static bool ExtractContentID(string key, out long folder, out long id, out int language)
            {
                folder = 0; id = 0; language = 0;
                string[] parts = (key ?? string.Empty).Split('.');
                // The key must have exactly three dot-separated numeric parts. If a later part
                // fails to parse, the earlier outs can still hold parsed values when false is
                // returned.
                return parts.Length == 3 && long.TryParse(parts[0], out folder) && long.TryParse(parts[1], out id) && int.TryParse(parts[2], out language);
            }
        }

        /// <summary>
        /// Never null: a null list becomes an empty one.
        /// </summary>
        private readonly List<CalendarDataSource> _sources;
        private readonly int _language;
        private WebEventManager _manager;

        public EventRadScheduleProvider(List<CalendarDataSource> sources, bool allowEditing, int language, ref RadScheduler owner)
        {
            _sources = sources ?? new List<CalendarDataSource>();
            AllowEditing = allowEditing;
            _language = language;
            displayTemplatePath = "";
            VisibleEvents = new List<EventInfo>();
            RenderedEvents = new List<WebEventData>();
            DataSources = new List<CalendarData>();
        }

        public string displayTemplatePath { get; set; }
        public bool IncludeThemeCss { get; set; }
        public bool AllowEditing { get; private set; }
        public List<CalendarData> DataSources { get; private set; }
        public List<EventInfo> VisibleEvents { get; private set; }
        public List<WebEventData> RenderedEvents { get; private set; }

        /// <summary>
        /// Created on first use and reused for the provider's lifetime. ContentLanguage is
        /// overridden only when a positive language was given; otherwise the manager's own default
        /// stays.
        /// </summary>
        private WebEventManager Manager
        {
            get
            {
                if (_manager == null)
                {
                    _manager = new WebEventManager();
                    if (_language > 0) _manager.RequestInformation.ContentLanguage = _language;
                }
                return _manager;
            }
        }

        /// <summary>The folder a source names: its id, the id in its query parameter, or the owner's public calendar.</summary>
        private long FolderOf(CalendarDataSource source)
        {
            // A value in the query string that parses wins over defaultId. For example, with
            // queryParam "cal" and ?cal=42 the id is 42.
            long id = source.defaultId;
            if (!string.IsNullOrEmpty(source.queryParam) && HttpContext.Current != null)
            {
                long fromQuery;
                if (long.TryParse(HttpContext.Current.Request.QueryString[source.queryParam], out fromQuery)) id = fromQuery;
            }
            // For these sources the id names the owning user or group and is mapped to that
            // owner's public calendar id, or to 0 when there is none.
            if (source.sourceType == SourceType.UserCalendar || source.sourceType == SourceType.GroupCalendar)
            {
                EkEnumeration.WorkSpace space = source.sourceType == SourceType.UserCalendar ? EkEnumeration.WorkSpace.User : EkEnumeration.WorkSpace.Group;
                WebCalendarData calendar = new WebCalendar(Manager.RequestInformation).GetPublicCalendar(space, id);
                return calendar != null ? calendar.Id : 0;
            }
            return id;
        }

        public override IEnumerable<Appointment> GetAppointments(RadScheduler owner)
        {
            List<Appointment> appointments = new List<Appointment>();
            // Cleared so that the lists describe only the range being fetched now.
            DataSources.Clear();
            VisibleEvents.Clear();
            RenderedEvents.Clear();
            // The visible range is sent to the manager in UTC. Only the folder query uses it;
            // EventList and Criteria sources are not limited to it.
            DateTime startUtc = owner.VisibleRangeStart.ToUniversalTime();
            DateTime endUtc = owner.VisibleRangeEnd.ToUniversalTime();
            foreach (CalendarDataSource source in _sources)
            {
                CalendarData data = new CalendarData { SourceType = source.sourceType, BackColor = source.backColor, SelectedTaxID = source.SelectedTaxID };
                foreach (CategoryID c in source.CategoryIDs) data.TaxonomyIDs.Add(c.categoryId);
                List<WebEventData> events;
                if (source.sourceType == SourceType.EventList)
                {
                    events = source.eventList;
                }
                else if (source.sourceType == SourceType.Criteria)
                {
                    events = Manager.GetEventOccurrenceList(source.Criteria);
                }
                else
                {
                    data.FolderID = FolderOf(source);
                    // Sources that resolve to folder 0 are skipped and never added to DataSources.
                    if (data.FolderID == 0) continue;
                    events = Manager.GetEventOccurrenceList(data.FolderID, startUtc, endUtc, data.TaxonomyIDs);
                }
                DataSources.Add(data);
                // Restarts at 0 for each source. The suffix keeps appointment IDs distinct when
                // one event recurs, as in "12.345.1033_0" and "12.345.1033_1", replacing the bare
                // key the appointment was built with.
                int occurrence = 0;
                foreach (WebEventData ev in events)
                {
                    EventInfo info = new EventInfo(data, ev);
                    VisibleEvents.Add(info);
                    RenderedEvents.Add(ev);
                    Appointment appointment = GetAppointmentFromEvent(info);
                    appointment.ID = info + "_" + occurrence++;
                    appointments.Add(appointment);
                }
            }
            return appointments;
        }

        /// <summary>The appointment that shows an event, its colour the source's.</summary>
        public Appointment GetAppointmentFromEvent(EventInfo info)
        {
            if (info == null || info.EventDefinition == null) return null;
            WebEventData ev = info.EventDefinition;
            Appointment appointment = new Appointment(info.ToString(), ev.EventStart, ev.EventEnd, ev.DisplayTitle);
            appointment.Description = ev.Description;
            // With AutoSelect no CssClass is set; otherwise the CSS class is "rsCategory" followed
            // by the colour's enum name.
            if (info.Source != null && info.Source.BackColor != EventColor.AutoSelect)
            {
                appointment.CssClass = "rsCategory" + info.Source.BackColor;
            }
            return appointment;
        }

        /// <summary>Fills an event from the advanced form's values (the keys AdvancedTemplate writes).</summary>
        private static void Fill(WebEventData ev, Appointment appointment)
        {
            ev.DisplayTitle = appointment.Subject;
            // Title falls back to the subject, and Location keeps its current value when the form
            // gives none. AllDay is true only when the attribute equals bool.TrueString exactly.
            ev.Title = appointment.Attributes["Title"] ?? appointment.Subject;
            ev.Location = appointment.Attributes["Location"] ?? ev.Location;
            ev.IsAllDay = appointment.Attributes["AllDay"] == bool.TrueString;
            ev.EventStart = appointment.Start;
            ev.EventEnd = appointment.End;
        }

        public override void Insert(RadScheduler owner, Appointment appointmentToInsert)
        {
            // When editing is off the insert is silently ignored.
            if (!AllowEditing) return;
            WebEventData ev = new WebEventData();
            long folder;
            // A missing or unparsable Folder attribute leaves folder at 0.
            long.TryParse(appointmentToInsert.Attributes["Folder"], out folder);
            ev.FolderId = folder;
            // New events take the language the manager requests in, not one read from the form.
            ev.LanguageId = Manager.RequestInformation.ContentLanguage;
            Fill(ev, appointmentToInsert);
            Manager.Add(ev, appointmentToInsert.Attributes["MetaData"] ?? string.Empty);
        }

        public override void Update(RadScheduler owner, Appointment appointmentToUpdate)
        {
            long folder, id; int language;
            // Splitting at '_' strips the occurrence suffix: "12.345.1033_2" yields id 345 and
            // language 1033. The folder part is parsed but not used to load the event.
            if (!AllowEditing || !EventInfo.ExtractContentID(Convert.ToString(appointmentToUpdate.ID).Split('_')[0], out folder, out id, out language)) return;
            WebEventData ev = Manager.GetItem(id, language);
            Fill(ev, appointmentToUpdate);
            Manager.Update(ev);
        }

        public override void Delete(RadScheduler owner, Appointment appointmentToDelete)
        {
            long folder, id; int language;
            // Uses the same key parsing as Update, so a malformed ID or editing being off means
            // nothing is deleted.
            if (!AllowEditing || !EventInfo.ExtractContentID(Convert.ToString(appointmentToDelete.ID).Split('_')[0], out folder, out id, out language)) return;
            Manager.Delete(id, language);
        }
    }
}
