/*
 * Wraps a calendar data service with a read-through cache: each lookup builds a string key,
 * returns the cached object when present, and otherwise calls Service and stores the result under
 * that key. Add, Update and Delete go straight to Service. Item, feed and public-calendar lookups
 * each use their own key built from the calendar id or the owner. GetList caches the list and
 * keeps its paging total under a second key derived from the same criteria.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;

using Jallavik.Cms.Interfaces.Context;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.BusinessObjects.Caching.Calendar
{
    public class WebCalendarCache : CacheService<IWebCalendar>, IWebCalendar
    {
        #region Constructor

        public WebCalendarCache()
        {
        }

        public WebCalendarCache(int cacheSeconds) : base(cacheSeconds)
        {
        }

        public WebCalendarCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType)
        {
        }

        #endregion

        #region Helpers

        protected override string KeyPrefix
        {
            // Every key built in this class starts with this prefix, and GetList also hands it to
            // CacheList with the list.
            get { return "folder:"; }
        }

        #endregion

        #region IWebCalendar Members

        public WebCalendarData Add(WebCalendarData calendar)
        {
            return Service.Add(calendar);
        }

        /// <summary>
        /// Adds a new calendar and associates it with a given user or folder.
        /// </summary>
        /// <param name="calendar">Holds the calendar's name and description.</param>
        /// <param name="Type">Can contain Workspace.CONTENT, Workspace.FOLDER, or Workspace.USER</param>
        /// <param name="ownerId">The ID of the object associated with the calendar.</param>
        /// <returns>The added calendar.</returns>
        public WebCalendarData Add(WebCalendarData calendar, EkEnumeration.WorkSpace Type, long ownerId)
        {
            return Service.Add(calendar, Type, ownerId);
        }

        public void Delete(long id)
        {
            Service.Delete(id);
        }

        public WebCalendarData GetCalendar(long calendarId)
        {
            // Shares GetItem's key and cache entry, so either call fills the entry the other one
            // reads.
            return GetItem(calendarId);
        }

        public WebCalendarData GetItem(long calendarId)
        {
            var cacheKey = GetCacheKey(calendarId);
            // The as-cast yields null both on a miss and when the entry holds another type, so
            // either case falls through to the service.
            var calendarData = this[cacheKey] as WebCalendarData;

            if (null == calendarData)
            {
                calendarData = Service.GetItem(calendarId);
				CacheItem(cacheKey, calendarData );
			}
			return calendarData;
		}

		public List<WebCalendarData> GetList(WebCalendarCriteria criteria)
		{
            var cacheKeyList = GetCacheKey(criteria);
            List<WebCalendarData> calendarData = GetCachedList<WebCalendarData>(cacheKeyList);

            string pagingInfoTotalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria);

			if ( null == calendarData)
			{
				// The service call is expected to leave the full record count on
				// criteria.PagingInfo; that total is cached only when it is above zero, so an
				// empty result stores no total.
				calendarData = Service.GetList(criteria);
                CacheList(calendarData, cacheKeyList, KeyPrefix);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingInfoTotalRecordsCacheKey, criteria.PagingInfo);
                }
			}
			else
			{
				// NOTE: Since we share totals with the user cache service, total records may be off if we're caching a 
				// small subset of records. 
			    var pagingInfo = GetCachedPagingInfo(pagingInfoTotalRecordsCacheKey);

				// The cached total only ever raises the caller's figure: with 120 cached and 0 on
				// the criteria, TotalRecords becomes 120; with 150 on the criteria it stays 150.
				if ((null != pagingInfo) && (pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
				{
					criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
				}
			}

			return calendarData;
		}

		// Override the BaseService implementation to return List of T
		List<WebCalendarData> IWebCalendar.GetListRef(ref WebCalendarCriteria criteria)
		{
			// The ref variable is not reassigned here; GetList runs with the same criteria.
			return GetList(criteria);
		}

        public string GetICalendarFeed(WebCalendarData calendar)
        {
            // Both feed overloads build this key from the calendar id, so a feed cached by one
            // overload is returned by the other.
            var cacheKey = String.Format("{0}_feed", GetCacheKey(calendar.Id));
            var calendarData = this[cacheKey] as string;

            if (null == calendarData)
            {
                calendarData = Service.GetICalendarFeed(calendar);
                CacheItem(cacheKey, calendarData);
            }
            return calendarData;
        }

        public string GetICalendarFeed(long calendarId)
        {
            var cacheKey = String.Format("{0}_feed", GetCacheKey(calendarId));
            var calendarData = this[cacheKey] as string;

            if (null == calendarData)
            {
                calendarData = Service.GetICalendarFeed(calendarId);
                CacheItem(cacheKey, calendarData);
            }
            return calendarData;
        }

        public WebCalendarData GetPublicCalendar(EkEnumeration.WorkSpace ownerType, long ownerId)
        {
            // Keyed by owner type and owner id rather than calendar id, so this entry is separate
            // from the id-based public calendar entry.
            var cacheKey = GetCacheKey(ownerType, ownerId);
            var calendarData = this[cacheKey] as WebCalendarData;

            if (null == calendarData)
            {
                calendarData = Service.GetPublicCalendar(ownerType, ownerId);
                CacheItem(cacheKey, calendarData);
            }
            return calendarData;
        }

        public WebCalendarData GetPublicCalendar(long calendarId)
        {
            // The "_public" suffix keeps the public calendar apart from the calendar object cached
            // under the same id by GetItem.
            var cacheKey = String.Format("{0}_public", GetCacheKey(calendarId));
            var calendarData = this[cacheKey] as WebCalendarData;

            if (null == calendarData)
            {
                calendarData = Service.GetPublicCalendar(calendarId);
                CacheItem(cacheKey, calendarData);
            }

            return calendarData;
        }

        public WebCalendarData Update(WebCalendarData calendar)
        {
            return Service.Update(calendar);
        }

        protected string GetCacheKey(EkEnumeration.WorkSpace ownerType, long ownerId)
        {
            // Owner 5 gives "folder::" followed by the owner type's enum name and then ":5", since
            // the prefix already ends in a colon.
            return String.Format("{0}:{1}:{2}", KeyPrefix, ownerType.ToString(), ownerId.ToString());
        }
        #endregion
    }
}
