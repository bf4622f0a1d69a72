/*
 * Wraps an IWebEventManager service behind the same interface and adds caching to only two reads:
 * single-event lookup by id and the criteria-based event list. Every other member, including Add,
 * Update, Delete and the variance and iCalendar calls, forwards straight to Service and touches no
 * cache entry. Cached entries use the "webevent:" prefix from KeyPrefix. The criteria list also
 * keeps a second entry holding paging info, so a page served from the cache can still report its
 * total record count to the caller.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;

namespace Jallavik.Cms.BusinessObjects.Caching.Calendar
{
    public class WebEventCache : CacheService<IWebEventManager>, IWebEventManager
    {
        #region Constructors

        public WebEventCache()
            : base()
        {
        }

        /// <summary>
        /// cacheSeconds and expirationType go unchanged to CacheService; the parameterless form
        /// leaves the lifetime to the base class.
        /// </summary>
        public WebEventCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public WebEventCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        #endregion Constructors

        #region IWebEventManager Members

        /// <summary>
        /// Gets the web event list for the given taxonomy criteria.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>The web event list.</returns>
        public List<WebEventData> GetList(EventTaxonomyCriteria criteria)
        {
            // Not cached: each call reaches Service, as do both GetEventOccurrenceList overloads
            // below.
            return this.Service.GetList(criteria);
        }

        /// <summary>
        /// Gets the web event occurrence list.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>The occurence list.</returns>
        public List<WebEventData> GetEventOccurrenceList(WebEventCriteria criteria)
        {
            return this.Service.GetEventOccurrenceList(criteria);
        }

        /// <summary>
        /// Gets the web event occurrence list.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>The occurence list.</returns>
        public List<WebEventData> GetEventOccurrenceList(EventTaxonomyCriteria criteria)
        {
            return this.Service.GetEventOccurrenceList(criteria);
        }

            /// <summary>
        /// Add a new web event to a calendar.
        /// </summary>
        /// <param name="eventData">The event data.</param>
        public WebEventData Add(WebEventData eventData)
        {
            // Writes pass through without touching any cache entry, so a GetItem or GetList result
            // already cached for this event stays in the cache as it was.
            return this.Service.Add(eventData);
        }

        /// <summary>
        /// Add a new web event to a calendar with xml meta data.
        /// </summary>
        /// <param name="eventData">The event data.</param>
        /// <param name="MetaXml">The event data xml.</param>
        public WebEventData Add(WebEventData eventData, String MetaXml)
        {
            return this.Service.Add(eventData, MetaXml);
        }

        /// <summary>
        /// Updates a web event base on its id.
        /// </summary>
        /// <param name="eventData">The event data.</param>
        public WebEventData Update(WebEventData eventData)
        {
            return this.Service.Update(eventData);
        }

        /// <summary>
        /// Updates a web event base on its id.
        /// </summary>
        /// <param name="eventData">The event data.</param>
        public WebEventData Update(WebEventData eventData, string MetaXml)
        {
            return this.Service.Update(eventData, MetaXml);
        }

        public WebEventData AddAdditionalEventData(WebEventData eventData)
        {
        	return Service.AddAdditionalEventData(eventData);
        }

        public long CancelOccurrence(long eventId, DateTime occurrenceStartUtc)
        {
            return this.Service.CancelOccurrence(eventId, occurrenceStartUtc);
        }

        public WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc, DateTime newStartUtc)
        {
            return this.Service.CreateVariance(eventId, occurrenceStartUtc, newStartUtc);
        }

        public WebEventData CreateVariance(long eventId, DateTime occurrenceStartUtc)
        {
            return this.Service.CreateVariance(eventId, occurrenceStartUtc);
        }

        public void Delete(long eventId)
        {
            this.Service.Delete(eventId);
        }

        public WebEventData GetItem(long eventId)
        {
            // Read-through lookup: the key is built from the event id, and Service is called only
            // on a miss.
            string key = GetCacheKey(eventId);
            WebEventData returnValue = this[key] as WebEventData;
            // A null result from Service is still handed to CacheItem; because the hit test is a
            // null check, such an entry never counts as a hit and each later call for that id goes
            // to Service again.
            if (returnValue == null)
            {
                returnValue = this.Service.GetItem(eventId);
                this.CacheItem(key, returnValue);
            }
            return returnValue;
        }

        public WebEventData GetItem(long eventId, int languageId)
        {
            // Language- and preview-specific lookups bypass the cache, so they never see the entry
            // GetItem(long) stores for the same id.
            return this.Service.GetItem(eventId, languageId);
        }

        public WebEventData GetItem(long eventId, int languageId, bool preview)
        {
            return this.Service.GetItem(eventId, languageId, preview);
        }

        public string GetCalendarICalendarString(long calendarid)
        {
            return this.Service.GetCalendarICalendarString(calendarid);
        }

        public string GetEventICalendarString(long eventid)
        {
            return this.Service.GetEventICalendarString(eventid);
        }

        public string GetEventICalendarString(long eventid, bool wrap)
        {
            return this.Service.GetEventICalendarString(eventid, wrap);
        }

        public string GetEventICalendarString(WebEventData eventData)
        {
            return this.Service.GetEventICalendarString(eventData);
        }

        public string GetEventICalendarString(WebEventData eventData, bool wrap)
        {
            return this.Service.GetEventICalendarString(eventData, wrap);
        }

        public string GetEventICalendarString(WebEventData eventData, List<WebEventData> variances)
        {
            return this.Service.GetEventICalendarString(eventData, variances);
        }

        /// <summary>
        /// Gets a list of web events using the given criteria.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        public List<WebEventData> GetList(WebEventCriteria criteria)
        {
            // The list key and the paging key are both derived from the same criteria object by
            // base-class helpers.
            var key = GetCacheKey<EventProperty>(criteria);
            var result = GetCachedList<WebEventData>(key);
            var pagingInfoKey = GetPagingInfoTotalRecordsCacheKey<EventProperty>(criteria);

            if (result == null)
            {
                // On a miss the list is fetched and cached under KeyPrefix; the criteria's own
                // PagingInfo object is then cached only when it reports more than zero records.
                result = this.Service.GetList(criteria);
                CacheList<WebEventData>(result, key, this.KeyPrefix);

                // criteria.PagingInfo is dereferenced here and in the hit branch, so criteria must
                // carry a non-null PagingInfo.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(pagingInfoKey, criteria.PagingInfo);
                }
            }
            else
            {
                // On a hit Service is not called, so the caller's TotalRecords would otherwise
                // stay at whatever it passed in; the cached count is copied back only when larger.
                // Example: caller passes 0 and the cached entry holds 120, so criteria ends with
                // 120; a caller already at 150 keeps 150.
                var cachedPagingInfo = this.GetCachedPagingInfo(pagingInfoKey);
                if (cachedPagingInfo != null && cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return result;
        }

        /// <summary>
        /// Explicit interface member: the ref is never reassigned, so the caller keeps the same
        /// criteria object and sees any TotalRecords update GetList makes to it.
        /// </summary>
        List<WebEventData> IWebEventManager.GetListRef(ref WebEventCriteria criteria)
        {
            return this.GetList(criteria);
        }

       /// <summary>
       /// The calendar-id and date-range overloads below are all uncached pass-throughs.
       /// </summary>
       public List<WebEventData> GetList(long calendarId)
        {
            return this.Service.GetList(calendarId);
        }

        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            return this.Service.GetList(calendarId, startUtc, endUtc);
        }

        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds)
        {
            return this.Service.GetList(calendarId, startUtc, endUtc, TaxonomyIds);
        }

        public List<WebEventData> GetList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds, int LangID)
        {
            return this.Service.GetList(calendarId, startUtc, endUtc, TaxonomyIds, LangID);
        }

        /// <summary>
        /// includeMetaData defaults to false and is forwarded as given.
        /// </summary>
        public List<WebEventData> GetEventOccurrenceList(long calendarId, DateTime startUtc, DateTime endUtc, bool includeMetaData = false)
        {
            return this.Service.GetEventOccurrenceList(calendarId, startUtc, endUtc,includeMetaData);
        }

        public List<WebEventData> GetEventOccurrenceList(long calendarId, DateTime startUtc, DateTime endUtc, List<long> TaxonomyIds, bool includeMetaData = false)
        {
            return this.Service.GetEventOccurrenceList(calendarId, startUtc, endUtc, TaxonomyIds, includeMetaData);
        }

        public List<WebEventData> GetNonVariantEventList(long calendarId)
        {
            return this.Service.GetNonVariantEventList(calendarId);
        }
        
        public List<WebEventData> GetNonVariantEventList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            return this.Service.GetNonVariantEventList(calendarId, startUtc, endUtc);
        }

        public WebEventVarianceDictionary GetVarianceEventList(long calendarId, DateTime startUtc, DateTime endUtc)
        {
            return this.Service.GetVarianceEventList(calendarId, startUtc, endUtc);
        }

        public WebEventVarianceDictionary GetVarianceEventList(long calendarId)
        {
            return this.Service.GetVarianceEventList(calendarId);
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Prefix given to the base class; GetList(WebEventCriteria) also passes it explicitly to
        /// CacheList.
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "webevent:"; }
        }

        #endregion Helpers
    }
}
