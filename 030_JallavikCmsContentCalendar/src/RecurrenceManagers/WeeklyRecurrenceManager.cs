namespace Jallavik.Cms.Content.Calendar.RecurrenceManagers
{
    using System;
    using System.Collections.Generic;
    using System.Text;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Common.Calendar;

    /// <summary>
    /// Recurrence transofrmations for weekly recurring events.
    /// </summary>
    public class WeeklyRecurrenceManager : RecurrenceManager
    {
        /// <summary>
        /// Get a list of weekly occurrence dates for a weekly recurring event.
        /// </summary>
        /// <param name="eventData">Event data representing a recurring event, including event details and recurrence information</param>
        /// <param name="variances">Variances associated with the recurring event</param>
        /// <param name="startPeriod">(UTC) Gets the weekly occurrence dates that exist after or exactly at this date</param>
        /// <param name="endPeriod">(UTC) Gets the weekly occurrence dates that exist before or exactly at this date</param>
        /// <returns>A list of Event data containing only the event start date populated.  this list includes all valid occurrences (i.e. non-cancelled) based on the query parameters. WARNING:  the set of returned events may include cancelled events if explicitly designated in the variances parameter (valid when the recurrence will still happen despite an exception date for this event).</returns>
        public override List<WebEventData> GetEventOccurrences(WebEventData eventData, List<WebEventData> variances, DateTime startPeriod, DateTime endPeriod)
        {
            // Only a non-null weekly recurrence is accepted; other types belong to their own
            // managers.
            if (eventData.Recurrence == null || eventData.Recurrence.RecurrenceType != Common.RecurrenceType.Weekly)
            {
                throw new ArgumentException(Errors.WeeklyRecurrenceManager_InvalidRecurrenceType, "eventData");
            }

            int foundIterations = 0;
            int intervalCount = int.MaxValue;
            List<WebEventData> returnEvents = new List<WebEventData>();
            Dictionary<string, List<WebEventData>> occurrenceVarianceHashtable = GetVarianceHashtable(variances);
            DateTime startingDay = DateTime.MinValue;

            // All-day starts are used as stored; timed starts move into the event's own time zone
            // so weekdays fall on local dates.
            if (eventData.IsAllDay)
            {
                startingDay = eventData.EventStartUtc;
            }
            else
            {
                startingDay = eventData.OriginalTimeZone.ConvertUtcToTimeZone(eventData.EventStartUtc);
            }

            DateTime lastWeek = startingDay;

            // Rewinds to the Sunday that starts the week, e.g. a Wednesday start moves back three
            // days, so adding a weekday number gives that day of the same week.
            if (lastWeek.DayOfWeek != DayOfWeek.Sunday)
            {
                lastWeek = lastWeek.AddDays(0 - ((int)lastWeek.DayOfWeek - (int)DayOfWeek.Sunday));
            }

            System.Collections.ObjectModel.Collection<DayOfWeek> dayList = eventData.Recurrence.GetDayOfWeekList();
            DateTime recurrenceEndDate = endPeriod;
            DateTime recurrenceEndUtc = endPeriod;
            // The recurrence end replaces the period end only when it is earlier and not a
            // sentinel near either end of the DateTime range.
            if (eventData.Recurrence.EndDateUtc > DateTime.MinValue.AddDays(5) && eventData.Recurrence.EndDateUtc < DateTime.MaxValue.AddDays(-5) && eventData.Recurrence.EndDateUtc < recurrenceEndDate)
            {
                recurrenceEndDate = eventData.OriginalTimeZone.ConvertUtcToTimeZone(eventData.Recurrence.EndDateUtc);
                recurrenceEndUtc = eventData.Recurrence.EndDateUtc;
            }

            // Zero or a negative count means no count limit.
            if (eventData.Recurrence.Intervals > 0)
            {
                intervalCount = eventData.Recurrence.Intervals;
            }

            while (lastWeek <= recurrenceEndDate)
            {
                foreach (DayOfWeek currentDay in dayList)
                {
                    DateTime possibleDate = lastWeek.AddDays((int)currentDay);
                    // Days in the first week before the series start are skipped and not counted.
                    if (possibleDate >= startingDay)
                    {
                        DateTime utcPossibleDate = eventData.IsAllDay ? possibleDate : eventData.OriginalTimeZone.ConvertToUtc(possibleDate);
                        // A date outside the requested period is not returned but still counts
                        // toward the occurrence limit below.
                        if (utcPossibleDate >= startPeriod && utcPossibleDate <= endPeriod && foundIterations < intervalCount && utcPossibleDate <= recurrenceEndUtc)
                        {
                            WebEventData clonedEventData = eventData.Clone();
                            clonedEventData.EventStartUtc = utcPossibleDate;
                            returnEvents.Add(clonedEventData);
                        }

                        foundIterations++;
                    }
                }

                try
                {
                    // Skips whole weeks by the multiple, e.g. a multiple of 2 visits every other
                    // week.
                    lastWeek = lastWeek.AddDays(eventData.Recurrence.RecurrenceMultiple * 7);
                }
                catch (Exception)
                {
                    // Date overflow from addition - End of time reached
                    break;
                }

                if (foundIterations >= intervalCount)
                {
                    // iCal recurrence has hit it's max interval count
                    break;
                }
            }

            // add valid variances to the returned list of events.
            foreach (string dateKey in occurrenceVarianceHashtable.Keys)
            {
                foreach (WebEventData variance in occurrenceVarianceHashtable[dateKey])
                {
                    // NOTE:  Cancelled events may be returned on purpose.  This indicates a variance that existed in the original recurring event.
                    if (variance.EventStartUtc >= startPeriod && variance.EventStartUtc <= endPeriod)
                    {
                        if (!variance.IsCancelled)
                        {
                            returnEvents.Add(variance);
                        }
                        else
                        {
                            // A cancelled variance removes the generated occurrence with the same
                            // UTC start; if none matches, Find yields null and nothing is removed.
                            returnEvents.Remove(returnEvents.Find(w => w.EventStartUtc == variance.EventStartUtc));
                        }
                    }
                }
            }

            return returnEvents;
        }

        /// <summary>
        /// Get an iCalendar RRULE string representing the recurrence information in a weekly recurring event
        /// </summary>
        /// <param name="eventData">Event data representing a recurring event, including event details and recurrence information</param>
        /// <returns>An iCalendar RRULE</returns>
        public override string GetICalendarString(WebEventData eventData)
        {
            if (eventData.Recurrence == null || eventData.Recurrence.RecurrenceType != Common.RecurrenceType.Weekly)
            {
                throw new ArgumentException(Errors.WeeklyRecurrenceManager_InvalidRecurrenceType, "eventData");
            }

            StringBuilder calendarFeedBuilder = new StringBuilder();
            calendarFeedBuilder.Append("RRULE:FREQ=WEEKLY");
            AppendICalInterval(calendarFeedBuilder, eventData);
            AppendICalEndDate(calendarFeedBuilder, eventData);
            // The builder already holds the FREQ part, so this separator is always written.
            if (calendarFeedBuilder.Length > 0)
            {
                calendarFeedBuilder.Append(";");
            }

            calendarFeedBuilder.AppendFormat("WKST=SU;BYDAY={0}", GetICalWeekdayAbbreviations(eventData));

            calendarFeedBuilder.AppendLine();
            return calendarFeedBuilder.ToString();
        }
    }
}
