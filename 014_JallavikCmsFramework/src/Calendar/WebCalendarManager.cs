using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Calendar
{
    /// <summary>
    /// Provides methods for managing calendars.
    /// </summary>
    public class WebCalendarManager : CmsApi<WebCalendarManager>
    {
        /// <summary>
        /// The field is set the first time CalendarService is read and reused after that.
        /// </summary>
        private IWebCalendar _calendarService = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public WebCalendarManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public WebCalendarManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The <see cref="Jallavik.Cms.Common.Calendar.IWebCalendar"/> object used by this manager.
        /// </summary>
        protected IWebCalendar CalendarService
        {
            get
            {
                // This check has no lock, so threads that share one instance may each create a
                // service.
                if (_calendarService == null)
                {
                    // The service acts under this manager's request information.
                    _calendarService = ObjectFactory.GetWebCalendar(this.RequestInformation);
                }
                return _calendarService;
            }
        }

        /// <summary>
        /// Calls the server method to add the specified calendar.
        ///  <para>Jallavik.Cms.Common.Calendar.IWebCalendar.Add()</para>
        /// </summary>
        /// <param name="calendar">An instance of <see cref="Jallavik.Cms.Common.Calendar.WebCalendarData"/> object that contains the calendar to create and attributes.</param>
        /// <returns>A <see cref="Jallavik.Cms.Common.Calendar.WebCalendarData"/> object that contains the newly added calendar.</returns>
        public WebCalendarData Add(WebCalendarData calendar)
        {
            // This method has no try/catch, so a failure reaches the caller without being logged
            // by EkException.LogException.
            return CalendarService.Add(calendar);
        }

        /// <summary>
        /// Calls the server method to update the specified calendar.
        ///  <para>Jallavik.Cms.Common.Calendar.IWebCalendar.Update()</para>
        /// </summary>
        /// <param name="calendar">An instance of <see cref="Jallavik.Cms.Common.Calendar.WebCalendarData"/> object that identifies the calendar to update and new attributes.</param>
        /// <returns>A <see cref="Jallavik.Cms.Common.Calendar.WebCalendarData"/> object that contains the updated calendar.</returns>
        public WebCalendarData Update(WebCalendarData calendar)
        {
            return CalendarService.Update(calendar);
        }

        /// <summary>
        /// Calls the server method to delete the specified calendar.
        ///  <para>Jallavik.Cms.Common.Calendar.IWebCalendar.Delete()</para>
        /// </summary>
        /// <param name="id">An integer that identifies the calendar to delete.</param>
        public void Delete(long id)
        {
            // A failed delete is not logged here; the exception from the service goes straight to
            // the caller.
            CalendarService.Delete(id);
        }

        /// <summary>
        /// Calls the server method to retrive the specified calendar.
        ///  <para>Jallavik.Cms.Common.Calendar.IWebCalendar.GetPublicCalendar()</para>
        /// </summary>
        /// <param name="calendarId">An integer that identifies the calendar to retrieve.</param>
        /// <returns>A <see cref="Jallavik.Cms.Common.Calendar.WebCalendarData"/> object that contains the requested calendar.</returns>
        public WebCalendarData GetPublicCalendar(long calendarId)
        {
            // This overload finds the calendar by its own identifier; the overload below finds it
            // by owner type and owner identifier.
            return CalendarService.GetPublicCalendar(calendarId);
        }

        /// <summary>
        /// Calls the server method to retrieves the specified calendar.
        ///  <para>Jallavik.Cms.Common.Calendar.IWebCalendar.GetPublicCalendar()</para>
        /// </summary>
        /// <param name="ownerType">A <see cref="Jallavik.Cms.Common.EkEnumeration.WorkSpace"/> value that indicates the type of calendar to retrieve.</param>
        /// <param name="ownerId">An integer that identifies the calendar owner.</param>
        /// <returns>A <see cref="Jallavik.Cms.Common.Calendar.WebCalendarData"/> object that contains the requested calendar.</returns>
        public WebCalendarData GetPublicCalendar(EkEnumeration.WorkSpace ownerType, long ownerId)
        {
            return CalendarService.GetPublicCalendar(ownerType, ownerId);
        }

        /// <summary>
        /// Calls the server method to return the ICalendar Feed for the specified Calendar ID
        /// </summary>
        /// <param name="calendarId">An integer that identifies the calendar.</param>
        /// <returns>The ICalendar feed of the calendar.</returns>
        public string GetICalendarFeed(long calendarId)
        {
            // The feed string is returned exactly as the service produced it, and failures are not
            // logged.
            return CalendarService.GetICalendarFeed(calendarId);
        }

        /// <summary>
        /// Calls the server method to retrieve the specified calendar.
        /// </summary>
        /// <param name="calendarId">An integer that identifies the calendar to retrieve.</param>
        /// <returns>A <see cref="Jallavik.Cms.Common.Calendar.WebCalendarData"/> object that contains the requested calendar.</returns>
        public WebCalendarData GetItem(long calendarId)
        {
            // The end of the method is written in the finally block, so the start and end entries
            // stay paired even when GetList throws.
            Instrumentation.Log.WriteStartMethod();
            // There is no catch here; a failure is logged once inside GetList and then goes on to
            // the caller.
            try
            {
                WebCalendarCriteria criteria = new WebCalendarCriteria();
                // The filter is on the identifier alone, so at most one calendar is expected to
                // match.
                criteria.AddFilter(WebCalendarProperty.Id, CriteriaFilterOperator.EqualTo, calendarId);
                // This goes through this.GetList, not straight to the service, so its logging of
                // failures applies here too.
                List<WebCalendarData> calendars = this.GetList(criteria);
                // A calendar that is not found gives null, not an exception. If more than one
                // calendar matched, only the first would be returned.
                if (calendars.Count > 0)
                    return calendars[0];
                else
                    return null;
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of calendars that match the specified criteria.
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.Common.Calendar.WebCalendarCriteria"/> object that defines which calendars to retrieve.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.Common.Calendar.WebCalendarData"/> objects that meet the criteria.</returns>
        public List<WebCalendarData> GetList(WebCalendarCriteria criteria)
        {
            try
            {
                // Unlike most other methods in this class, failures here are logged before they
                // are rethrown.
                return CalendarService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

    }

}
