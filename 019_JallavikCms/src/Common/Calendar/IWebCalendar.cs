using System;
using System.Collections.Generic;
using Jallavik.Cms.Interfaces.Context;
using EnumCommon = Jallavik.Cms.Common.EkEnumeration;
using System.ServiceModel;

namespace Jallavik.Cms.Common.Calendar
{
    /// <summary>
    /// Defines the required members for a Web based Calendar.
    /// </summary>
    /// <seealso cref="ICmsObject"/>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(WebCalendarData))]
    [ServiceKnownType(typeof(WebEventData))]
    [ServiceKnownType(typeof(WebCalendarCriteria))]
    [ServiceKnownType(typeof(Jallavik.Cms.Common.EkEnumeration.WorkSpace))]
    public interface IWebCalendar : ICmsObject
    {
        /// <summary>
        /// Gets a list of calendars.
        /// </summary>
        /// <param name="criteria">A <see cref="WebCalendarCriteria"/> object with sorting and filtering parameters.</param>
        [OperationContract(Action="GetList")]
        List<WebCalendarData> GetList(WebCalendarCriteria criteria);

        /// <summary>
        /// Gets a list of calendars for internal use. Allow to set specific paging status and values.
        /// </summary>
        /// <param name="criteria">A <see cref="WebCalendarCriteria"/> object with sorting and filtering parameters.</param>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<WebCalendarData> GetListRef(ref WebCalendarCriteria criteria);

        /// <summary>
        /// Gets the specified calendar.
        /// </summary>
        /// <param name="calendarId">Calendar ID</param>
        [OperationContract(Action = "GetCalendar")]
        WebCalendarData GetCalendar(long calendarId);

        /// <summary>
        /// Adds the specified calendar.
        /// </summary>
        /// <param name="calendar">Calendar to add</param>
        [OperationContract(Action = "Add")]
        WebCalendarData Add(WebCalendarData calendar);

        /// <summary>
        /// Adds the specified calendar.
        /// </summary>
        /// <param name="calendar">Calendar to add</param>
        /// <param name="Type">The calendar association type.</param>
        /// <param name="ownerId"></param>
        [OperationContract(Action = "AddForOwner", Name = "AddForOwner")]
        WebCalendarData Add(WebCalendarData calendar, EnumCommon.WorkSpace Type, long ownerId);

        /// <summary>
        /// Updates the specified calendar.
        /// </summary>
        /// <param name="calendar">Calendar to update.</param>
        [OperationContract(Action = "Update")]
        WebCalendarData Update(WebCalendarData calendar);

        /// <summary>
        /// Deletes the specified calendar.
        /// </summary>
        /// <param name="id">Id of the calendar to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets the specified calendar.
        /// </summary>
        /// <param name="calendarId">The calendar's ID.</param>
        /// <returns>
        /// The calendar, if found; otherwise null.
        /// </returns>
        [OperationContract(Action = "GetItem")]
        WebCalendarData GetItem(long calendarId);

        /// <summary>
        /// Gets the iCalendar feed for the specified calendar.
        /// </summary>
        /// <param name="calendar">Calendar to create a feed for.</param>
        /// <returns>String containing the iCalendar feed.</returns>
        [OperationContract(Name = "GetICalendarFeed")]
        string GetICalendarFeed(WebCalendarData calendar);

        /// <summary>
        /// Gets the ICalendar feed for the specified calendar.
        /// </summary>
        /// <param name="calendarId">The calendar Id.</param>
        /// <returns>String containing the iCalendar feed.</returns>
        [OperationContract(Name = "GetICalendarFeedB")]
        string GetICalendarFeed(long calendarId);

        /// <summary>
        /// Gets the public calendar.
        /// </summary>
        /// <param name="ownerType">The calendar association type.</param>
        /// <param name="ownerId">The calendar association Id.</param>
        /// <returns>The public calendar or null.</returns>
        /// <remarks>
        /// There can only be a single public calendar for a post/asset association.
        /// For example if a user assocated both a post (123) and an image (123) to a calendar, there would only be one public calendar available for the two posts.
        /// </remarks>
        [OperationContract(Name = "GetPublicCalendarB")]
        WebCalendarData GetPublicCalendar(EnumCommon.WorkSpace ownerType, long ownerId);

        /// <summary>
        /// Gets the public calendar.
        /// </summary>
        /// <param name="calendarId">Calendar ID.</param>
        /// <returns>The public calendar or null.</returns>
        [OperationContract(Name = "GetPublicCalendar")]
        WebCalendarData GetPublicCalendar(long calendarId);
    }
}
