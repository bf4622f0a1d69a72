namespace Jallavik.Cms.Content.Calendar.RecurrenceManagers
{
    using System;
    using System.Collections.Generic;
    using System.Text;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Common.Calendar;

    /// <summary>
    /// Recurrence transofrmations for yearly recurring events.
    /// </summary>
    public class YearlyRecurrenceManager : RecurrenceManager
    {
        /// <summary>
        /// Get a list of yearly occurrence dates for a yearly recurring event.
        /// </summary>
        /// <param name="eventData">Event data representing a recurring event, including event details and recurrence information</param>
        /// <param name="variances">Variances associated with the recurring event</param>
        /// <param name="startPeriod">(UTC) Gets the yearly occurrence dates that exist after or exactly at this date</param>
        /// <param name="endPeriod">(UTC) Gets the occurrence dates that exist before or exactly at this date</param>
        /// <returns>A list of Event data containing only the event start date populated.  this list includes all valid occurrences (i.e. non-cancelled) based on the query parameters. WARNING:  the set of returned events may include cancelled events if explicitly designated in the variances parameter (valid when the recurrence will still happen despite an exception date for this event).</returns>
        public override List<WebEventData> GetEventOccurrences(WebEventData eventData, List<WebEventData> variances, DateTime startPeriod, DateTime endPeriod)
        {
            // Only a non-null yearly recurrence is accepted.
            if (eventData.Recurrence == null || eventData.Recurrence.RecurrenceType != RecurrenceType.Yearly)
            {
                throw new ArgumentException(Errors.YearlyRecurrenceManager_InvalidRecurrenceType, "eventData");
            }

            Dictionary<string, List<WebEventData>> yearlyOccurrenceVarianceHashtable = GetVarianceHashtable(variances);
            List<WebEventData> returnEvents = new List<WebEventData>();
            int foundIterations = 0;
            int yearlyIntervalCount = int.MaxValue;
            DateTime loopDate = eventData.EventStartUtc;
            // Steps back to the last day of the previous month, so each year's iteration starts
            // from a fixed point before the month.
            loopDate = loopDate.AddDays(-loopDate.Day);
            DateTime recurrenceEndDate = endPeriod;

            if (eventData.Recurrence.EndDateUtc > DateTime.MinValue.AddDays(5) && eventData.Recurrence.EndDateUtc < DateTime.MaxValue.AddDays(-5) && eventData.Recurrence.EndDateUtc < recurrenceEndDate)
            {
                recurrenceEndDate = eventData.Recurrence.EndDateUtc;
            }

            WebEventData.GetOriginalTimeZoneEventStart(eventData);
            // With no count set, the series stops after 1000 occurrences.
            yearlyIntervalCount = eventData.Recurrence.Intervals == 0 ? 1000 : eventData.Recurrence.Intervals;

            // Calculate DayOfWeek requirements
            System.Collections.ObjectModel.Collection<DayOfWeek> dayList = eventData.Recurrence.GetDayOfWeekList();

            // No weekdays selected means every weekday qualifies.
            if (dayList.Count == 0)
            {
                dayList.Add(DayOfWeek.Sunday);
                dayList.Add(DayOfWeek.Monday);
                dayList.Add(DayOfWeek.Tuesday);
                dayList.Add(DayOfWeek.Wednesday);
                dayList.Add(DayOfWeek.Thursday);
                dayList.Add(DayOfWeek.Friday);
                dayList.Add(DayOfWeek.Saturday);
            }

            bool pastYear = false;
            while (loopDate <= recurrenceEndDate)
            {
                int occurrenceDay = eventData.Recurrence.DayOfMonth;

                DateTime upcomingYear = default(DateTime);
                // A day of month of -1 means the last day of the recurrence month, looked up per
                // year so February gets 28 or 29.
                if (eventData.Recurrence.DayOfMonth == -1)
                {
                    // last day of the specified month
                    occurrenceDay = DateTime.DaysInMonth(loopDate.Year, eventData.Recurrence.Month);
                    upcomingYear = new DateTime(loopDate.Year, eventData.Recurrence.Month, occurrenceDay);
                    // Once one year has fallen before the event's own start, pastYear stays set
                    // and every later year is also moved one year ahead.
                    if (upcomingYear.Date < eventData.EventStart.Date || pastYear)
                    {
                        upcomingYear = upcomingYear.AddYears(1);
                        occurrenceDay = DateTime.DaysInMonth(upcomingYear.Year, eventData.Recurrence.Month);
                        upcomingYear = new DateTime(upcomingYear.Year, upcomingYear.Month, occurrenceDay);
                        pastYear = true;
                    }
                }
                else if (dayList.Count < 7)
                {
                    // specific days specified, we need to find the specific day(s) within by 'inner month' interval.
                    upcomingYear = new DateTime(loopDate.Year, eventData.Recurrence.Month, 1);
                    if (upcomingYear.Date < eventData.EventStart.Date || pastYear)
                    {
                        upcomingYear = upcomingYear.AddYears(1);
                        pastYear = true;
                    }
                }
                else
                {
                    // Checks the plain day of month against the start to decide whether to move a
                    // year ahead, then restarts from the first of the month for the weekday count
                    // below.
                    upcomingYear = new DateTime(loopDate.Year, eventData.Recurrence.Month, occurrenceDay);
                    if (upcomingYear.Date < eventData.EventStart.Date || pastYear)
                    {
                        upcomingYear = upcomingYear.AddYears(1);
                        pastYear = true;
                    }

                    upcomingYear = new DateTime(loopDate.Year, eventData.Recurrence.Month, 1);
                }

                int daysFound = 0;
                // For a non-negative day, counts forward to the DayOfMonth-th day that falls on a
                // listed weekday; with all seven weekdays this is that calendar day.
                if (eventData.Recurrence.DayOfMonth >= 0)
                {
                    upcomingYear = upcomingYear.AddDays(-1);
                    for (; daysFound < eventData.Recurrence.DayOfMonth; daysFound++)
                    {
                        upcomingYear = upcomingYear.AddDays(1);
                        while (!dayList.Contains(upcomingYear.DayOfWeek))
                        {
                            upcomingYear = upcomingYear.AddDays(1);
                        }
                    }
                }
                else
                {
                    // For the last-day case, steps back from the month's last day to the nearest
                    // listed weekday.
                    while (!dayList.Contains(upcomingYear.DayOfWeek))
                    {
                        upcomingYear = upcomingYear.AddDays(-1);
                    }
                }

                occurrenceDay = upcomingYear.Day;
                DateTime possibleDate = WebEventData.GetEventStartUtcForOccurrence(eventData, new DateTime(upcomingYear.Year, eventData.Recurrence.Month, occurrenceDay));

                // Dates before the series start are neither returned nor counted.
                if (possibleDate >= eventData.EventStartUtc)
                {
                    if (possibleDate >= startPeriod && possibleDate <= recurrenceEndDate)
                    {
                        WebEventData clonedEventData = eventData.Clone();
                        clonedEventData.EventStartUtc = possibleDate;
                        returnEvents.Add(clonedEventData);
                    }

                    foundIterations++;
                }

                // Checked before advancing so the loop ends as soon as the count is reached.
                if (foundIterations >= yearlyIntervalCount)
                {
                    // iCal recurrence has hit it's max interval count
                    break;
                }

                try
                {
                    // Advances by the multiple in years; overflow past the end of the DateTime
                    // range ends the loop.
                    loopDate = loopDate.AddYears(eventData.Recurrence.RecurrenceMultiple);
                }
                catch (Exception)
                {
                    // Date overflow from addition - End of time reached
                    break;
                }
            }

            // add valid variances to the returned list of events.
            foreach (string dateKey in yearlyOccurrenceVarianceHashtable.Keys)
            {
                foreach (WebEventData variance in yearlyOccurrenceVarianceHashtable[dateKey])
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
                            returnEvents.Remove(returnEvents.Find(w => w.EventStartUtc == variance.EventStartUtc));
                        }
                    }
                }
            }

            return returnEvents;
        }

        /// <summary>
        /// Get an iCalendar RRULE string representing the recurrence information in a yearly recurring event.
        /// </summary>
        /// <param name="eventData">Event data representing a recurring event, including event details and recurrence information</param>
        /// <returns>An iCalendar RRULE</returns>
        public override string GetICalendarString(WebEventData eventData)
        {
            if (eventData.Recurrence == null || eventData.Recurrence.RecurrenceType != RecurrenceType.Yearly)
            {
                throw new ArgumentException(Errors.YearlyRecurrenceManager_InvalidRecurrenceType, "eventData");
            }

            StringBuilder calendarFeedBuilder = new StringBuilder();
            calendarFeedBuilder.Append("RRULE:FREQ=YEARLY");
            AppendICalInterval(calendarFeedBuilder, eventData);
            AppendICalEndDate(calendarFeedBuilder, eventData);
            if (calendarFeedBuilder.Length > 0)
            {
                calendarFeedBuilder.Append(";");
            }

            // No day selection or all days gives a fixed month and day; otherwise DayOfMonth acts
            // as the position among matching weekdays in the month.
            if (eventData.Recurrence.Days == 0 || eventData.Recurrence.Days == RecurrenceDaysOfWeek.All)
            {
                calendarFeedBuilder.AppendFormat("BYMONTH={0};BYMONTHDAY={1}", eventData.Recurrence.Month.ToString(), eventData.Recurrence.DayOfMonth.ToString());
            }
            else
            {
                calendarFeedBuilder.AppendFormat("BYSETPOS={0};BYDAY={1};BYMONTH={2}", eventData.Recurrence.DayOfMonth.ToString(), GetICalWeekdayAbbreviations(eventData), eventData.Recurrence.Month.ToString());
            }

            calendarFeedBuilder.AppendLine();
            return calendarFeedBuilder.ToString();
        }
    }
}
