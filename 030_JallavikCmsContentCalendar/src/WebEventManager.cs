using System;
using System.Collections.Generic;
using System.Collections;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common.Calendar;
using TimeZoneInfo = Jallavik.Cms.Common.TimeZoneInfo;

namespace Jallavik.Cms.Content.Calendar
{

    public class WebEventManager : CmsBusinessObject, IWebEventManager
    {
        #region Members

		// private typed fields
        private EventDal _eventDalInstance = null;
		private EkRequestInformation requestInformation;
        private bool? _previewMode = null;
        private TimeZoneInfo _usertimezone = null;

        #endregion Members

        #region Constructors

        /// <summary>
        /// ctor
        /// </summary>
        public WebEventManager()
        {
            RequestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
        }

        /// <summary>
        /// ctor.
        /// </summary>
        /// <param name="requestInformation">required <see cref="EkRequestInformation"/> argument.</param>
        public WebEventManager(EkRequestInformation requestInformation)
        {
            this.requestInformation = requestInformation;
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets or Sets the value that Indicates whether this instance is in preview mode.
        /// </summary>
        /// <remarks>If not set, it checks if we are in PreviewMode or WorkAreaOperationMode from the underlying <see cref="Jallavik.Cms.Common.EkRequestInformation"/></remarks>
        public bool PreviewMode
        {
            // An explicitly set value takes priority. Otherwise the mode comes from the request's
            // preview or work-area flags.
            get
            {
                if (_previewMode.HasValue)
                {
                    return _previewMode.Value;
                }

                return RequestInformation.PreviewMode || RequestInformation.WorkAreaOperationMode;
            }
            set
            {
                _previewMode = value;
            }
        }

        /// <summary>
        /// <see cref="EkRequestInformation"/> relevant to this business object.
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get
            {
                return this.requestInformation;
            }
            set
            {
                this.requestInformation = value;
            }
        }

        /// <summary>
        /// Gets the current user's time zone.
        /// </summary>
        public TimeZoneInfo UserTimeZone
        {
            get
            {
                // The time zone is resolved once and cached. An empty zone name falls back to the
                // system zone.
                if (null == _usertimezone)
                {
                    if (RequestInformation.UserTimeZone != string.Empty)
                    {
                        _usertimezone = TimeZoneInfo.GetTimeZoneInfo(RequestInformation.UserTimeZone);
                    }
                    else
                    {
                        _usertimezone = TimeZoneInfo.GetSystemTimeZone();
                    }
                }
                return _usertimezone;
            }
        }


        private EventDal EventDal
        {
            get
            {
                // A manager built with a null request cannot reach the data layer. The
                // parameterless constructor gets its request from the provider.
                if (null == this.requestInformation)
                {
                    throw new InvalidOperationException(Errors.RequestInfoNeeded);
                }

                // The data layer instance is created lazily, using whatever request is current at
                // its first use.
                if (_eventDalInstance == null)
                {
                    _eventDalInstance = new EventDal(this.requestInformation);
                }

                return _eventDalInstance;
            }
            set
            {
                _eventDalInstance = value;
            }
        }
        #endregion Properties


        #region Event Retreival

        /// <summary>
        /// Adds an event to the content system.
        /// </summary>
        /// <param name="eventData"><see cref="WebEventData"/> argument.</param>
        /// <param name="MetaXml">XML</param>
        /// <returns>a validated <see cref="WebEventData"/>.</returns>
        public WebEventData Add(WebEventData eventData, string MetaXml)
        {
            // A CallerId of 0 is refused before any write.
            if (0 == RequestInformation.CallerId)
            {
                throw new Exception(GetMessage("com: user does not have permission"));
            }
            SetCallerDetails();
            WebEvent webEvent = GetWebEvent(eventData);
            if (webEvent.Recurrence != null)
            {
                // The recurrence start is forced to the event start before validation, so the
                // pattern is always anchored to the event's own start.
                webEvent.Recurrence.StartDateUtc = webEvent.EventStartUtc;
            }
            ValidationResults valid = webEvent.Validate();
            // For variances this overload keeps only the variance validation result and
            // discards the result of Validate().
            if (webEvent.IsVariance)
                valid = webEvent.ValidateVariance();

            if (!valid.IsValid)
                throw new CmsException(EkFunctions.GetAllValidationMessages(valid));

            // A recurring series definition is its own root, so any parent id is cleared.
            // Variances keep their parent.
            if (webEvent.IsRecurring && !webEvent.IsVariance)
                webEvent.ParentEventId = 0;

            webEvent.Id = EventDal.Add(webEvent, MetaXml);
            // The new id is copied back to the caller's object before cloning, so both the caller
            // and the clone carry it.
            eventData.Id = webEvent.Id;

            return eventData.Clone();
        }

        /// <summary>
        /// Adds an event to the content system.
        /// </summary>
        /// <param name="eventData"><see cref="WebEventData"/> argument.</param>
        /// <returns>a validated <see cref="WebEventData"/>.</returns>
        public WebEventData Add(WebEventData eventData)
        {
            if (0 == RequestInformation.CallerId)
            {
                throw new Exception(GetMessage("com: user does not have permission"));
            }
            SetCallerDetails();
            WebEvent webEvent = GetWebEvent(eventData);
            if (webEvent.Recurrence != null)
            {
                webEvent.Recurrence.StartDateUtc = webEvent.EventStartUtc;
            }
            ValidationResults valid = webEvent.Validate();
            // This overload runs variance validation only for variances, like the MetaXml
            // overload.
            if (webEvent.IsVariance)
                valid = webEvent.ValidateVariance();

            if (!valid.IsValid)
                throw new CmsException(EkFunctions.GetAllValidationMessages(valid));

            if (webEvent.IsRecurring && !webEvent.IsVariance)
                webEvent.ParentEventId = 0;

            webEvent.Id = EventDal.Add(webEvent);
            eventData.Id = webEvent.Id;

            return eventData.Clone();
        }

        /// <summary>
        /// Adds additional event data that is not part of the standard event metadata.
        /// </summary>
        /// <param name="eventData"><see cref="WebEventData"/> with additional event data to save.</param>
        /// <returns>a validated <see cref="WebEventData"/>.</returns>
        public WebEventData AddAdditionalEventData(WebEventData eventData)
        {
            EventDal.AddAdditionalEventData(eventData);
            return eventData.Clone();
        }

        /// <summary>
        /// Updates an event and the corresponding metaXml
        /// </summary>
        /// <param name="eventData">event data that needs to be updated</param>
        /// <returns></returns>
        public WebEventData Update(WebEventData eventData)
        {
            string metaXml = EventDal.getMetaXML(eventData);
            return this.Update(eventData,metaXml);
        }

        /// <summary>
        /// Update the event
        /// </summary>
        /// <param name="eventData"><see cref="WebEventData"/> argument.</param>
        /// <returns>a validated <see cref="WebEventData"/>.</returns>
        public WebEventData Update(WebEventData eventData, string MetaXml)
        {
            SetCallerDetails();
            WebEvent webEvent = GetWebEvent(eventData);
			if (webEvent.Recurrence != null)
            {
                webEvent.Recurrence.StartDateUtc = webEvent.EventStartUtc;
            }
            ValidationResults valid = webEvent.Validate();
            if (!valid.IsValid)
                throw new CmsException(EkFunctions.GetAllValidationMessages(valid));

            // Single events and variances are checked out and overwritten directly. Only series
            // definitions go through the recurring path, which decides what happens to existing
            // variances.
            if (!webEvent.IsRecurring)
            {
                CheckOut(webEvent);
                EventDal.Update(webEvent, MetaXml);
            }
            else if (webEvent.IsVariance)
            {
                CheckOut(webEvent);
                EventDal.Update(webEvent, MetaXml);
            }
            else
            {
                UpdateRecurringEvent(webEvent,MetaXml);
            }
            // The returned value is a clone of the validated WebEvent, not of the caller's object.
            return webEvent.Clone();
        }
	
        /// <summary>
        /// Creates a variance and returns it back
        /// </summary>
        /// <param name="eventId">id of the event</param>
        /// <param name="occurrenceStartUtc">start time of the event</param>
        /// <returns>web event data of the newly created variance</returns>
        public WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc)
        {
            // The event is loaded with the request's content language and preview setting, and the
            // variance is derived from it.
            WebEvent Event = new WebEvent(RequestInformation, GetItem(eventId));
            return new WebEvent(RequestInformation, Event.CreateVariance(occurrenceStartUtc)).Clone();
        }

		public WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc, DateTime newStartUtc)
        {
            WebEventData variance = CreateVariance(eventId, occurrenceStartUtc);
            // Only the returned copy's start is moved. Nothing is saved here.
            variance.EventStartUtc = newStartUtc;
            return variance;
        }

        /// <summary>
        /// Cancels an occurrence of an event
        /// </summary>
        /// <param name="eventId">Identifier of the event to cancel</param>
        /// <param name="occurrenceStartUtc">Start time of the event occurrence to cancel</param>
        /// <returns>Identifier of the cancellation event</returns>
        public long CancelOccurrence(long eventId, DateTime occurrenceStartUtc)
        {
            // The variance built here is used only for its FolderId, ParentEventId and parent
            // occurrence check. It is saved only when no cancellation exists yet and the
            // occurrence is valid.
            WebEvent webEvent = new WebEvent(RequestInformation, CreateVariance(eventId, occurrenceStartUtc));
            // This looks for variances on the occurrence's UTC calendar day, from midnight to the
            // next midnight.
            List<WebEventData> varianceCheck = EventDal.GetEventList(webEvent.FolderId,webEvent.ParentEventId, occurrenceStartUtc.Date, occurrenceStartUtc.Date.AddDays(1), EventReturnType.Both, PreviewMode);
            if(varianceCheck.Count > 0)
            {
                foreach(WebEventData ev in varianceCheck)
                {
                    // A cancellation must match the occurrence start exactly, so a second call
                    // returns the existing id instead of adding a duplicate.
                    if (ev.EventStartUtc == occurrenceStartUtc && ev.IsCancelled)
                        return ev.Id;
                }
            }
            // A return value of 0 means the date is not an occurrence of the parent, and nothing
            // is written.
            if (!webEvent.ParentEvent.IsOccurrenceValid(occurrenceStartUtc))
                return 0;

            webEvent.IsCancelled = true;
            // Add assigns the new Id onto this same object, which is why webEvent.Id holds the
            // cancellation's id afterwards.
            Add(webEvent);
            return webEvent.Id;
        }

        /// <summary>
        /// Deletes an event. If it is a recurring event, it deletes the specified event.
        /// </summary>
        /// <param name="eventId">identifier of event to delete.</param>
        /// <param name="languageId">identifier of the language.</param>
        public void Delete(long eventId, int languageId)
        {
            // Ids below 1 are rejected before any data access.
            if (eventId < 1)
                throw new ArgumentException(Errors.EventIdNeededForDelete);

            EventDal.Delete(eventId, languageId);
        }

        /// <summary>
        /// Deletes an event. If it is a recurring event, it deletes the variances and the event itself.
        /// </summary>
        /// <param name="eventId">identifier of event to delete.</param>
        public void Delete(long eventId)
        {
            if (eventId < 1)
                throw new ArgumentException(Errors.EventIdNeededForDelete);

            EventDal.Delete(eventId);
        }

        /// <summary>
        /// Clears variances to a recurring event
        /// </summary>
        /// <param name="eventId">identifier of recurring event to clear variances.</param>
        public void ClearVariances(long eventId)
        {
            // The delete error message is reused here for a bad id.
            if (eventId < 1)
                throw new ArgumentException(Errors.EventIdNeededForDelete);

            EventDal.DeleteEventVariances(eventId);
        }


        /// <summary>
        /// Gets a event by its ID.
        /// </summary>
        /// <param name="eventId">identifier of event.</param>
        /// <returns><see cref="WebEventData"/></returns>
        public WebEventData GetItem(long eventId)
        {
            return GetItem(eventId, RequestInformation.ContentLanguage);
        }

        /// <summary>
        /// Gets a event by its ID.
        /// </summary>
        /// <param name="eventId">Identifier of requested event.</param>
        /// <param name="languageId">Identifier of the content language</param>
        /// <returns><see cref="WebEventData"/></returns>
        public WebEventData GetItem(long eventId, int languageId)
        {
            return ClonedWebEventData(EventDal.GetEvent(eventId, languageId, PreviewMode));
        }

        /// <summary>
        /// Gets a event by its ID.
        /// </summary>
        /// <param name="eventId">Identifier of requested event.</param>
        /// <param name="languageId">Identifier of the content language</param>
        /// <returns><see cref="WebEventData"/></returns>
        public WebEventData GetItem(long eventId, int languageId, bool preview)
        {
            return ClonedWebEventData(EventDal.GetEvent(eventId, languageId, preview));
        }



        /// <summary>
        /// Gets the specified event list.
        /// </summary>
        /// <param name="folderId">Identifier of the folder</param>
        /// <returns>List of events.</returns>
        public List<WebEventData> GetList(long calendarId)
        {
            // SqlDateTime bounds are used so that the "all dates" range stays within what SQL
            // Server datetime can hold.
            return GetList(calendarId, SqlDateTime.MinValue.Value, SqlDateTime.MaxValue.Value);
        }

        /// <summary>
        /// Gets the specified event list.
        /// </summary>
        /// <param name="folderId">Identifier of the folder</param>
        /// <param name="startUtc">start time</param>
        /// <param name="endUtc">end time</param>
        /// <returns>List of events.</returns>
        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            return EventDal.GetEventList(calendarId, startUtc, endUtc, EventReturnType.Both, PreviewMode);
        }

        /// <summary>
        /// Gets the specified event list.
        /// </summary>
        /// <param name="folderId">Identifier of the folder</param>
        /// <param name="startUtc">start time</param>
        /// <param name="endUtc">end time</param>
        /// <param name="TaxonomyIds">Taxonomy Filter</param>
        /// <param name="LangID">language id</param>
        /// <returns>List of events.</returns>
        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds, int LangID)
        {
            return ClonedWebEventData(EventDal.GetEventList(calendarId, -1, startUtc, endUtc, EventReturnType.Both, TaxonomyIds, LangID, PreviewMode, false));
        }

        public List<WebEventData> GetArchiveList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds, int LangID)
        {
            return ClonedWebEventData(EventDal.GetEventList(calendarId, -1, startUtc, endUtc, EventReturnType.Both, TaxonomyIds, LangID, PreviewMode, true, false));
        }

        /// <summary>
        /// Gets the specified event list.
        /// </summary>
        /// <param name="folderId">Identifier of the folder</param>
        /// <param name="startUtc">start time</param>
        /// <param name="endUtc">end time</param>
        /// <param name="TaxonomyIds">Taxonomy Filter</param>
        /// <returns>List of events.</returns>
        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds)
        {
            return ClonedWebEventData(EventDal.GetEventList(calendarId, -1, startUtc, endUtc, EventReturnType.Both, TaxonomyIds, PreviewMode, false));
        }

        /// <summary>
        /// Gets the specified event list.
        /// </summary>
        /// <param name="folderId">Identifier of the folder</param>
        /// <param name="startUtc">start time</param>
        /// <param name="endUtc">end time</param>
        /// <returns>List of events.</returns>
        public List<WebEventData> GetList(EventTaxonomyCriteria criteria)
        {
            return ClonedWebEventData(EventDal.GetEventList(criteria));
        }

        /// <summary>
        /// Returns list of events based on criteria provided.
        /// </summary>
        /// <param name="criteria"><see cref="EventCriteria"/> argument.</param>
        /// <returns></returns>
        public List<WebEventData> GetList(WebEventCriteria criteria)
        {
            return ClonedWebEventData(EventDal.GetEventList(criteria));
        }

        List<WebEventData> IWebEventManager.GetListRef(ref WebEventCriteria criteria)
        {
            // Criteria are sent to the taxonomy overload when their runtime type allows it,
            // because overload resolution alone would pick the base overload.
            if (criteria is EventTaxonomyCriteria)
            {
                return GetList(criteria as EventTaxonomyCriteria);
            }
            return GetList(criteria);
        }


        /// <summary>
        /// Gets a event by its ID.
        /// </summary>
        /// <param name="eventId">identifier of event.</param>
        /// <returns><see cref="WebEventData"/></returns>
        public List<WebEventData> GetNonVariantEventList(long calendarId)
        {
            return GetNonVariantEventList(calendarId, SqlDateTime.MinValue.Value, SqlDateTime.MaxValue.Value);
        }

        /// <summary>
        /// Gets a event by its ID.
        /// </summary>
        /// <param name="eventId">identifier of event.</param>
        /// <returns><see cref="WebEventData"/></returns>
        public List<WebEventData> GetNonVariantEventList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            return ClonedWebEventData(EventDal.GetEventList(calendarId, startUtc, endUtc, EventReturnType.EventDefinitions, PreviewMode));
        }

        public WebEventVarianceDictionary GetVarianceEventList(long calendarId)
		{
            return GetVarianceEventList(calendarId, SqlDateTime.MinValue.Value, SqlDateTime.MaxValue.Value);
		}
        public WebEventVarianceDictionary GetVarianceEventList(long calendarId, long eventId)
        {
            List<WebEventData> eventlist = EventDal.GetVarianceList(eventId);
            WebEventVarianceDictionary outlist = new WebEventVarianceDictionary();
            
            foreach (WebEventData wed in eventlist)
            {
                // Variances are grouped by ParentEventId, so each series maps to its own
                // variances. The calendarId argument is not used in this overload.
                if (outlist.ContainsKey(wed.ParentEventId))
                {
                    outlist[wed.ParentEventId].Add(wed);
                }
                else
                {
                    List<WebEventData> newlist = new List<WebEventData>();
                    newlist.Add(wed);
                    outlist.Add(wed.ParentEventId, newlist);
                }
            }

            return ClonedWebEventData(outlist);
        }
        public WebEventVarianceDictionary GetVarianceEventList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            // Only variances are loaded here. They are keyed by ParentEventId so that occurrence
            // expansion can look them up by event Id.
            List<WebEventData> eventlist = EventDal.GetEventList(calendarId, startUtc, endUtc, EventReturnType.Variances, PreviewMode);
            WebEventVarianceDictionary outlist = new WebEventVarianceDictionary();

            
            foreach (WebEventData wed in eventlist)
            {
                if (outlist.ContainsKey(wed.ParentEventId))
                {
                    outlist[wed.ParentEventId].Add(wed);
                }
                else
                {
                    List<WebEventData> newlist = new List<WebEventData>();
                    newlist.Add(wed);
                    outlist.Add(wed.ParentEventId, newlist);
                }
            }

            return ClonedWebEventData(outlist);
        }

        /// <summary>
        /// Returns event occurrences to <see cref="Jallavik.Cms.Common.WebEvent"/> reccurences
        /// </summary>
        /// <param name="calendarId">calendar identifier to filter on</param>
        /// <param name="startUtc">event start time</param>
        /// <param name="endUtc">event end time</param>
        /// <returns>list of event occurrences</returns>
        public List<WebEventData> GetEventOccurrenceList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds, bool includeMetaData = false)
        {
            List<WebEventData> returnList = new List<WebEventData>();
            // Only definitions are loaded here. The variances are fetched separately for the same
            // range and attached per recurring event, so they replace the matching generated
            // occurrences.
            List<WebEventData> events = EventDal.GetEventList(calendarId, -1, startUtc, endUtc, EventReturnType.EventDefinitions, TaxonomyIds, PreviewMode, includeMetaData);
            WebEventVarianceDictionary variances = this.GetVarianceEventList(calendarId, startUtc, endUtc);

            foreach (WebEventData thisEvent in events)
            {
                // Non-recurring events are passed through as they are. Only recurring ones are
                // expanded into occurrences.
                if (thisEvent.Recurrence.RecurrenceType == RecurrenceType.None)
                {
                    returnList.Add(thisEvent);
                }
                else
                {
                    WebEvent ev = GetWebEvent(thisEvent);
					List<WebEventData> recurringEvents;
                    
                    if (variances.ContainsKey(ev.Id))
                    {
                        recurringEvents = ev.GetEventOccurrenceList(startUtc, endUtc, variances[ev.Id]);
                    }
                    else
                    {
                        recurringEvents = ev.GetEventOccurrenceList(startUtc, endUtc);
                    }

                    returnList.AddRange(recurringEvents);
                }
            }

            // Occurrences are trimmed by start time only. An occurrence that starts before
            // startUtc but runs into the range is dropped, and one that starts exactly on either
            // bound is kept.
            returnList.RemoveAll(delegate(WebEventData wed) { return (wed.EventStartUtc < startUtc) || (wed.EventStartUtc > endUtc); });
            return ClonedWebEventData(returnList);
        }
        public List<WebEventData> GetEventOccurrenceList(long calendarId, DateTime startUtc, DateTime endUtc, bool includeMetaData = false)
        {
            return GetEventOccurrenceList(calendarId, startUtc, endUtc, new List<long>(), includeMetaData);
        }
        public List<WebEventData> GetEventOccurrenceList(EventTaxonomyCriteria criteria)
        {
            CriteriaFilter<EventProperty> EventStartTimeRange = criteria.FindFieldFilter(EventProperty.EventStartTime);
            CriteriaFilter<EventProperty> EventEndTimeRange = criteria.FindFieldFilter(EventProperty.EventEndTime);
            // A missing start or end filter leaves the range open, using DateTime.MinValue or
            // MaxValue.
            DateTime startTime = EventStartTimeRange != null ? (DateTime)EventStartTimeRange.Value : DateTime.MinValue;
            DateTime endTime = EventEndTimeRange != null ? (DateTime)EventEndTimeRange.Value : DateTime.MaxValue;
            // Paging is applied here in memory, not by the data layer, because one stored event
            // expands into many occurrences. The caller's page settings are saved so they can be
            // put back afterwards.
            Int32 pgNo = criteria.PagingInfo.CurrentPage;
            Int32 pgSize = criteria.PagingInfo.RecordsPerPage;
            // The data layer is asked for page 0 with 10000 rows so that it returns all
            // definitions and variances at once. Any definitions or variances beyond 10000 rows
            // never reach the expansion below.
            criteria.PagingInfo.CurrentPage = 0;
            criteria.PagingInfo.RecordsPerPage = 10000;

            List<WebEventData> returnList = new List<WebEventData>();
            List<WebEventData> events = EventDal.GetEventList(criteria);
            // Only definitions are expanded here. Each one gets the variances from the same result
            // set whose ParentEventId matches its Id, so each variance can stand in for the
            // occurrence it changes.
            foreach (WebEventData thisEvent in events.FindAll(v => v.IsVariance == false))
            {
                List<WebEventData> eventList = events.FindAll(v => v.ParentEventId == thisEvent.Id);
                returnList.AddRange(GetWebEvent(thisEvent).GetEventOccurrenceList(startTime, endTime, eventList));
            }
            // Occurrences are sorted by start so that a page is a contiguous slice of time across
            // every event.
            returnList.Sort((x, y) => x.EventStartUtc.CompareTo(y.EventStartUtc));
            // The caller's paging is restored, and TotalRecords is set to the expanded occurrence
            // count, not the number of stored rows.
            criteria.PagingInfo.CurrentPage = pgNo;
            criteria.PagingInfo.RecordsPerPage = pgSize;
            criteria.PagingInfo.TotalRecords = returnList.Count;
            // CurrentPage is treated as 1-based. For example, page 3 with 20 per page skips 40
            // items and takes the next 20. Page 0 would give a negative skip, which Skip treats as
            // zero.
            return ClonedWebEventData(returnList).Skip((pgNo - 1) * pgSize).Take(pgSize).ToList();
        }


        public List<WebEventData> GetEventOccurrenceList(WebEventCriteria criteria)
        {
            CriteriaFilter<EventProperty> EventStartTimeRange = criteria.FindFieldFilter(EventProperty.EventStartTime);
            CriteriaFilter<EventProperty> EventEndTimeRange = criteria.FindFieldFilter(EventProperty.EventEndTime);
            DateTime startTime = EventStartTimeRange != null ? (DateTime)EventStartTimeRange.Value : DateTime.MinValue;
            DateTime endTime = EventEndTimeRange != null ? (DateTime)EventEndTimeRange.Value : DateTime.MaxValue;
            // This does the same in-memory expansion and paging as the EventTaxonomyCriteria
            // overload. Keep the two in step.
            Int32 pgNo = criteria.PagingInfo.CurrentPage;
            Int32 pgSize = criteria.PagingInfo.RecordsPerPage;
            criteria.PagingInfo.CurrentPage = 0;
            criteria.PagingInfo.RecordsPerPage = 10000;

            List<WebEventData> returnList = new List<WebEventData>();
            List<WebEventData> events = EventDal.GetEventList(criteria);
            foreach (WebEventData thisEvent in events.FindAll(v => v.IsVariance == false))
            {
                List<WebEventData> eventList = events.FindAll(v => v.ParentEventId == thisEvent.Id);
                returnList.AddRange(GetWebEvent(thisEvent).GetEventOccurrenceList(startTime, endTime, eventList));
            }
            returnList.Sort((x, y) => x.EventStartUtc.CompareTo(y.EventStartUtc));
            criteria.PagingInfo.CurrentPage = pgNo;
            criteria.PagingInfo.RecordsPerPage = pgSize;
            criteria.PagingInfo.TotalRecords = returnList.Count;
            return ClonedWebEventData(returnList).Skip((pgNo - 1) * pgSize).Take(pgSize).ToList();
        }


        /// <summary>
        /// Returns ICalendar string of a calendar object.  String is formatted to ICalendar Specification version 2.0 (RFC#2445 / 5545)
        /// </summary>
        /// <param name="calendarId">Calendar object needing ICalendar string</param>
        /// <returns>ICalendar formatted string</returns>
        public string GetCalendarICalendarString(WebCalendarData calendar)
        {
            WebCalendar webCalendar = new WebCalendar(RequestInformation);
            return webCalendar.GetICalendarFeed(calendar);
        }

        /// <summary>
        /// Returns ICalendar string of a calendar object Id.  String is formatted to ICalendar Specification version 2.0 (RFC#2445 / 5545)
        /// </summary>
        /// <param name="id">Id of calendar</param>
        /// <returns>ICalendar formatted string</returns>
        public string GetCalendarICalendarString(long calendarid)
        {
            WebCalendar webCalendar = new WebCalendar(RequestInformation);
            return webCalendar.GetICalendarFeed(calendarid);
        }

        /// <summary>
        /// Returns ICalendar string of a WebEventData object (requires an event id as input).  String is formatted to ICalendar Specification version 2.0 (RFC#2445 / 5545)
        /// </summary>
        /// <param name="eventid">Id of event data</param>
        /// <returns>ICalendar formatted string</returns>
        public string GetEventICalendarString(long eventid)
        {
            return GetEventICalendarString(eventid, false);
        }

        /// <summary>
        /// Returns ICalendar string of a WebEventData object (requires an event id as input).  String is formatted to ICalendar Specification version 2.0 (RFC#2445 / 5545)
        /// </summary>
        /// <param name="eventid">Id of event data</param>
        /// <param name="wrap">Include calendar header and footer information</param>
        /// <returns>ICalendar formatted string</returns>
        public string GetEventICalendarString(long eventid, bool wrap)
        {
            WebEventData eventData = GetItem(eventid);
            // A variance is exported as its whole parent series, so the parent is loaded instead.
            if (eventData.IsVariance)
            {
                eventData = GetItem(eventData.ParentEventId);
            }
            WebEvent webEvent = GetWebEvent(eventData);
            if (wrap)
            {
                StringBuilder returnString = new StringBuilder();
                List<WebEventData> webEventList = new List<WebEventData>();
                webEventList.Add(eventData);
                returnString.Append(BuildICalendarOpenString(webEventList));
                returnString.Append(webEvent.ToICalendarString());
                // The open string ends each line, so the closing tag follows the event text
                // directly.
                returnString.Append("END:VCALENDAR");
                return returnString.ToString();
            }
            else
            {
                return webEvent.ToICalendarString();
            }
        }

        /// <summary>
        /// Returns ICalendar string of a WebEventData object.  String is formatted to ICalendar Specification version 2.0 (RFC#2445 / 5545)
        /// </summary>
        /// <param name="eventData">Event data used to create iCalendar string</param>
        /// <returns>ICalendar formatted string</returns>
        public string GetEventICalendarString(WebEventData eventData)
        {
            return GetEventICalendarString(eventData, false);
        }

        /// <summary>
        /// Returns ICalendar string of a WebEventData object.  String is formatted to ICalendar Specification version 2.0 (RFC#2445 / 5545)
        /// </summary>
        /// <param name="eventData">Event data used to create iCalendar string</param>
        /// <param name="wrap">Include calendar header and footer information</param>
        /// <returns>ICalendar formatted string</returns>
        public string GetEventICalendarString(WebEventData eventData, bool wrap)
        {
            WebEvent webEvent = GetWebEvent(eventData);
            if (wrap)
            {
                StringBuilder returnString = new StringBuilder();
                List<WebEventData> webEventList = new List<WebEventData>();
                webEventList.Add(webEvent);
                returnString.Append(BuildICalendarOpenString(webEventList));
                returnString.Append(webEvent.ToICalendarString());
                returnString.Append("END:VCALENDAR");
                return returnString.ToString();
            }
            else
            {
                return webEvent.ToICalendarString();
            }
        }

        /// <summary>
        /// Provided the specified event as a single instance, this creates the icalendar string to represent the event, but as a
        /// series of events, with the supplied variances as exceptions on the dates they occur.
        /// </summary>
        /// <param name="eventData">Base event data for all instances, recurrence rules, non-variant event rules</param>
        /// <param name="variances">Supplied variances on the recurring base event instance</param>
        /// <returns>ICalendar formatted string</returns>
        public string GetEventICalendarString(WebEventData eventData, List<WebEventData> variances)
        {
            return GetWebEvent(eventData).ToICalendarString(variances);
        }
        #endregion Event Retreival

		#region Private Methods

        /// <summary>
        /// Everything returned to callers is a clone, so callers never hold objects the data layer
        /// may have produced. A null input is passed through as null.
        /// </summary>
        private WebEventData ClonedWebEventData(WebEventData source)
        {
            if (source != null)
            {
                source = source.Clone();
            }
            return source;
        }

        private List<WebEventData> ClonedWebEventData(List<WebEventData> source)
        {
            if (source != null)
            {
                List<WebEventData> result = new List<WebEventData>();
                source.ForEach(delegate(WebEventData wed)
                {
                    result.Add(wed.Clone());
                });
                source = result;
            }
            return source;
        }

        /// <summary>
        /// This deep-clones the dictionary, cloning each variance list in turn.
        /// </summary>
        private WebEventVarianceDictionary ClonedWebEventData(WebEventVarianceDictionary source)
        {
            if (source != null)
            {
                WebEventVarianceDictionary result = new WebEventVarianceDictionary();
                foreach (long item in source.Keys)
                {
                    result.Add(item, ClonedWebEventData(source[item]));
                }
                source = result;
            }
            return source;
        }

        private void CheckOut(WebEventData eventData)
        {
            EventDal.CheckEventOut(eventData.Id, eventData.LanguageId);
        }

        private void CheckIn(WebEventData eventData)
        {
            EventDal.CheckEventIn(eventData.Id, eventData.LanguageId);
        }

        /// <summary>
        /// Handles Update for Recurring events sent through the standard update method signature (human facing)
        /// </summary>
        /// <param name="eventData">WebEventData object to be updated</param>
        /// <param name="metaXml">metaXml to be passed </param>
        /// <returns></returns>
        private WebEventData UpdateRecurringEvent(WebEventData eventData, string metaXml)
		{
            // The stored version is read so it can be compared with the incoming one.
            WebEvent oldWebEvent = EventDal.GetEvent(eventData.Id, eventData.LanguageId);
            
            //non-recurring event
            if (!oldWebEvent.IsRecurring)
            {
                EventDal.CheckEventOut(eventData.Id, eventData.LanguageId);
                EventDal.Update(eventData, metaXml);
                return eventData;
            }

            // if any of the recurrence data has changed, all of the variances become void and
            // only the recurring event
            // should be updated. If only metadata has changed, then build a change set. In this case, there is no
            // check to see if the non-recurring data has changed. Doing this would be ideal, but has
            // no value in the UI at this time.
            if (eventData.Recurrence.RecurrenceType != oldWebEvent.Recurrence.RecurrenceType ||
                eventData.Recurrence.DayOfMonth != oldWebEvent.Recurrence.DayOfMonth ||
                eventData.Recurrence.Days != oldWebEvent.Recurrence.Days ||
                eventData.Recurrence.EndDateUtc.Date != oldWebEvent.Recurrence.EndDateUtc.Date ||
                eventData.Recurrence.Month != oldWebEvent.Recurrence.Month ||
                eventData.Recurrence.RecurrenceMultiple != oldWebEvent.Recurrence.RecurrenceMultiple ||
                eventData.EventStartUtc.Date != oldWebEvent.EventStartUtc.Date)
            {
                // The variances are deleted before the update because they refer to occurrences
                // the new pattern may no longer produce.
                EventDal.DeleteEventVariances(eventData.Id);
                EventDal.CheckEventOut(eventData.Id, eventData.LanguageId);
                EventDal.Update(eventData, metaXml);
            }
            else
            {
                // The change set is built from the old and new versions before the stored event is
                // overwritten.
                EventDal.UpdateEventSeries(oldWebEvent, eventData, metaXml);
                EventDal.CheckEventOut(eventData.Id, eventData.LanguageId);
                EventDal.Update(eventData, metaXml);
            }
            return eventData;
		}

        /// <summary>
        /// Handles Update for Recurring events sent through the standard update method signature (human facing)
        /// </summary>
        /// <param name="eventData">WebEventData object to be updated</param>
        /// <returns></returns>
        private WebEventData UpdateRecurringEvent(WebEventData eventData)
        {
            UpdateRecurringEvent(eventData, "");
            return eventData;
        }

		/// <summary>
		/// A WebEventData that is already a WebEvent is used as it is, not wrapped, so changes made
		/// to it reach the caller's object.
		/// </summary>
		private WebEvent GetWebEvent(WebEventData eventData)
		{
            WebEvent evt = eventData as WebEvent;
            if (evt == null)
            {
                evt = new WebEvent(RequestInformation, eventData);
            }
            return evt;
		}

        private string BuildICalendarOpenString(List<WebEventData> webEvent)
        {
            StringBuilder openString = new StringBuilder();
            openString.AppendLine("BEGIN:VCALENDAR");
            openString.AppendLine("METHOD:PUBLISH");
            openString.AppendLine("PRODID:Jallavik CMS400.Net " + RequestInformation.Version + "." + RequestInformation.BuildNumber);
            openString.AppendLine("VERSION:2.0");
            List<string> tzAdded = new List<string>();
            foreach (WebEventData evt in webEvent)
            {
                // A time zone section is written once per distinct display name, even when several
                // events share that zone.
                if (!tzAdded.Contains(evt.OriginalTimeZone.DisplayName))
                {
                    openString.Append(evt.OriginalTimeZone.GetICalTimeZoneSection());
                    tzAdded.Add(evt.OriginalTimeZone.DisplayName);
                }
            }
            return openString.ToString();
        }

        private void SetCallerDetails()
        {
            // For admins and members of the Calendar or Collaborator roles, CallerId is replaced
            // by UserId, and the authentication token is reloaded for that user.
            if (User.IsUserIdAdmin(RequestInformation.CallerId) || User.IsARoleMember(Convert.ToInt64(EkEnumeration.CmsRoleIds.Calendar), RequestInformation.CallerId, false) || User.IsARoleMember(Convert.ToInt64(EkEnumeration.CmsRoleIds.Collaborator), RequestInformation.CallerId, false))
            {
                this.RequestInformation.CallerId = RequestInformation.UserId;
                Jallavik.Cms.DataIO.EkSiteRW siteRW = new Jallavik.Cms.DataIO.EkSiteRW(RequestInformation);
                Hashtable userData = siteRW.GetUserIdentity(RequestInformation.UserId);
                // This throws if the identity lookup returns no AuthenticationToken entry.
                this.RequestInformation.AuthenticationToken = userData["AuthenticationToken"].ToString();
            }
        }
	    #endregion Private Methods

    }
}
