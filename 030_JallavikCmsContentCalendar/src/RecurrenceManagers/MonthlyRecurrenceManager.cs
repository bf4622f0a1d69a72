/*
 * Turns monthly recurring events into dated occurrences for a period and builds their iCalendar
 * rule. It covers two rule kinds: by date, a fixed day of the month that counts from the end when
 * negative, and by day, the Nth or last of chosen weekdays. GetEventOccurrences checks the type
 * and hands off to one of two private walkers. Each walker starts at the first of the event's
 * start month, steps RecurrenceMultiple months at a time and counts every valid occurrence from
 * the event start against a limit. Each then applies variances: kept ones are appended, cancelled
 * ones remove the matching start.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Content.Calendar.RecurrenceManagers
{
    public class MonthlyRecurrenceManager : RecurrenceManager
    {
        public override List<WebEventData> GetEventOccurrences(WebEventData eventData, List<WebEventData> variances, DateTime startPeriod, DateTime endPeriod)
        {
            if (eventData.Recurrence == null || (eventData.Recurrence.RecurrenceType != RecurrenceType.MonthlyByDate && eventData.Recurrence.RecurrenceType != RecurrenceType.MonthlyByDay))
            {
                throw new ArgumentException(Errors.MonthlyRecurrenceManager_InvalidRecurrenceType, "eventData");
            }

            if (eventData.Recurrence.RecurrenceType == RecurrenceType.MonthlyByDate)
            {
                return GetMonthlyByDateOccurances(eventData, variances, startPeriod, endPeriod);
            }
            else
            {
                return GetMonthlyByDayOccurances(eventData, variances, startPeriod, endPeriod);
            }
        }

        /// <summary>
        /// The builder already holds the FREQ part when the rule-specific part is added, so the
        /// semicolon is always written. Day 15 by date ends in ;BYMONTHDAY=15. DayOfMonth 2 by day
        /// ends in ;BYSETPOS=2;BYDAY= followed by the weekday abbreviations.
        /// </summary>
        public override string GetICalendarString(WebEventData eventData)
        {
            if (eventData.Recurrence == null || (eventData.Recurrence.RecurrenceType != RecurrenceType.MonthlyByDate && eventData.Recurrence.RecurrenceType != RecurrenceType.MonthlyByDay))
            {
                throw new ArgumentException(Errors.MonthlyRecurrenceManager_InvalidRecurrenceType, "eventData");
            }

            StringBuilder calendarString = new StringBuilder();

            calendarString.Append("RRULE:FREQ=MONTHLY");
            RecurrenceManager.AppendICalInterval(calendarString, eventData);
            RecurrenceManager.AppendICalEndDate(calendarString, eventData);

            if (eventData.Recurrence.RecurrenceType == RecurrenceType.MonthlyByDate)
            {
                if (calendarString.Length > 0)
                {
                    calendarString.Append(";");
                }
                calendarString.AppendFormat("BYMONTHDAY={0}", eventData.Recurrence.DayOfMonth);
            }
            else
            {
                if (calendarString.Length > 0)
                {
                    calendarString.Append(";");
                }
                calendarString.AppendFormat("BYSETPOS={0};BYDAY={1}",
                    GetICalWeekCount(eventData), GetICalWeekdayAbbreviations(eventData));
            }

            calendarString.AppendLine();
            return calendarString.ToString();
        }

        /// <summary>
        /// Maps the stored DayOfMonth position to the BYSETPOS text: 1 to 4 pass through and -1
        /// means the last; any other value yields an empty string.
        /// </summary>
        private static string GetICalWeekCount(WebEventData eventData)
        {
            switch (eventData.Recurrence.DayOfMonth)
            {
                case 1: return "1";
                case 2: return "2";
                case 3: return "3";
                case 4: return "4";
                case -1: return "-1";
                default: return string.Empty;
            }
        }

        /// <summary>
        /// Repeats the type check, so calling it directly with a MonthlyByDay event also throws.
        /// </summary>
        private List<WebEventData> GetMonthlyByDateOccurances(WebEventData eventData, List<WebEventData> variances, DateTime startPeriod, DateTime endPeriod)
        {
            if (eventData.Recurrence == null || eventData.Recurrence.RecurrenceType != RecurrenceType.MonthlyByDate)
            {
                throw new ArgumentException(Errors.MonthlyRecurrenceManager_InvalidRecurrenceType, "eventData");
            }

            List<WebEventData> eventOccurrences = new List<WebEventData>();
            int occurrences = 0;          //counter
            int intervals = Int32.MaxValue;
            Dictionary<string, List<WebEventData>> varianceHashtable = GetVarianceHashtable(variances);

            DateTime currentDateTime = new DateTime(eventData.EventStartUtc.Year, eventData.EventStartUtc.Month, 1);
            DateTime originalTimeZoneEventStart = WebEventData.GetOriginalTimeZoneEventStart(eventData);

            DateTime endDateTime = endPeriod;
            // A recurrence end date within five days of DateTime.MinValue or DateTime.MaxValue is
            // not used as a limit; any other end date earlier than endPeriod replaces it.
            if (eventData.Recurrence.EndDateUtc > DateTime.MinValue.AddDays(5.0) && eventData.Recurrence.EndDateUtc < DateTime.MaxValue.AddDays(-5.0) && eventData.Recurrence.EndDateUtc < endPeriod)
            {
                endDateTime = eventData.Recurrence.EndDateUtc;
            }

            // Zero intervals is replaced by a cap of 1000 occurrences, so an unbounded rule still
            // stops.
            intervals = (eventData.Recurrence.Intervals == 0) ? 1000 : eventData.Recurrence.Intervals;

            while (currentDateTime <= endDateTime)
            {
                int displayDayOfMonth = eventData.Recurrence.DayOfMonth;
                int daysInMonth = DateTime.DaysInMonth(currentDateTime.Year, currentDateTime.Month);

                // A negative day counts back from the month end: -1 in a 30-day month gives 30,
                // and -2 gives 29.
                if (displayDayOfMonth < 0)
                {
                    displayDayOfMonth = displayDayOfMonth + daysInMonth + 1;
                }

            // A positive day past the month's length, such as 31 in April, yields no occurrence
            // that month and is not counted.
            if (displayDayOfMonth <= daysInMonth)
            {
                DateTime eventStartUtc = WebEventData.GetEventStartUtcForOccurrence(eventData, new DateTime(currentDateTime.Year, currentDateTime.Month, displayDayOfMonth));
                // create object
                if (eventStartUtc >= startPeriod && eventStartUtc <= endDateTime && occurrences < intervals)
                {
                    WebEventData variance = eventData.Clone();
                    variance.EventStartUtc = eventStartUtc;
                    eventOccurrences.Add(variance);
                }
                // Counting happens whether or not the date falls in the period: with a limit of 5
                // from January and a period starting in April, January to March use 3, so only
                // April and May can be returned.
                occurrences++;
              }

                //jump forward the specified number of months
                try
                {
                    // AddMonths throws past DateTime.MaxValue, and the catch ends the walk.
                    currentDateTime = currentDateTime.AddMonths(eventData.Recurrence.RecurrenceMultiple);
                }
                catch (Exception)
                {
                    break;
                }

                // check if we have the right number of occurrencess - bail out if we do
                if (occurrences >= intervals)
                {
                    break;
                }
            }

            foreach (string key in varianceHashtable.Keys)
            {
                foreach (WebEventData variance in varianceHashtable[key])
                {
                    // Unlike the generation loop, variances are matched against endPeriod, not the
                    // capped end date, so a variance after the recurrence end but inside the
                    // period is still applied.
                    if (variance.EventStartUtc >= startPeriod && variance.EventStartUtc <= endPeriod)
                    {
                        // add a variance if it is found - or remove an occurrence that has been cancelled
                        if (!variance.IsCancelled)
                        {
                            eventOccurrences.Add(variance);
                        }
                        else
                        {
                            // Removes the first generated occurrence whose start equals the
                            // cancelled variance's start; nothing is removed when none matches.
                            eventOccurrences.Remove(
                                eventOccurrences.Find(
                                    delegate(WebEventData w)
                                    { return w.EventStartUtc == variance.EventStartUtc; }));
                        }
                    }
                }
            }

            return eventOccurrences;
        }

        /// <summary>
        /// Relies on the caller having checked that Recurrence is set and of type MonthlyByDay; it
        /// performs no such check itself.
        /// </summary>
        private List<WebEventData> GetMonthlyByDayOccurances(WebEventData eventData, List<WebEventData> variances, DateTime startPeriod, DateTime endPeriod)
        {
            List<WebEventData> eventOccurrences = new List<WebEventData>();
            int occurrences = 0;          //counter
            int intervals = Int32.MaxValue;
            DateTime currentDateTime = new DateTime(eventData.EventStartUtc.Year, eventData.EventStartUtc.Month, 1);
            Dictionary<string, List<WebEventData>> varianceHashtable = GetVarianceHashtable(variances);
            // The event start as wall-clock time in its original time zone; its hour and minute
            // are reapplied to each generated date.
            DateTime originalTimeZoneEventStart = eventData.OriginalTimeZone.ConvertUtcToTimeZone(eventData.EventStartUtc);
            DateTime endDateTime = endPeriod;

            if (eventData.Recurrence.EndDateUtc > DateTime.MinValue.AddDays(5.0) && eventData.Recurrence.EndDateUtc < DateTime.MaxValue.AddDays(-5.0) && eventData.Recurrence.EndDateUtc < endPeriod)
            {
                endDateTime = eventData.Recurrence.EndDateUtc;
            }

            intervals = (eventData.Recurrence.Intervals == 0) ? 1000 : eventData.Recurrence.Intervals;

            while (currentDateTime <= endDateTime)
            {
                DateTime newEventStartUtc = new DateTime(currentDateTime.Year, currentDateTime.Month, 1, originalTimeZoneEventStart.Hour, originalTimeZoneEventStart.Minute, originalTimeZoneEventStart.Second);
                Collection<DayOfWeek> daysOfWeek = eventData.Recurrence.GetDayOfWeekList();

                // A month is skipped without counting when no weekday is selected or DayOfMonth is
                // not a defined RecurrenceDayOfMonth value. Otherwise the value set above is
                // replaced inside this branch.
                if ((daysOfWeek.Count > 0) && Enum.IsDefined(typeof(RecurrenceDayOfMonth), eventData.Recurrence.DayOfMonth))
                {
                    RecurrenceDayOfMonth dayOfMonth = (RecurrenceDayOfMonth)eventData.Recurrence.DayOfMonth;

                    if (dayOfMonth != RecurrenceDayOfMonth.Last)
                    {
                        // The numeric value of the RecurrenceDayOfMonth member is passed as the
                        // position N within the month.
                        newEventStartUtc = CalendarUtility.GetNthDayOccurenceInMonth(daysOfWeek, (int)dayOfMonth, currentDateTime.Month, currentDateTime.Year);
                    }
                    else
                    {
                        newEventStartUtc = CalendarUtility.GetLastDayOccurrenceInMonth(daysOfWeek, currentDateTime.Month, currentDateTime.Year);
                    }

                    // The original local hour and minute are added to the date from
                    // CalendarUtility, and the result is converted from the original time zone to
                    // UTC.
                    newEventStartUtc = newEventStartUtc.AddHours(originalTimeZoneEventStart.Hour);
                    newEventStartUtc = newEventStartUtc.AddMinutes(originalTimeZoneEventStart.Minute);
                    DateTime eventStartUtc = eventData.OriginalTimeZone.ConvertToUtc(newEventStartUtc);

                    
                    // Dates before the event's own start are neither returned nor counted, such as
                    // a first Monday in the start month that comes before a later start day.
                    if (eventStartUtc >= eventData.EventStartUtc)
                    {
                        if (eventStartUtc >= startPeriod && eventStartUtc <= endDateTime && occurrences < intervals)
                        {
                            // create object
                            WebEventData variance = eventData.Clone();
                            variance.EventStartUtc = eventStartUtc;
                            eventOccurrences.Add(variance);
                        }
                        occurrences++;
                    }
                }
                
                //jump forward the specified number of months
                currentDateTime = currentDateTime.AddMonths(eventData.Recurrence.RecurrenceMultiple);

                // check if we have the right number of occurrencess - bail out if we do
                if (occurrences >= intervals)
                {
                    // Stops once the limit of counted occurrences is reached, which may be before
                    // endDateTime.
                    break;
                }
            }

            foreach (string key in varianceHashtable.Keys)
            {
                foreach (WebEventData variance in varianceHashtable[key])
                {
                    if (variance.EventStartUtc >= startPeriod && variance.EventStartUtc <= endPeriod)
                    {
                        // add a variance if it is found - or remove an occurrence that has been cancelled
                        if (!variance.IsCancelled)
                        {
                            eventOccurrences.Add(variance);
                        }
                        else
                        {
                            eventOccurrences.Remove(
                                eventOccurrences.Find(
                                    delegate(WebEventData w)
                                    { return w.EventStartUtc == variance.EventStartUtc; }));
                        }
                    }
                }
            }

            return eventOccurrences;
        }
    }
}
