using System;
using System.ServiceModel;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Content;
using Jallavik.Cms.Framework;
using Jallavik.Cms.Framework.Calendar;
using Jallavik.Cms.Instrumentation;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.Calendar
{
    using System.Collections.Generic;
    using Jallavik.Cms.Interfaces.Context;

    /// <summary>
    /// Public entry point for calendar events. Every member forwards to the service from
    /// WebEventManagerService and adds no checks of its own, so null, zero and out-of-range
    /// arguments reach the service unchanged, and so do its exceptions.
    /// </summary>
    public class WebEventManager : CmsApi<WebEventManager>
    {
        /// <summary>
        /// Starts null and is filled on first use, so a manager that is built but never called
        /// never asks ObjectFactory for a service.
        /// </summary>
        private IWebEventManager _webEventManagerService = null;

        public WebEventManager()
            : base()
        {
        }

        /// <summary>
        /// The access mode goes to the CmsApi base. This class keeps no copy of it, so whatever the
        /// mode changes happens in the base or through RequestInformation.
        /// </summary>
        public WebEventManager(ApiAccessMode mode) : base(mode)
        {

        }

        /// <summary>
        /// Lazy getter. The first read builds the service from RequestInformation and later reads
        /// reuse it, so the service keeps whatever request information was current on that first
        /// read. Nothing guards the null check, so two threads sharing one instance could each
        /// build a service, and the later one wins.
        /// </summary>
        protected IWebEventManager WebEventManagerService
        {
            get
            {
                if (null == _webEventManagerService)
                {
                    // RequestInformation is read here, not in the constructor, so it is taken at
                    // the moment of the first call rather than when the object was built.
                    _webEventManagerService = ObjectFactory.GetWebEventManager(this.RequestInformation);
                }
                return _webEventManagerService;
            }
        }

        /// <summary>
        /// Returns the service's result, not the argument, so callers should use the returned
        /// object to see any values the service fills in on add.
        /// </summary>
        public WebEventData Add(WebEventData eventData)
        {
            return WebEventManagerService.Add(eventData);
        }

        /// <summary>
        /// Returns the service's result as it is; the argument is not refreshed.
        /// </summary>
        public WebEventData Update(WebEventData eventData)
        {
            return WebEventManagerService.Update(eventData);
        }

        public void Delete(long id)
        {
            WebEventManagerService.Delete(id);
        }

        /// <summary>
        /// Creates a variance on a calendar event.  Variances are custom versions of event occurrences that
        /// deviate in some way from the parent event.  Creating a variance does not change the event data,
        /// however in anticipation of saving changes to the new variance, all the event data is copied and 
        /// stored on the variance record.  Imagine an event starting at 3:00pm on Tuesday and is recurring
        /// every Tuesday.  Creating a variance for the occurrence on Tuesday, October 4th and using an
        /// overload of this method that accepts a new start time, may result in the occurrence on Tuesday,
        /// October 4th being deviating from the pattern that your parent event dictates.  The parent event
        /// StartDateTime recurrences will still consult only the parent event, while the new variance object
        /// will take precedence upon rendering that date.
        /// </summary>
        /// <param name="eventId">Parent event ID</param>
        /// <param name="occurrenceStartUtc">Date time of occurrence in UTC</param>
        /// <returns>The newly created Event Variance</returns>
        public WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc)
        {
            // The parent event is left unchanged. The returned variance is what callers edit and
            // pass to Update.
            return WebEventManagerService.CreateVariance(eventId, occurrenceStartUtc);
        }

        /// <summary>
        /// Creates a variance on a calendar event.  Variances are custom versions of event occurrences that
        /// deviate in some way from the parent event.  Creating a variance creates a new calendar event and
        /// a new data in which to edit.  The parent event does not change because of the creation of the
        /// variance, however, if you were to update the new variance event (using the Update method) the
        /// variance would contain a record of that change and would deviate from the parent event when
        /// calendar events are rendered to screen.  
        /// 
        /// Imagine an event starting at 3:00pm on Tuesday and is recurring every Tuesday.  Creating a 
        /// variance for the occurrence on Tuesday, October 4th, and then changing the start time before
        /// saving the event, results in the occurrence on Tuesday, October 4th being deviating from the
        /// pattern that your parent event dictates.  The parent event StartDateTime recurrences will still 
        /// consult only the parent event, while the new variance object will take precedence upon rendering 
        /// that date.
        /// </summary>
        /// <param name="eventId">ID of the calendar event we'll create into a variance as denoted in occurrenceStartUtc</param>
        /// <param name="occurrenceStartUtc">DateTime which defines which occurrence of event will be offered as a variance</param>
        /// <param name="newStartUtc">DateTime, selected by the user, in which does not match the event's default start DateTime</param>
        /// <returns>The newly created Event Variance with Updated DateTimes</returns>
        public WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc, DateTime newStartUtc)
        {
            // Same as the two-argument overload, with newStartUtc also passed through. It is not
            // compared with occurrenceStartUtc here, so the two may be equal.
            return WebEventManagerService.CreateVariance(eventId, occurrenceStartUtc, newStartUtc);
        }

        /// <summary>
        /// Cancels an event occurence.  This logically deletes the event so it will no longer render in
        /// calendars.
        /// </summary>
        /// <param name="eventId">Event ID</param>
        /// <param name="occurrenceStartUtc">DateTime of the occurrence in UTC</param>
        /// <returns>ID of the Event Variance for the newly deleted occurrence</returns>
        public long CancelOccurrence(long eventId, DateTime occurrenceStartUtc)
        {
            // The returned long comes straight from the service; this method does not check it.
            return WebEventManagerService.CancelOccurrence(eventId, occurrenceStartUtc);
        }

        /// <summary>
        /// Gets a single event.
        /// </summary>
        /// <param name="eventId">ID of the event record</param>
        /// <returns>WebEventData for this event</returns>
        public WebEventData GetItem(long eventId)
        {
            return WebEventManagerService.GetItem(eventId);
        }        

        /// <summary>
        /// Gets a list of all events and event occurances in a given calendar.
        /// </summary>
        /// <param name="calendarId">Calendar ID</param>
        /// <returns>List&lt;WebEventData&gt; of all events and event occurances.</returns>
        public List<WebEventData> GetList(long calendarId)
        {
            return WebEventManagerService.GetList(calendarId);
        }

        /// <summary>
        /// Gets a list of all events and event occurances in a given calendar.
        /// </summary>
        /// <param name="calendarId">Calendar ID</param>
        /// <returns>List&lt;WebEventData&gt; of all event occurances based on calendar ID, event StartTimeUTC, and event EndTimeUTC</returns>
        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            // The range goes through unchecked, so an endUtc earlier than startUtc is left for the
            // service to handle.
            return WebEventManagerService.GetList(calendarId, startUtc, endUtc);
        }

        /// <summary>
        /// Gets a list of all events and event occurances.
        /// </summary>
        /// <param name="criteria">GetList criteria</param>
        /// <returns>List&lt;WebEventData&gt; based on criteria passed in as a WebEventCriteria object</returns>
        public List<WebEventData> GetList(WebEventCriteria criteria)
        {
            // Which overload runs depends on the compile-time type of the criteria, so a null
            // literal argument is ambiguous between this and the EventTaxonomyCriteria overload
            // and needs a cast.
            return WebEventManagerService.GetList(criteria);
        }

        /// <summary>
        /// Gets a list of all events and event occurances.
        /// </summary>
        /// <param name="criteria">Event taxonomy criteria</param>
        /// <returns>List&lt;WebEventData&gt; based on criteria passed in as an EventTaxonomyCriteria object</returns>
        public List<WebEventData> GetList(EventTaxonomyCriteria criteria)
        {
            return WebEventManagerService.GetList(criteria);
        }

        /// <summary>
        /// Gets a list of event occurances.
        /// </summary>
        /// <param name="criteria">GetList criteria</param>
        /// <returns>List&lt;WebEventData&gt; based on criteria passed in as a WebEventCriteria object</returns>
        public List<WebEventData> GetEventOccurrenceList(WebEventCriteria criteria)
        {
            return WebEventManagerService.GetEventOccurrenceList(criteria);
        }

        /// <summary>
        /// Gets a list of event occurances.
        /// </summary>
        /// <param name="criteria">Event taxonomy criteria</param>
        /// <returns>List&lt;WebEventData&gt; based on criteria passed in as an EventTaxonomyCriteria object</returns>
        public List<WebEventData> GetEventOccurrenceList(EventTaxonomyCriteria criteria)
        {
            return WebEventManagerService.GetEventOccurrenceList(criteria);
        }

        /// <summary>
        /// Gets a unique Event Occurrence List featured recurring events and variances
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <returns>List&lt;WebEventData&gt; unique list of recurring and non-deleted events</returns>
        public List<WebEventData> GetNonVariantEventList(long calendarId)
        {
            // Without the range overload, the service decides the span of dates covered.
            return WebEventManagerService.GetNonVariantEventList(calendarId);
        }

        /// <summary>
        /// Gets unique Event Occurrences within a calendar.  
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <param name="startUtc">The UTC start DateTime of the selection of events</param>
        /// <param name="endUtc">The UTC end DateTime of the selection of events</param>
        /// <returns>List&lt;WebEventData&gt; list of non-variant events unique within the passed in calendarId and calendar date range</returns>
        public List<WebEventData> GetNonVariantEventList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            return WebEventManagerService.GetNonVariantEventList(calendarId, startUtc, endUtc);
        }

        /// <summary>
        /// Gets a recurring event variance list with the date time of the recurring event reference
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <returns>WebEventVarianceDictionary where Tuple is id of parent event and DateTime of the occurrence who's variance you're looking for</returns>
        public WebEventVarianceDictionary GetVarianceEventList(long calendarId)
        {
            // Keys pair a parent event id with an occurrence start, so a parent event can appear
            // once for each occurrence it has a variance for.
            return WebEventManagerService.GetVarianceEventList(calendarId);
        }

        /// <summary>
        /// Gets a recurring event variance list with the date time of the recurring event reference
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <param name="startUtc">The UTC start DateTime of the selection of events</param>
        /// <param name="endUtc">The UTC end DateTime of the selection of events</param>
        /// <returns>WebEventVarianceDictionary where Tuple is id of parent event and DateTime of the occurrence who's variance you're looking for</returns>
        public WebEventVarianceDictionary GetVarianceEventList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            return WebEventManagerService.GetVarianceEventList(calendarId, startUtc, endUtc);
        }

        /// <summary>
        /// Gets a list of filtered Event Occurrences. Filtration is based on parameter passed in.
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <param name="startUtc">The UTC start DateTime of the selection of events</param>
        /// <param name="endUtc">The UTC end DateTime of the selection of events</param>
        /// <param name="includeMetaData">Meta data is tags which define what programs (including the publisher) has made changes to the event their importance.  IE: The publisher altered an event who's source is Outlook.</param>
        /// <returns>List&lt;WebEventData&gt; List of filtered occurrences</returns>
        public List<WebEventData> GetEventOccurrenceList(
            long calendarId,
            DateTime startUtc,
            DateTime endUtc,
            bool includeMetaData = false)
        {
            // includeMetaData defaults to false, so callers who leave it out get results without
            // metadata.
            return WebEventManagerService.GetEventOccurrenceList(calendarId, startUtc, endUtc, includeMetaData);
        }

        /// <summary>
        /// Gets a list of filtered Event Occurrences. Filtration is based on parameter passed in.
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <param name="startUtc">The UTC start DateTime of the selection of events</param>
        /// <param name="endUtc">The UTC end DateTime of the selection of events</param>
        /// <param name="TaxonomyIds">Filters the results to events within one or more taxonomies</param>
        /// <param name="includeMetaData">Meta data is tags which define what programs (including the publisher) has made changes to the event their importance.  IE: The publisher altered an event who's source is Outlook.</param>
        /// <returns>List&lt;WebEventData&gt; List of filtered occurrences</returns>
        public List<WebEventData> GetEventOccurrenceList(
            long calendarId,
            DateTime startUtc,
            DateTime endUtc,
            List<long> TaxonomyIds,
            bool includeMetaData = false)
        {
            // The TaxonomyIds list goes through as it is; the service decides what null or an
            // empty list means.
            return WebEventManagerService.GetEventOccurrenceList(
                calendarId,
                startUtc,
                endUtc,
                TaxonomyIds,
                includeMetaData);
        }        
    }

    #region Backwards Compatibility
    
    /// <summary>
    /// Web Calendar events management interface
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Calendar.WebCalendarManager")]
    public class WebCalendar : CmsApi<WebCalendar>
    {
        /// <summary>
        /// Lazily created calendar service; see CalendarService.
        /// </summary>
        private IWebCalendar _calendarService = null;

        /// <summary>
        /// Constructor
        /// </summary>
        public WebCalendar()
            : base()
        {
        }

        /// <summary>
        /// The mode is handled only by the CmsApi base, as in WebEventManager.
        /// </summary>
        public WebCalendar(ApiAccessMode mode) : base(mode)
        {

        }

        /// <summary>
        /// Built from RequestInformation on the first read and reused afterwards. There is no
        /// locking, so concurrent first reads can each create one.
        /// </summary>
        protected IWebCalendar CalendarService
        {
            get
            {
                if (null == _calendarService)
                {
                    // ObjectFactory.GetWebCalendar supplies the IWebCalendar that every member of
                    // this class uses.
                    this._calendarService = ObjectFactory.GetWebCalendar(this.RequestInformation);
                }
                return _calendarService;
            }
        }

        /// <summary>
        /// Adds a new calendar
        /// </summary>
        /// <param name="calendar">calendar to add</param>
        public void Add(WebCalendarData calendar)
        {
            // Returns void, so unlike WebEventManager.Add, any data the service sets on the
            // calendar is not handed back from here.
            CalendarService.Add(calendar);
        }

        /// <summary>
        /// Updates a calendar
        /// </summary>
        /// <param name="calendar">calendar to update</param>
        public void Update(WebCalendarData calendar)
        {
            CalendarService.Update(calendar);
        }

        /// <summary>
        /// Deletes a calendar
        /// </summary>
        /// <param name="id">ID of the calendar to delete</param>
        public void Delete(long id)
        {
            CalendarService.Delete(id);
        }

        /// <summary>
        /// Retrieves a calendar
        /// </summary>
        /// <param name="calendarId">Calendar ID</param>
        /// <returns>WebCalendarData containing calendar definition</returns>
        public WebCalendarData GetCalendar(long calendarId)
        {
            return CalendarService.GetCalendar(calendarId);
        }

        /// <summary>
        /// Retrieves a public calendar
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <returns>WebCalendarData if the calendar is public</returns>
        public WebCalendarData GetPublicCalendar(long calendarId)
        {
            // Which calendars count as public, and what is returned for one that is not, is
            // decided by the service.
            return CalendarService.GetPublicCalendar(calendarId);
        }

        /// <summary>
        /// Gets iCalendar feed of a web event calendar
        /// </summary>
        /// <param name="calendarId">Calendar to get the feed from</param>
        /// <returns>string iCalendar equivalent of a web calendar</returns>
        public string GetICalendarFeed(long calendarId)
        {
            // The feed text is returned exactly as the service builds it.
            return CalendarService.GetICalendarFeed(calendarId);
        }
    }

    /// <summary>
    /// Web Event management interface
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Calendar.WebEventManager")]
    public class WebEvent : CmsApi<WebEvent>
    {
        /// <summary>
        /// The same lazy service pattern as WebEventManager, kept separately so this type does not
        /// depend on the newer class.
        /// </summary>
        private IWebEventManager _webEventManagerService = null;

        /// <summary>
        /// Constructor
        /// </summary>
        public WebEvent()
            : base()
        {
        }

        /// <summary>
        /// The mode is handled only by the CmsApi base.
        /// </summary>
        public WebEvent(ApiAccessMode mode) : base(mode)
        {

        }

        /// <summary>
        /// Lazy, unlocked, and tied to the first RequestInformation it reads, the same as in
        /// WebEventManager.
        /// </summary>
        protected IWebEventManager WebEventManagerService
        {
            get
            {
                if (null == _webEventManagerService)
                {
                    // Uses the same factory call as WebEventManager, so both types forward to the
                    // same kind of service.
                    _webEventManagerService = ObjectFactory.GetWebEventManager(this.RequestInformation);
                }
                return _webEventManagerService;
            }
        }

        /// <summary>
        /// Returns void and throws away the service's return value. Code that needs the saved event
        /// should use WebEventManager.Add.
        /// </summary>
        public void Add(WebEventData eventData)
        {
            WebEventManagerService.Add(eventData);
        }

        /// <summary>
        /// Returns void and throws away the updated event the service returns.
        /// </summary>
        public void Update(WebEventData eventData)
        {
            WebEventManagerService.Update(eventData);
        }

        public void Delete(long id)
        {
            WebEventManagerService.Delete(id);
        }

        /// <summary>
        /// Creates a variance on a calendar event.  Variances are custom versions of event occurrences that
        /// deviate in some way from the parent event.  Creating a variance does not change the event data,
        /// however in anticipation of saving changes to the new variance, all the event data is copied and 
        /// stored on the variance record.  Imagine an event starting at 3:00pm on Tuesday and is recurring
        /// every Tuesday.  Creating a variance for the occurrence on Tuesday, October 4th and using an
        /// overload of this method that accepts a new start time, may result in the occurrence on Tuesday,
        /// October 4th being deviating from the pattern that your parent event dictates.  The parent event
        /// StartDateTime recurrences will still consult only the parent event, while the new variance object
        /// will take precedence upon rendering that date.
        /// </summary>
        /// <param name="eventId">Parent event ID</param>
        /// <param name="occurrenceStartUtc">Date time of occurrence in UTC</param>
        /// <returns>The newly created Event Variance</returns>
        public WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc)
        {
            // Forwards unchanged; behaves the same as WebEventManager.CreateVariance.
            return WebEventManagerService.CreateVariance(eventId, occurrenceStartUtc);
        }

        /// <summary>
        /// Creates a variance on a calendar event.  Variances are custom versions of event occurrences that
        /// deviate in some way from the parent event.  Creating a variance creates a new calendar event and
        /// a new data in which to edit.  The parent event does not change because of the creation of the
        /// variance, however, if you were to update the new variance event (using the Update method) the
        /// variance would contain a record of that change and would deviate from the parent event when
        /// calendar events are rendered to screen.  
        /// 
        /// Imagine an event starting at 3:00pm on Tuesday and is recurring every Tuesday.  Creating a 
        /// variance for the occurrence on Tuesday, October 4th, and then changing the start time before
        /// saving the event, results in the occurrence on Tuesday, October 4th being deviating from the
        /// pattern that your parent event dictates.  The parent event StartDateTime recurrences will still 
        /// consult only the parent event, while the new variance object will take precedence upon rendering 
        /// that date.
        /// </summary>
        /// <param name="eventId">ID of the calendar event we'll create into a variance as denoted in occurrenceStartUtc</param>
        /// <param name="occurrenceStartUtc">DateTime which defines which occurrence of event will be offered as a variance</param>
        /// <param name="newStartUtc">DateTime, selected by the user, in which does not match the event's default start DateTime</param>
        /// <returns>The newly created Event Variance with Updated DateTimes</returns>
        public WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc, DateTime newStartUtc)
        {
            return WebEventManagerService.CreateVariance(eventId, occurrenceStartUtc, newStartUtc);
        }

        /// <summary>
        /// Cancels an event occurence.  This logically deletes the event so it will no longer render in
        /// calendars.
        /// </summary>
        /// <param name="eventId">Event ID</param>
        /// <param name="occurrenceStartUtc">DateTime of the occurrence in UTC</param>
        /// <returns>ID of the Event Variance for the newly deleted occurrence</returns>
        public long CancelOccurrence(long eventId, DateTime occurrenceStartUtc)
        {
            return WebEventManagerService.CancelOccurrence(eventId, occurrenceStartUtc);
        }

        /// <summary>
        /// Gets a single event.
        /// </summary>
        /// <param name="eventId">ID of the event record</param>
        /// <returns>WebEventData for this event</returns>
        public WebEventData GetItem(long eventId)
        {
            return WebEventManagerService.GetItem(eventId);
        }

        /// <summary>
        /// Gets a list of all events and event occurances in a given calendar.
        /// </summary>
        /// <param name="calendarId">Calendar ID</param>
        /// <returns>List&lt;WebEventData&gt; of all events and event occurances.</returns>
        public List<WebEventData> GetList(long calendarId)
        {
            return WebEventManagerService.GetList(calendarId);
        }

        /// <summary>
        /// Gets a list of all events and event occurances in a given calendar.
        /// </summary>
        /// <param name="calendarId">Calendar ID</param>
        /// <returns>List&lt;WebEventData&gt; of all event occurances based on calendar ID, event StartTimeUTC, and event EndTimeUTC</returns>
        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            return WebEventManagerService.GetList(calendarId, startUtc, endUtc);
        }

        /// <summary>
        /// Gets a list of all events and event occurances.
        /// </summary>
        /// <param name="criteria">GetList criteria</param>
        /// <returns>List&lt;WebEventData&gt; based on criteria passed in as a WebEventCriteria object</returns>
        public List<WebEventData> GetList(WebEventCriteria criteria)
        {
            return WebEventManagerService.GetList(criteria);
        }

        /// <summary>
        /// Gets a unique Event Occurrence List featured recurring events and variances
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <returns>List&lt;WebEventData&gt; unique list of recurring and non-deleted events</returns>
        public List<WebEventData> GetNonVariantEventList(long calendarId)
        {
            return WebEventManagerService.GetNonVariantEventList(calendarId);
        }

        /// <summary>
        /// Gets unique Event Occurrences within a calendar.  
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <param name="startUtc">The UTC start DateTime of the selection of events</param>
        /// <param name="endUtc">The UTC end DateTime of the selection of events</param>
        /// <returns>List&lt;WebEventData&gt; list of non-variant events unique within the passed in calendarId and calendar date range</returns>
        public List<WebEventData> GetNonVariantEventList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            return WebEventManagerService.GetNonVariantEventList(calendarId, startUtc, endUtc);
        }

        /// <summary>
        /// Gets a recurring event variance list with the date time of the recurring event reference
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <returns>WebEventVarianceDictionary where Tuple is id of parent event and DateTime of the occurrence who's variance you're looking for</returns>
        public WebEventVarianceDictionary GetVarianceEventList(long calendarId)
        {
            return WebEventManagerService.GetVarianceEventList(calendarId);
        }

        /// <summary>
        /// Gets a recurring event variance list with the date time of the recurring event reference
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <param name="startUtc">The UTC start DateTime of the selection of events</param>
        /// <param name="endUtc">The UTC end DateTime of the selection of events</param>
        /// <returns>WebEventVarianceDictionary where Tuple is id of parent event and DateTime of the occurrence who's variance you're looking for</returns>
        public WebEventVarianceDictionary GetVarianceEventList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            return WebEventManagerService.GetVarianceEventList(calendarId, startUtc, endUtc);
        }

        /// <summary>
        /// Gets a list of filtered Event Occurrences. Filtration is based on parameter passed in.
        /// </summary>
        /// <param name="calendarId">Calendar Id</param>
        /// <param name="startUtc">The UTC start DateTime of the selection of events</param>
        /// <param name="endUtc">The UTC end DateTime of the selection of events</param>
        /// <returns>List&lt;WebEventData&gt; List of filtered occurrences</returns>
        public List<WebEventData> GetEventOccurrenceList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            // Passes false for includeMetaData explicitly, so this overload never asks for
            // metadata. WebEventManager's optional parameter defaults to the same value.
            return WebEventManagerService.GetEventOccurrenceList(calendarId, startUtc, endUtc, false);
        }
    }

    #endregion
}
