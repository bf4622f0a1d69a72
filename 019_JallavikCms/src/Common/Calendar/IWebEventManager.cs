namespace Jallavik.Cms.Common.Calendar
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;

    /// <summary>
    /// Interface defining the Web Event Manager
    /// </summary>
    [ServiceContract(SessionMode = System.ServiceModel.SessionMode.Allowed)]
    [ServiceKnownType(typeof(WebEventData))]
    [ServiceKnownType(typeof(WebEventVarianceDictionary))]
    [ServiceKnownType(typeof(WebEventCriteria))]
    [ServiceKnownType(typeof(EventProperty))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
    public interface IWebEventManager : ICmsObject
    {
        /// <summary>
        /// Adds the given event
        /// </summary>
        [OperationContract(Action = "Add")]
        WebEventData Add(WebEventData eventData);

        /// <summary>
        /// Adds the given event with its metadata
        /// </summary>
        [OperationContract(Name = "Add2")]
        WebEventData Add(WebEventData eventData, string MetaXml);

        /// <summary>
        /// Updates the given event
        /// </summary>
        [OperationContract(Action = "Update")]
        WebEventData Update(WebEventData eventData);

        /// <summary>
        /// Updates the given event with its metadata
        /// </summary>
        [OperationContract(Name = "Update2")]
        WebEventData Update(WebEventData eventData, string MetaXml);

        /// <summary>
        /// Adds the additional data of the given event
        /// </summary>
        [OperationContract(Action = "AddAdditionalEventData")]
        WebEventData AddAdditionalEventData(WebEventData eventData);

        /// <summary>
        /// Cancels a single occurrence of the given event
        /// </summary>
        [OperationContract(Action = "CancelOccurrence")]
        long CancelOccurrence(long eventId, DateTime occurrenceStartUtc);

        /// <summary>
        /// Creates a variance of an occurrence with a new start time
        /// </summary>
        [OperationContract(Action = "CreateVariance")]
        WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc, DateTime newStartUtc);

        /// <summary>
        /// Creates a variance of an occurrence
        /// </summary>
        [OperationContract(Name = "CreateVariance2")]
        WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc);

        /// <summary>
        /// Deletes the given event
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(long eventId);

        /// <summary>
        /// Gets the given event
        /// </summary>
        [OperationContract(Action = "GetItem")]
        WebEventData GetItem(long eventId);

        /// <summary>
        /// Gets the given event in the given language
        /// </summary>
        [OperationContract(Name = "GetItem2")]
        WebEventData GetItem(long eventId, int languageId);

        /// <summary>
        /// Gets the given event in the given language, optionally in preview
        /// </summary>
        [OperationContract(Name = "GetItem3")]
        WebEventData GetItem(long eventId, int languageId, bool preview);

        /// <summary>
        /// Gets the iCalendar text of the given calendar
        /// </summary>
        [OperationContract(Action = "GetCalendarICalendarString")]
        string GetCalendarICalendarString(long calendarid);

        /// <summary>
        /// Gets the iCalendar text of the given event
        /// </summary>
        [OperationContract(Name = "GetEventICalendarString2")]
        string GetEventICalendarString(long eventid);

        /// <summary>
        /// Gets the iCalendar text of the given event
        /// </summary>
        [OperationContract(Name = "GetEventICalendarString3")]
        string GetEventICalendarString(long eventid, bool wrap);

        /// <summary>
        /// Gets the iCalendar text of the given event
        /// </summary>
        [OperationContract(Name = "GetEventICalendarString4")]
        string GetEventICalendarString(WebEventData eventData);

        /// <summary>
        /// Gets the iCalendar text of the given event
        /// </summary>
        [OperationContract(Name = "GetEventICalendarString5")]
        string GetEventICalendarString(WebEventData eventData, bool wrap);

        /// <summary>
        /// Gets the iCalendar text of the given event and its variances
        /// </summary>
        [OperationContract(Name = "GetEventICalendarString6")]
        string GetEventICalendarString(WebEventData eventData, List<WebEventData> variances);

        /// <summary>
        /// Gets a list of events based on the given criteria
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<WebEventData> GetList(WebEventCriteria criteria);

        /// <summary>
        /// Gets the events of the given calendar
        /// </summary>
        [OperationContract(Name = "GetList2")]
        List<WebEventData> GetList(long calendarId);

        /// <summary>
        /// Gets the events of the given calendar within the given range
        /// </summary>
        [OperationContract(Name = "GetList3")]
        List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc);

        /// <summary>
        /// Gets the events of the given calendar within the given range and taxonomies
        /// </summary>
        [OperationContract(Name = "GetList4")]
        List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds);

        /// <summary>
        /// Gets the events of the given calendar within the given range, taxonomies and language
        /// </summary>
        [OperationContract(Name = "GetList5")]
        List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds, int LangID);

        /// <summary>
        /// Gets a list of events based on the given taxonomy criteria
        /// </summary>
        [OperationContract(Name = "GetList6")]
        List<WebEventData> GetList(EventTaxonomyCriteria criteria);

        /// <summary>
        /// Gets a list of events based on the given criteria, returning the updated criteria
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<WebEventData> GetListRef(ref WebEventCriteria criteria);

        /// <summary>
        /// Gets the event occurrences of the given calendar within the given range
        /// </summary>
        [OperationContract(Action = "GetEventOccurrenceList")]
        List<WebEventData> GetEventOccurrenceList(long calendarId, DateTime startUtc, DateTime endUtc, bool includeMetaData = false);

        /// <summary>
        /// Gets the event occurrences of the given calendar within the given range and taxonomies
        /// </summary>
        [OperationContract(Name = "GetEventOccurrenceList2")]
        List<WebEventData> GetEventOccurrenceList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds, bool includeMetaData = false);

        /// <summary>
        /// Gets the event occurrences based on the given criteria
        /// </summary>
        [OperationContract(Name = "GetEventOccurrenceList3")]
        List<WebEventData> GetEventOccurrenceList(WebEventCriteria criteria);

        /// <summary>
        /// Gets the event occurrences based on the given taxonomy criteria
        /// </summary>
        [OperationContract(Name = "GetEventOccurrenceList4")]
        List<WebEventData> GetEventOccurrenceList(EventTaxonomyCriteria criteria);

        /// <summary>
        /// Gets the events of the given calendar that are not variances
        /// </summary>
        [OperationContract(Name = "GetNonVariantEventList3")]
        List<WebEventData> GetNonVariantEventList(long calendarId);

        /// <summary>
        /// Gets the events of the given calendar within the given range that are not variances
        /// </summary>
        [OperationContract(Name = "GetNonVariantEventList4")]
        List<WebEventData> GetNonVariantEventList(long calendarId, DateTime startUtc, DateTime endUtc);

        /// <summary>
        /// Gets the variances of the given calendar within the given range
        /// </summary>
        [OperationContract(Action = "GetVarianceEventList")]
        WebEventVarianceDictionary GetVarianceEventList(long calendarId, DateTime startUtc, DateTime endUtc);

        /// <summary>
        /// Gets the variances of the given calendar
        /// </summary>
        [OperationContract(Name = "GetVarianceEventList2")]
        WebEventVarianceDictionary GetVarianceEventList(long calendarId);
    }
}
