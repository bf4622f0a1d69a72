namespace Jallavik.Cms.Content.Calendar.RecurrenceManagers
{
    using System;
    using System.Collections.Generic;
    using System.Text;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Common.Calendar;

    /// <summary>
    /// Controls recurrence logic for a specific type of recurring event data
    /// </summary>
    public abstract class RecurrenceManager
    {
        /// <summary>
        /// Get the occurrence dates of a particular recurring event.
        /// </summary>
        /// <param name="eventData">Event data representing a recurring event, including event details and recurrence information</param>
        /// <param name="variances">Variances associated with the recurring event</param>
        /// <param name="startPeriod">(UTC) Gets the occurrence dates that exist after or exactly at this date</param>
        /// <param name="endPeriod">(UTC) Gets the occurrence dates that exist before or exactly at this date</param>
        /// <returns>A list of Event data containing only the event start date populated.  this list includes all valid occurrences (i.e. non-cancelled) based on the query parameters. WARNING:  the set of returned events may include cancelled events if explicitly designated in the variances parameter (valid when the recurrence will still happen despite an exception date for this event).</returns>
        public abstract List<WebEventData> GetEventOccurrences(WebEventData eventData, List<WebEventData> variances, DateTime startPeriod, DateTime endPeriod);

        /// <summary>
        /// Get an iCalendar RRULE string representing the recurrence information in a recurring event
        /// </summary>
        /// <param name="eventData">Event data representing a recurring event, including event details and recurrence information</param>
        /// <returns>An iCalendar RRULE</returns>
        public abstract string GetICalendarString(WebEventData eventData);

        /// <summary>
        /// Appends the iCal Interval to the specified calendar string builder.
        /// </summary>
        /// <param name="calendarFeedBuilder">A system.Text.StringBuilder which will be appended to the Calendar's iCal feed.</param>
        /// <param name="eventData">an instance of Jallavik.Cms.events.WebEventData containing the data used to Append the Inverval</param>
        protected static void AppendICalInterval(StringBuilder calendarFeedBuilder, WebEventData eventData)
        {
            if (eventData == null)
            {
                throw new ArgumentNullException("eventData");
            }

            if (calendarFeedBuilder == null)
            {
                throw new ArgumentNullException("calendarFeedBuilder");
            }

            // A zero or negative multiple writes no INTERVAL part, which leaves the rule at its
            // default interval of one.
            if (eventData.Recurrence.RecurrenceMultiple > 0)
            {
                // The separator goes in only when something precedes it, so a rule that starts
                // empty never begins with a semicolon.
                if (calendarFeedBuilder.Length > 0)
                {
                    calendarFeedBuilder.Append(";");
                }

                calendarFeedBuilder.AppendFormat("INTERVAL={0}", eventData.Recurrence.RecurrenceMultiple.ToString());
            }
        }

        /// <summary>
        /// Appends the iCal End-Date to the specified calendar string.
        /// </summary>
        /// <param name="calendarFeedBuilder">A system.Text.StringBuilder which will be appended to the Calendar's iCal feed.</param>
        /// <param name="eventData">an instance of Jallavik.Cms.events.WebEventData containing the data used to Append the End-Date</param>
        protected static void AppendICalEndDate(StringBuilder calendarFeedBuilder, WebEventData eventData)
        {
            if (eventData == null)
            {
                throw new ArgumentNullException("eventData");
            }

            if (calendarFeedBuilder == null)
            {
                throw new ArgumentNullException("calendarFeedBuilder");
            }

            // A non-zero occurrence count takes precedence, so COUNT and UNTIL are never both
            // written.
            if (eventData.Recurrence.Intervals != 0)
            {
                if (calendarFeedBuilder.Length > 0)
                {
                    calendarFeedBuilder.Append(";");
                }

                calendarFeedBuilder.AppendFormat("COUNT={0}", eventData.Recurrence.Intervals.ToString());
            }
            else if (eventData.Recurrence.EndDateUtc.Year != 9999)
            {
                // End dates in or before 1900 are treated as unset and also produce no UNTIL.
                if (eventData.Recurrence.EndDateUtc.Year > 1900)
                {
                    if (calendarFeedBuilder.Length > 0)
                    {
                        calendarFeedBuilder.Append(";");
                    }

                    calendarFeedBuilder.AppendFormat("UNTIL={0}", CalendarUtility.GetUtcISODateString(eventData.Recurrence.EndDateUtc));
                }
            }
        }

        /// <summary>
        /// Appends the iCal Days to the specified calendar string builder.
        /// </summary>
        /// <param name="calendarFeedBuilder">A system.Text.StringBuilder which will be appended to the Calendar's iCal feed.</param>
        /// <param name="eventData">an instance of Jallavik.Cms.events.WebEventData containing the data used to Append the Days</param>
        protected static void AppendICalDays(StringBuilder calendarFeedBuilder, WebEventData eventData)
        {
            if (eventData == null)
            {
                throw new ArgumentNullException("eventData");
            }

            if (calendarFeedBuilder == null)
            {
                throw new ArgumentNullException("calendarFeedBuilder");
            }

            // Both no days and every day leave BYDAY out, since neither narrows the rule.
            if (eventData.Recurrence.Days != 0 && eventData.Recurrence.Days != RecurrenceDaysOfWeek.All)
            {
                if (calendarFeedBuilder.Length > 0)
                {
                    calendarFeedBuilder.Append(";");
                }

                string days = string.Empty;
                // Walks the seven flag bits from 1 to 64, one per weekday, in ascending bit order.
                for (int bitVal = 1; bitVal <= 64; bitVal = bitVal * 2)
                {
                    RecurrenceDaysOfWeek testBit = (RecurrenceDaysOfWeek)bitVal;
                    if ((eventData.Recurrence.Days & testBit) == testBit)
                    {
                        string day = Enum.GetName(typeof(RecurrenceDaysOfWeek), testBit);
                        // The first two letters of the enum name, upper-cased, give the two-letter
                        // weekday code, e.g. Monday becomes MO.
                        days += day.ToUpper().Substring(0, 2) + ",";
                    }
                }

                // Drops the trailing comma; a later part adds its own separator before itself.
                days = days.Remove(days.Length - 1);
                calendarFeedBuilder.AppendFormat("BYDAY={0}", days);
            }
        }

        /// <summary>
        /// Builds a comma-separated list of two-letter weekday codes for every day flag set on the
        /// event, e.g. Monday and Friday give "MO,FR".
        /// </summary>
        protected static string GetICalWeekdayAbbreviations(WebEventData eventData)
        {
            if (eventData == null)
            {
                throw new ArgumentNullException("eventData");
            }

            StringBuilder result = new StringBuilder();
            // Enum.GetValues yields the values in ascending numeric order, so the codes come out
            // in flag order.
            foreach (RecurrenceDaysOfWeek day in Enum.GetValues(typeof(RecurrenceDaysOfWeek)))
            {
                // Combined values such as All also pass this test but match no case below, so they
                // add nothing.
                if ((eventData.Recurrence.Days & day) == day)
                {
                    switch (day)
                    {
                        case RecurrenceDaysOfWeek.Sunday:
                            if (result.Length > 0)
                            {
                                result.Append(",");
                            }
                            result.Append("SU");
                            break;
                        case RecurrenceDaysOfWeek.Monday:
                            if (result.Length > 0)
                            {
                                result.Append(",");
                            }
                            result.Append("MO");
                            break;
                        case RecurrenceDaysOfWeek.Tuesday:
                            if (result.Length > 0)
                            {
                                result.Append(",");
                            }
                            result.Append("TU");
                            break;
                        case RecurrenceDaysOfWeek.Wednesday:
                            if (result.Length > 0)
                            {
                                result.Append(",");
                            }
                            result.Append("WE");
                            break;
                        case RecurrenceDaysOfWeek.Thursday:
                            if (result.Length > 0)
                            {
                                result.Append(",");
                            }
                            result.Append("TH");
                            break;
                        case RecurrenceDaysOfWeek.Friday:
                            if (result.Length > 0)
                            {
                                result.Append(",");
                            }
                            result.Append("FR");
                            break;
                        case RecurrenceDaysOfWeek.Saturday:
                            if (result.Length > 0)
                            {
                                result.Append(",");
                            }
                            result.Append("SA");
                            break;
                    }
                }
            }

            return result.ToString();
        }

        /// <summary>
        /// Gets a populated Dictionary keyed off of datestrings (in events' original timezone) containing a List of variance for each date.
        /// </summary>
        /// <param name="varianceCollection">Collection of variance occurrences.</param>
        /// <returns>populated Dictionary of variance.</returns>
        protected static Dictionary<string, List<WebEventData>> GetVarianceHashtable(List<WebEventData> varianceCollection)
        {
            if (varianceCollection == null)
            {
                throw new ArgumentNullException("varianceCollection");
            }

            // Make hashtable and fill with existing variances
            Dictionary<string, List<WebEventData>> varianceHashtable = new Dictionary<string, List<WebEventData>>();
            foreach (WebEventData variance in varianceCollection)
            {
                // Keys use the original start's short date in the current culture, so several
                // variances on the same day share one list.
                string dateKey = variance.OriginalStartUtc.ToShortDateString();
                if (!varianceHashtable.ContainsKey(dateKey))
                {
                    varianceHashtable.Add(dateKey, new List<WebEventData>());
                }

                varianceHashtable[dateKey].Add(variance);
            }

            return varianceHashtable;
        }
    }
}
