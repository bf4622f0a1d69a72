using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Common.Calendar
{
    /// <summary>
    /// A web calendar: a folder of the calendar folder type, holding the calendar's events.
    /// </summary>
    [Serializable, DataContract]
    public class WebCalendarData : FolderData
    {
    }

    /// <summary>Selects web calendars.</summary>
    [Serializable, DataContract]
    public class WebCalendarCriteria : Criteria<WebCalendarProperty>
    {
        public WebCalendarCriteria() { }
        public WebCalendarCriteria(WebCalendarProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }
}
