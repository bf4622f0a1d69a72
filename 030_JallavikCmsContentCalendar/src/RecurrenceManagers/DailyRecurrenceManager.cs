/*
 * Turns a daily recurring event into dated occurrences for a requested period and builds its
 * iCalendar rule. When the event starts before the period, the occurrence method jumps to the
 * first step on or after the period start and charges the skipped steps against the occurrence
 * limit. It then walks forward RecurrenceMultiple days at a time, keeping only steps whose weekday
 * is in the Days mask when one is set. Variances are applied last: kept ones are appended, and
 * cancelled ones remove the generated occurrence with the same start.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Content.Calendar.RecurrenceManagers
{
    public class DailyRecurrenceManager : RecurrenceManager
    {
        /// <summary>
        /// Intervals of zero means no count limit. Any positive value caps the occurrences counted
        /// from the event's first start, including those before startPeriod.
        /// </summary>
        public override List<WebEventData> GetEventOccurrences(WebEventData eventData, List<WebEventData> variances, DateTime startPeriod, DateTime endPeriod)
        {
            if (eventData.Recurrence == null || eventData.Recurrence.RecurrenceType != RecurrenceType.Daily)
            {
                throw new ArgumentException(Errors.DailyRecurrenceManager_InvalidRecurrenceType, "eventData");
            }

            int intervals = eventData.Recurrence.Intervals;
            List<WebEventData> eventOccurrences = new List<WebEventData>();
            Dictionary<string,List<WebEventData>> varianceHashtable = GetVarianceHashtable(variances);


            DateTime currentDateTime = eventData.EventStartUtc;
            DateTime endDateTime;

            if (eventData.EventStartUtc < startPeriod)
            {
                TimeSpan ts = startPeriod.Subtract(eventData.EventStartUtc);
                // Rounds the step count up so the first generated date is not before startPeriod:
                // 7 days apart with a multiple of 3 gives 7/3 = 2.33, which becomes 3, so
                // generation starts 9 days after the event start.
                double multiplesDouble = ts.TotalDays / eventData.Recurrence.RecurrenceMultiple;
                int multiples = (int)multiplesDouble;
                if (multiplesDouble - multiples > 0) { multiples++; }
                if (intervals > 0 )
                {
                    // Occurrences skipped before the period count against the limit; if none are left,
                    // no occurrences remain to return.
                    int skipped = multiples;
                    // With a weekday mask, only skipped steps on a selected weekday use up an
                    // occurrence, tested the same way as in the main loop; counting stops once the
                    // limit is reached.
                    if (eventData.Recurrence.Days != RecurrenceDaysOfWeek.None)
                    {
                        skipped = 0;
                        for (int i = 0; i < multiples && skipped < intervals; i++)
                        {
                            DateTime skippedStart = WebEventData.GetEventStartUtcForOccurrence(eventData, eventData.EventStartUtc.AddDays(i * eventData.Recurrence.RecurrenceMultiple));
                            // The full weekday name from the dddd format must match a
                            // RecurrenceDaysOfWeek member name for Enum.Parse; the bitwise test
                            // then checks that weekday's flag in Days.
                            RecurrenceDaysOfWeek skippedWeekday = (RecurrenceDaysOfWeek)Enum.Parse(typeof(RecurrenceDaysOfWeek), skippedStart.ToString("dddd"));
                            if ((eventData.Recurrence.Days & skippedWeekday) == skippedWeekday) { skipped++; }
                        }
                    }
                    intervals -= skipped;
                    if (intervals < 1)
                    {
                        return eventOccurrences;
                    }
                }
                currentDateTime = eventData.EventStartUtc.AddDays(multiples * eventData.Recurrence.RecurrenceMultiple);
            }
            DateTime originalTimeZoneEventStart = WebEventData.GetOriginalTimeZoneEventStart(eventData);

            endDateTime = endPeriod;
            // Generation stops at whichever comes first, the period end or the recurrence end
            // date.
            if (eventData.Recurrence.EndDateUtc < endDateTime) { endDateTime = eventData.Recurrence.EndDateUtc; }

            while (currentDateTime <= endDateTime)
            {
                DateTime eventStartUtc = WebEventData.GetEventStartUtcForOccurrence(eventData, currentDateTime);          
                if (eventData.Recurrence.Days != RecurrenceDaysOfWeek.None)
                {
                    RecurrenceDaysOfWeek currentWeekday = (RecurrenceDaysOfWeek)Enum.Parse(typeof(RecurrenceDaysOfWeek), eventStartUtc.ToString("dddd"));
                    if ((eventData.Recurrence.Days & currentWeekday) == currentWeekday)
                    {
                          WebEventData variance = eventData.Clone();
                          variance.EventStartUtc = eventStartUtc;
                          eventOccurrences.Add(variance);
                    }
                }
                else
                {
                    WebEventData variance = eventData.Clone();
                    variance.EventStartUtc = eventStartUtc;
                    eventOccurrences.Add(variance);
                }
      

                // increment by the set multiple
                try
                {
                    // AddDays throws once the result would pass DateTime.MaxValue, and the catch
                    // ends the walk instead of failing the call.
                    currentDateTime = currentDateTime.AddDays(eventData.Recurrence.RecurrenceMultiple);
                }
                catch (Exception)
                {
                    break;
                }

                // Compares against the limit already reduced by skipped steps: with 10 intervals
                // and 3 skipped, the loop stops after 7 generated occurrences.
                if (intervals > 0 && eventOccurrences.Count >= intervals)
                {
                    break;
                }
            }

            // Only variances starting between startPeriod and the capped end date are applied.
            // Appended variances do not count toward the limit and are not sorted among the
            // generated ones.
            foreach (string key in varianceHashtable.Keys)
            {
                foreach (WebEventData variance in varianceHashtable[key])
                {
                    if (variance.EventStartUtc >= startPeriod && variance.EventStartUtc <= endDateTime)
                    {
                        // add a variance if it is found - or remove an occurrence that has been cancelled
                        if (!variance.IsCancelled)
                        {
                            eventOccurrences.Add(variance);
                        }
                        else
                        {
                            // Removes the first generated occurrence with exactly the same start;
                            // if none matches, the list is unchanged.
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
        /// Builds one RRULE line starting with FREQ=DAILY, then the shared helpers append the
        /// interval, end date and weekday parts in that order before the line break.
        /// </summary>
        public override string GetICalendarString(WebEventData eventData)
        {
            if (eventData.Recurrence == null || eventData.Recurrence.RecurrenceType != RecurrenceType.Daily)
            {
                throw new ArgumentException(Errors.DailyRecurrenceManager_InvalidRecurrenceType, "eventData");
            }

            StringBuilder calendarString = new StringBuilder();

            calendarString.Append("RRULE:FREQ=DAILY");
            RecurrenceManager.AppendICalInterval(calendarString, eventData);
            RecurrenceManager.AppendICalEndDate(calendarString, eventData);
            RecurrenceManager.AppendICalDays(calendarString, eventData);
            calendarString.AppendLine();

            return calendarString.ToString();

        }
    }
}
