using System;
using System.Collections.Generic;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Common.Calendar
{
    /// <summary>
    /// Defines the required members for a Web based Event.
    /// </summary>
    public interface IWebEvent : ICmsObject
    {
        /// <summary>
        /// Takes recurrence string and gets an object containing a list of occurrence dates.
        /// </summary>
        /// <param name="startUtc">Gets events after this date time.</param>
        /// <param name="endUtc">Get events before this date time.</param>
        /// <returns>A list of events.</returns>
        List<WebEventData> GetEventOccurrenceList(DateTime startUtc, DateTime endUtc);

        /// <summary>
        /// Takes recurrence string and list of variances and gets an object containing a list of occurrence dates.
        /// </summary>
        /// <param name="startUtc">Gets events after this date time.</param>
        /// <param name="endUtc">Get events before this date time.</param>
        /// <param name="variances">A <see cref="Jallavik.Cms.BusinessObjects.Calendar.WebEventData"/> variance list.</param>
        /// <returns>A list of events.</returns>
        List<WebEventData> GetEventOccurrenceList(DateTime startUtc, DateTime endUtc, List<WebEventData> variances);

        /// <summary>
        /// Determines whether the specified date time is an occurrence.
        /// </summary>
        /// <param name="occurrenceStartUtc">Date or time for an event occurrence.</param>
        /// <returns>True if the date time is an occurrence; false otherwise.</returns>
        bool IsOccurrenceValid(DateTime occurrenceStartUtc);

        /// <summary>
        /// Performs validations on the Variance.
        /// </summary>
        /// <returns>Results of this validation.</returns>
        Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults ValidateVariance();

        /// <summary>
        /// Returns the iCalendar feed for a list of events.
        /// </summary>
        /// <param name="variances">List of variances on the event.</param>
        /// <returns>The iCalendar feed.</returns>
        string ToICalendarString(List<WebEventData> variances);

        /// <summary>
        /// Returns the iCalendar feed.
        /// </summary>
        /// <returns>The iCalendar feed.</returns>
        string ToICalendarString();
    }
}
