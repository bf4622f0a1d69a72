using System;
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using static Jallavik.Cms.ObjectFactory;
using Jallavik.Cms.User;
using Microsoft.Practices.Unity;
namespace Jallavik.Cms.Framework.Services.Calendar
{
    /// <summary>
    /// Enhanced Service Client for Web Event.
    /// </summary>
    public class WebEventServiceClient : ServiceClient<IWebEventManager>, IWebEventManager
    {
        /// <summary>
        /// Parameterless constructor used by Unity; it targets WebEventService.svc.
        /// </summary>
        [InjectionConstructor]
        public WebEventServiceClient()
            : base( "WebEventService.svc" )
        {
        }

        public WebEventServiceClient(string authenticationToken)
            : base( "WebEventService.svc", authenticationToken )
        {
        }

        #region Add

        /// <summary>
        /// Add a web event.
        /// </summary>
		/// <param name="eventData">The event data</param>
		/// <returns>The event data</returns>
        public WebEventData Add(WebEventData eventData)
        {
            try
            {
                WebEventData result = this.ServiceInstance.Add( eventData );
                // The new Id is copied onto the caller's event; the service result is what is
                // returned.
                eventData.Id = result.Id;

                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Add a web event.
        /// </summary>
        /// <param name="eventData">The event data</param>
        /// <param name="MetaXml">The MetaXML</param>
        /// <returns>The event data</returns>
        public WebEventData Add(WebEventData eventData, string MetaXml)
        {
            // Unlike the single-argument Add, this overload does not copy the new Id onto the
            // caller's eventData, so callers must read it from the returned object.
            try
            {
                return this.ServiceInstance.Add( eventData, MetaXml );
            }
            finally
            {
                this.CloseService();
            }        
        }
        #endregion

        #region Update

        /// <summary>
        /// Updates a web event.
        /// </summary>
        /// <param name="eventData">The event to be updated.</param>
        public WebEventData Update(WebEventData eventData)
        {
            try
            {
                return this.ServiceInstance.Update( eventData );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates a web event.
        /// </summary>
        /// <param name="eventData">The event to be updated.</param>
        /// <param name="MetaXml">The MetaXML</param>
        public WebEventData Update(WebEventData eventData, string MetaXml)
        {
            try
            {
                return this.ServiceInstance.Update( eventData, MetaXml );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Adds instance eventData to a web event.
        /// </summary>
        /// <param name="eventData">The event to be updated.</param>
        public WebEventData AddAdditionalEventData(WebEventData eventData)
        {
            try
            {
                // Returns the service's event; the caller's eventData is not updated locally.
                return this.ServiceInstance.AddAdditionalEventData( eventData );
            }
            finally
            {
                this.CloseService();
            }        
        }

        #endregion

		#region Cancel

		/// <summary>
		/// Cancel an occurrence of a recurring event.
		/// This will only work for a recurring event instance at present.
		/// </summary>
		/// <param name="eventId">The Id of the event to be updated</param>
		/// <param name="occurrenceStartUtc">The occurrenceStartUtc property of the occurrences to cancel.</param>
		/// <returns>The Id of the record marking the occurrence as cancelled.</returns>
		public long CancelOccurrence(long eventId, DateTime occurrenceStartUtc)
		{
			try
			{
				// Returns the id of the record that marks the occurrence as cancelled, not the
				// event id.
				return this.ServiceInstance.CancelOccurrence( eventId, occurrenceStartUtc );
			}
			finally
			{
				this.CloseService();
			}
		}

		#endregion

        #region CreateVariance

        /// <summary>
        /// Creates a variance from a recurring event instance based on the occurrence start time.
        /// </summary>
        /// <param name="eventId">The ID of the event in the recurring event instance.</param>
        /// <param name="occurrenceStartUtc">The event start time for an occurrence to retrieve.</param>
        /// <param name="newStartUtc">The new event date start to set</param>
        /// <returns>The event created.</returns>
        public WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc, DateTime newStartUtc)
        {
            try
            {
                // The occurrence is chosen by its UTC start, so a local time passed in will not
                // match the occurrence.
                return this.ServiceInstance.CreateVariance( eventId, occurrenceStartUtc, newStartUtc );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Creates a variance from a recurring event instance based on the occurrence start time.
        /// </summary>
        /// <param name="eventId">The ID of the event in the recurring event instance.</param>
        /// <param name="occurrenceStartUtc">The event start time for an occurrence to retrieve.</param>
        /// <returns>A new event that is a variance of the recurring event.</returns>
        public WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc)
        {
            try
            {
                // Without newStartUtc the variance keeps its occurrence time as it is.
                return this.ServiceInstance.CreateVariance( eventId, occurrenceStartUtc );
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion
        
        #region Delete

        /// <summary>
        /// Deletes the specified event. If the event is a recurring event all associated data will also be deleted.
        /// </summary>
        /// <param name="eventId">The ID of the event to delete.</param>
        public void Delete(long eventId)
        {
            try
            {
                this.ServiceInstance.Delete( eventId );
            }
            finally
            {
                this.CloseService();
            }        
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Gets a web event.
        /// </summary>
        /// <param name="eventId">The Id of the event to retrieve.</param>
        /// <returns>The event identified by the specified ID.</returns>
        public WebEventData GetItem(long eventId)
        {
            try
            {
                return this.ServiceInstance.GetItem( eventId );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a web event.
        /// </summary>
        /// <param name="eventId">The Id of the event to retrieve.</param>
        /// <param name="languageId">The language in which the event should be retrieved.</param>
        /// <returns>The event identified by the specified ID.</returns>
        public WebEventData GetItem(long eventId, int languageId)
        {
            try
            {
                return this.ServiceInstance.GetItem( eventId, languageId );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a web event.
        /// </summary>
        /// <param name="eventId">The Id of the event to retrieve.</param>
        /// <param name="languageId">The language in which the event should be retrieved.</param>
        /// <param name="preview"></param>
        /// <returns>The event identified by the specified ID.</returns>
        public WebEventData GetItem(long eventId, int languageId, bool preview)
        {
            try
            {
                return this.ServiceInstance.GetItem( eventId, languageId, preview );
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion

        #region GetEventICalendarString

        /// <summary>
        /// Gets an iCalendar-compatible string of events and other information for the
        /// specified calendar.
        /// </summary>
        /// <param name="calendarid">The ID of the calendar to get the iCalendar-formatted string of.</param>
        /// <returns>An iCalendar-compatible string of events and other information.</returns>
        public string GetCalendarICalendarString(long calendarid)
        {
            try
            {
                return this.ServiceInstance.GetCalendarICalendarString( calendarid );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets an iCalendar-compatible string of events and other information for the
        /// specified event.
        /// </summary>
        /// <param name="eventid">The ID of the event to get the iCalendar-formatted string of.</param>
        /// <returns>An iCalendar-compatible string of events and other information.</returns>
        public string GetEventICalendarString(long eventid)
        {
            try
            {
                return this.ServiceInstance.GetEventICalendarString( eventid );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets an iCalendar-compatible string of events and other information for the
        /// specified event.
        /// </summary>
        /// <param name="eventid">The ID of the event to get the iCalendar-formatted string of.</param>
        /// <param name="wrap">True to include the BEGIN....END markup.</param>
        /// <returns>An iCalendar-compatible string of events and other information.</returns>
        public string GetEventICalendarString(long eventid, bool wrap)
        {
            try
            {
                // wrap selects whether the iCalendar BEGIN/END markup is included around the
                // event.
                return this.ServiceInstance.GetEventICalendarString( eventid, wrap );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets an iCalendar-compatible string of events and other information for the
        /// specified event.
        /// </summary>
        /// <param name="eventData">The event to get the iCalendar-formatted string of.</param>
        /// <returns>An iCalendar-compatible string of events and other information.</returns>
        public string GetEventICalendarString(WebEventData eventData)
        {
            try
            {
                return this.ServiceInstance.GetEventICalendarString( eventData );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets an iCalendar-compatible string of events and other information for the
        /// specified event.
        /// </summary>
        /// <param name="eventData">The event to get the iCalendar-formatted string of.</param>
        /// <param name="wrap">True to include the BEGIN....END markup.</param>
        /// <returns>An iCalendar-compatible string of events and other information.</returns>
        public string GetEventICalendarString(WebEventData eventData, bool wrap)
        {
            try
            {
                return this.ServiceInstance.GetEventICalendarString( eventData, wrap );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets an iCalendar-compatible string of events and other information for the
        /// specified event.
        /// </summary>
        /// <param name="eventData">The event to get the iCalendar-formatted string of.</param>
        /// <param name="variances">The variances of the event.</param>
        /// <returns>An iCalendar-compatible string of events and other information.</returns>
        public string GetEventICalendarString(WebEventData eventData, List<WebEventData> variances)
        {
            try
            {
                // The variances are passed alongside the event so the service can write the
                // exceptions into one string.
                return this.ServiceInstance.GetEventICalendarString( eventData, variances );
            }
            finally
            {
                this.CloseService();
            }        
        }

        #endregion

        #region List Retrieval

        public List<WebEventData> GetList(EventTaxonomyCriteria criteria)
        {
            try
            {
                // EventTaxonomyCriteria is passed as a WebEventCriteria, and only TotalRecords is
                // copied back into the caller's paging info.
                WebEventCriteria tmp = criteria;
                List<WebEventData> result = this.ServiceInstance.GetListRef( ref tmp );
                criteria.PagingInfo.TotalRecords = tmp.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<WebEventData> GetList(WebEventCriteria criteria)
        {
            try
            {
                // A local copy takes the ref result so the caller keeps its own criteria instance
                // and receives only the total.
                WebEventCriteria tmp = criteria;
                List<WebEventData> result = this.ServiceInstance.GetListRef( ref tmp );
                criteria.PagingInfo.TotalRecords = tmp.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }
        /// <summary>
        /// Routed through GetList so the caller's criteria receives the total rather than being
        /// replaced through the ref.
        /// </summary>
        List<WebEventData> IWebEventManager.GetListRef(ref WebEventCriteria criteria)
        {
            return GetList( criteria );
        }

        #endregion

        #region GetEventList
        /// <summary>
        /// Gets all of the events for the specified calendar.
        /// </summary>
        /// <remarks>BASIC DAL</remarks>
        /// <param name="calendarId">The ID of the calendar to get events from.</param>
        /// <returns>All of the events (including recurring events) associated with the specified calendar.</returns>
        public List<WebEventData> GetList(long calendarId)
        {
            try
            {
                return this.ServiceInstance.GetList( calendarId );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets all of the events for the specified calendar within the
        /// specified dates.
        /// </summary>
        /// <remarks>BASIC DAL</remarks>
        /// <param name="calendarId">The ID of the calendar to get events from.</param>
        /// <param name="startUtc">The start of the date/time range we'll be searching
        /// for occurrences.</param>
        /// <param name="endUtc">The end of the date/time range we'll be searching
        /// for occurrences.</param>
        /// <returns>All of the events (including recurring events) associated with the specified calendar.</returns>
        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            try
            {
                // The start and end bounds are UTC values.
                return this.ServiceInstance.GetList( calendarId, startUtc, endUtc );
            }
            finally
            {
                this.CloseService();
            }        
        }

        /// <summary>
        /// Gets all of the events for the specified calendar within the
        /// specified dates.
        /// </summary>
        /// <remarks>BASIC DAL</remarks>
        /// <param name="calendarId">The ID of the calendar to get events from.</param>
        /// <param name="startUtc">The start of the date/time range we'll be searching
        /// for occurrences.</param>
        /// <param name="endUtc">The end of the date/time range we'll be searching
        /// for occurrences.</param>
        /// <param name="TaxonomyIds">A array of taxonomy Ids to filter on.</param>
        /// <returns>All of the events (including recurring events) associated with the specified calendar.</returns>
        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds)
        {
            try
            {
                return this.ServiceInstance.GetList( calendarId, startUtc, endUtc, TaxonomyIds );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets all of the events for the specified calendar within the
        /// specified dates.
        /// </summary>
        /// <remarks>BASIC DAL</remarks>
        /// <param name="calendarId">The ID of the calendar to get events from.</param>
        /// <param name="startUtc">The start of the date/time range we'll be searching
        /// for occurrences.</param>
        /// <param name="endUtc">The end of the date/time range we'll be searching
        /// for occurrences.</param>
        /// <param name="TaxonomyIds">A array of taxonomy Ids to filter on.</param>
        /// <param name="LangID">The language Id to filter on</param>
        /// <returns>All of the events (including recurring events) associated with the specified calendar.</returns>
        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds, int LangID)
        {
            try
            {
                // Taxonomy ids and language narrow the same calendar and date-range query.
                return this.ServiceInstance.GetList( calendarId, startUtc, endUtc, TaxonomyIds, LangID );
            }
            finally
            {
                this.CloseService();
            }        
        }
        #endregion

        #region GetEventOccurrenceList
        /// <summary>
        /// Gets a list of event occurrences for the given criteria
        /// </summary>
        /// <param name="calendarId">The id of the calendar to get events from.</param>
        /// <param name="startUtc">start of the date range we'll be searching for occurrences.</param>
        /// <param name="endUtc">end of the date range we'll be searching for occurrences.</param>
        /// <param name="includeMetaData">Indicates whether meta-data will be included or not</param>
        /// <returns>All of the events associated with the given recurring event.</returns>
        public List<WebEventData> GetEventOccurrenceList(long calendarId, DateTime startUtc, DateTime endUtc, bool includeMetaData = false)
        {
            try
            {
                // includeMetaData defaults to false, so meta-data is included only when asked for.
                return this.ServiceInstance.GetEventOccurrenceList( calendarId, startUtc, endUtc, includeMetaData );
            }
            finally
            {
                this.CloseService();
            }        
        }

        /// <summary>
        /// Gets the event occurrence list
        /// </summary>
        /// <param name="criteria">The search criteria</param>
        /// <returns>The event occurrence list</returns>
        public List<WebEventData> GetEventOccurrenceList(WebEventCriteria criteria)
        {
            try
            {
                // Unlike GetList, this criteria overload copies back no paging totals.
                return this.ServiceInstance.GetEventOccurrenceList( criteria );
            }
            finally
            {
                this.CloseService();
            }        
        }

        /// <summary>
        /// Gets the event occurence list
        /// </summary>
        /// <param name="criteria">The search criteria</param>
        /// <returns>The event occurence list</returns>
        public List<WebEventData> GetEventOccurrenceList(EventTaxonomyCriteria criteria)
        {
            try
            {
                return ServiceInstance.GetEventOccurrenceList( criteria );
            }
            finally
            {
                this.CloseService();
            }        
        }

        /// <summary>
        /// Gets a list of event occurrences for the given criteria
        /// </summary>
        /// <param name="calendarId">The id of the calendar to get events from.</param>
        /// <param name="startUtc">start of the date range we'll be searching for occurrences.</param>
        /// <param name="endUtc">end of the date range we'll be searching for occurrences.</param>
        /// <param name="TaxonomyIds">A array of taxonomy Ids to filter on.</param>
        /// <param name="includeMetaData">Indicates whether meta-data will be included or not</param>
        /// <returns>All of the events associated with the given recurring event.</returns>
        public List<WebEventData> GetEventOccurrenceList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds, bool includeMetaData = false)
        {
            try
            {
                return ServiceInstance.GetEventOccurrenceList( calendarId, startUtc, endUtc, TaxonomyIds, includeMetaData );
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion

        #region GetEventList

        /// <summary>
        /// Gets all of the non-variance events for the specified calendar.
        /// </summary>
        /// <param name="calendarId">The ID of the calendar to get events from.</param>
        /// <returns>All of the events associated with the specified calendar.</returns>
        public List<WebEventData> GetNonVariantEventList(long calendarId)
        {
            try
            {
                return this.ServiceInstance.GetNonVariantEventList( calendarId );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets all of the non-variance events for the specified calendar within the
        /// specified dates.
        /// </summary>
        /// <param name="calendarId">The ID of the calendar to get events from.</param>
        /// <param name="startUtc">The start of the date/time range we'll be retrieving
        /// events for.</param>
        /// <param name="endUtc">The end of the date/time range we'll be retrieving
        /// events for.</param>
        /// <returns>All of the non-variance events associated with the specified calendar within
        /// the specified dates.</returns>
        public List<WebEventData> GetNonVariantEventList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            try
            {
                return this.ServiceInstance.GetNonVariantEventList( calendarId, startUtc, endUtc );
            }
            finally
            {
                this.CloseService();
            }        
        }

        /// <summary>
        /// Gets all of the variance events for the specified calendar within the
        /// specified dates.
        /// </summary>
        /// <param name="calendarId">The ID of the calendar to get events from.</param>
        /// <param name="startUtc">The start of the date/time range we'll be retrieving
        /// events for.</param>
        /// <param name="endUtc">The end of the date/time range we'll be retrieving
        /// events for.</param>
        /// <returns>All of the variance events associated with the specified calendar within
        /// the specified dates.</returns>
        public WebEventVarianceDictionary GetVarianceEventList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            try
            {
                // Returns the variances as a WebEventVarianceDictionary rather than as a list.
                return this.ServiceInstance.GetVarianceEventList( calendarId, startUtc, endUtc );
            }
            finally
            {
                this.CloseService();
            }        
        }

        /// <summary>
        /// Gets all of the variance events for the specified calendar.
        /// </summary>
        /// <param name="calendarId">The ID of the calendar to get events from.</param>
        /// <returns>All of the variance events associated with the specified calendar.</returns>
        public WebEventVarianceDictionary GetVarianceEventList(long calendarId)
        {
            try
            {
                return this.ServiceInstance.GetVarianceEventList( calendarId );
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion

        #region ICmsObject

        /// <summary>
        /// Maps ICmsObject.RequestInformation to the base class property.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return RequestInformation;
            }
            set
            {
                RequestInformation = value;
            }
        }

        #endregion ICmsObject
    }
}
