/*
 * Tests how a calendar event expands into occurrences, how variances drop or move single
 * occurrences, and how the event is written as iCalendar text and as stored XML. Event builds each
 * series from one set of data in New York time. Cancelled turns one occurrence into a cancelled
 * variance, which a test passes in a list to the expansion or the export. Days turns results back
 * into sorted New York wall-clock strings. Starts are given in UTC: 15:00 UTC is 10:00 in New York
 * before 10 March 2024, and the expected 10:00 after that date (14:00 UTC) shows that occurrences
 * keep their local time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Content.Calendar;
using Jallavik.Cms.Content.Calendar.EventPersistence;
using Xunit;
using TimeZoneInfo = Jallavik.Cms.Common.TimeZoneInfo;

namespace Jallavik.Cms.Content.Calendar.Tests
{
    /// <summary>
    /// Events as WebEventManager hands them on after reading them: a stored event (and its variances)
    /// wrapped in a WebEvent, expanded by its recurrence manager, exported as iCalendar. New York
    /// time, so that the local time of day holds across the change to daylight saving (10 March 2024).
    /// </summary>
    public class CalendarTests
    {
        /// <summary>
        /// The alias at the top makes this the CMS's own TimeZoneInfo, looked up by its IANA name.
        /// </summary>
        private static readonly TimeZoneInfo NewYork = TimeZoneInfo.GetTimeZoneInfo("America/New_York");

        private static WebEvent Event(RecurrenceData recurrence, DateTime startUtc)
        {
            var request = new EkRequestInformation { SitePath = "/", HostUrl = "127.0.0.1", HostPort = "8080", HttpsProtocol = "off" };
            var data = new WebEventData
            {
                Id = 30, LanguageId = 1033, DisplayTitle = "Choir practice", Location = "Hall", Description = "<p>Bring music</p>",
                Quicklink = "event.aspx?id=30", CurrentTimeZone = NewYork, OriginalTimeZone = NewYork,
                EventStartUtc = startUtc, Duration = TimeSpan.FromHours(1), Recurrence = recurrence
            };
            recurrence.StartDateUtc = startUtc;
            return new WebEvent(request, data);
        }

        private static WebEventData Cancelled(WebEvent series, DateTime occurrenceUtc)
        {
            // Given only the occurrence's UTC start, CreateVariance yields event data for that one
            // occurrence; the flag then marks it cancelled.
            var variance = series.CreateVariance(occurrenceUtc);
            variance.IsCancelled = true;
            return variance;
        }

        private static string[] Days(IEnumerable<WebEventData> occurrences)
        {
            // MM-dd HH:mm strings sort in date order within a single year, so the asserts do not
            // depend on the order the expansion returns.
            return occurrences.Select(o => NewYork.ConvertUtcToTimeZone(o.EventStartUtc).ToString("MM-dd HH:mm")).OrderBy(d => d).ToArray();
        }

        [Fact]
        public void AWeeklyRecurrenceIsExpandedOverARangeLessItsCancelledDate()
        {
            // Mondays and Wednesdays at 10:00 New York time, from Monday 26 February.
            var series = Event(RecurrenceData.CreateWeeklyRecurrence(1, RecurrenceDaysOfWeek.Monday | RecurrenceDaysOfWeek.Wednesday), new DateTime(2024, 2, 26, 15, 0, 0));

            // The range starts on 27 February, so Monday the 26th falls outside it, and the
            // cancelled Wednesday 6 March is left out.
            var occurrences = series.GetEventOccurrenceList(new DateTime(2024, 2, 27), new DateTime(2024, 3, 20), new List<WebEventData> { Cancelled(series, new DateTime(2024, 3, 6, 15, 0, 0)) });

            // The 20 March occurrence is expected, so a range end at midnight still takes in that
            // day.
            Assert.Equal(new[] { "02-28 10:00", "03-04 10:00", "03-11 10:00", "03-13 10:00", "03-18 10:00", "03-20 10:00" }, Days(occurrences));
            Assert.All(occurrences, o => Assert.Equal(TimeSpan.FromHours(1), o.Duration));
        }

        [Fact]
        public void AMonthlyRecurrenceIsExpandedOverARange()
        {
            // The second Tuesday of every other month.
            var series = Event(RecurrenceData.CreateMonthlyByDayRecurrence(2, RecurrenceDayOfMonth.Second, RecurrenceDaysOfWeek.Tuesday), new DateTime(2024, 1, 9, 15, 0, 0));

            // Every other month from January gives January, March, May and July, whose second
            // Tuesdays are the 9th, 12th, 14th and 9th; September lies past the range.
            Assert.Equal(new[] { "01-09 10:00", "03-12 10:00", "05-14 10:00", "07-09 10:00" }, Days(series.GetEventOccurrenceList(new DateTime(2024, 1, 1), new DateTime(2024, 8, 31))));
        }

        [Fact]
        public void AnEventIsExportedAsICalendar()
        {
            var series = Event(RecurrenceData.CreateWeeklyRecurrence(1, RecurrenceDaysOfWeek.Monday | RecurrenceDaysOfWeek.Wednesday), new DateTime(2024, 2, 26, 15, 0, 0));
            // Intervals is written as COUNT=10 in the RRULE below, so here it counts occurrences.
            series.Recurrence.Intervals = 10;
            // Moves the 4 March occurrence to 5 March, both at 15:00 UTC.
            var moved = series.CreateVariance(new DateTime(2024, 3, 4, 15, 0, 0), new DateTime(2024, 3, 5, 15, 0, 0));

            string ical = series.ToICalendarString(new List<WebEventData> { Cancelled(series, new DateTime(2024, 3, 6, 15, 0, 0)), moved });
            var lines = ical.Split(new[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries);

            // Two events: the series and the moved occurrence; the cancelled one appears only as
            // an EXDATE.
            Assert.Equal(2, lines.Count(l => l == "BEGIN:VEVENT"));
            Assert.Equal(2, lines.Count(l => l == "END:VEVENT"));
            Assert.Contains("UID:30", lines);
            Assert.Contains("SUMMARY:Choir practice", lines);
            Assert.Contains("LOCATION:Hall", lines);
            // The description's paragraph tags are gone in the export.
            Assert.Contains("DESCRIPTION:Bring music", lines);
            Assert.Contains("URL:http://127.0.0.1:8080/event.aspx?id=30", lines);
            // Times are written in the event's zone, named by its quoted display name: 15:00 UTC
            // becomes 10:00, and the one-hour duration gives the 11:00 end.
            Assert.Contains("DTSTART;TZID=\"" + NewYork.DisplayName + "\":20240226T100000", lines);
            Assert.Contains("DTEND;TZID=\"" + NewYork.DisplayName + "\":20240226T110000", lines);
            Assert.Contains("RRULE:FREQ=WEEKLY;INTERVAL=1;COUNT=10;WKST=SU;BYDAY=MO,WE", lines);
            // 6 March 15:00 UTC, before the change to daylight saving, is 10:00 local.
            Assert.Contains("EXDATE;TZID=\"" + NewYork.DisplayName + "\":20240306T100000", lines);
            // The moved occurrence is its own event of the series, naming the occurrence it replaces.
            Assert.Contains("RECURRENCE-ID:20240304T150000Z", lines);
            Assert.Contains("DTSTART;TZID=\"" + NewYork.DisplayName + "\":20240305T100000", lines);
        }

        [Fact]
        public void AnOccurrenceCountEndsTheSeriesWhereverTheRangeStarts()
        {
            // The 31st of each month, five times: months without a 31st are skipped and not counted.
            var series = Event(RecurrenceData.CreateMonthlyByDateRecurrence(1, 31), new DateTime(2024, 1, 31, 15, 0, 0));
            // Five occurrences in all, counted only on months that have a 31st: January, March,
            // May, July, August.
            series.Recurrence.Intervals = 5;

            Assert.Equal(new[] { "01-31 10:00", "03-31 10:00", "05-31 10:00", "07-31 10:00", "08-31 10:00" }, Days(series.GetEventOccurrenceList(new DateTime(2024, 1, 1), new DateTime(2024, 12, 31))));
            // A range from June still yields only July and August, since the three earlier
            // occurrences use up the count from the series start.
            Assert.Equal(new[] { "07-31 10:00", "08-31 10:00" }, Days(series.GetEventOccurrenceList(new DateTime(2024, 6, 1), new DateTime(2024, 12, 31))));
        }

        [Fact]
        public void ADailyCountOnWeekdaysIsNotUsedUpByTheWeekendBeforeTheRange()
        {
            // Five weekdays from Friday 1 March: Friday, then Monday to Thursday.
            var series = Event(RecurrenceData.CreateDailyRecurrence(RecurrenceDaysOfWeek.Weekdays), new DateTime(2024, 3, 1, 15, 0, 0));
            series.Recurrence.Intervals = 5;

            // The series is Friday 1, then Monday 4 to Thursday 7 March; a range from Tuesday 5
            // March shows its last three.
            Assert.Equal(new[] { "03-05 10:00", "03-06 10:00", "03-07 10:00" }, Days(series.GetEventOccurrenceList(new DateTime(2024, 3, 5), new DateTime(2024, 3, 31))));
        }

        [Fact]
        public void ARecurrenceStopsAtItsEndDate()
        {
            var series = Event(RecurrenceData.CreateWeeklyRecurrence(2, RecurrenceDaysOfWeek.Friday), new DateTime(2024, 3, 1, 15, 0, 0));
            // Every second Friday from 1 March gives 1, 15 and 29 March; 12 April lies past the 10
            // April end, though the range runs to June.
            series.Recurrence.EndDateUtc = new DateTime(2024, 4, 10);

            Assert.Equal(new[] { "03-01 10:00", "03-15 10:00", "03-29 10:00" }, Days(series.GetEventOccurrenceList(new DateTime(2024, 3, 1), new DateTime(2024, 6, 30))));
            // An end at midnight is written as a date.
            Assert.Equal("RRULE:FREQ=WEEKLY;INTERVAL=2;UNTIL=20240410;WKST=SU;BYDAY=FR", series.GetRecurrenceManager().GetICalendarString(series).Trim());
        }

        [Fact]
        public void TheLastWeekdayOfAMonthIsItsPositionFromTheEnd()
        {
            var series = Event(RecurrenceData.CreateMonthlyByDayRecurrence(1, RecurrenceDayOfMonth.Last, RecurrenceDaysOfWeek.Friday), new DateTime(2024, 1, 26, 15, 0, 0));

            // Last Fridays: 26 January, 23 February, 29 March; the RRULE marks the last one with
            // BYSETPOS=-1.
            Assert.Equal(new[] { "01-26 10:00", "02-23 10:00", "03-29 10:00" }, Days(series.GetEventOccurrenceList(new DateTime(2024, 1, 1), new DateTime(2024, 3, 31))));
            Assert.Equal("RRULE:FREQ=MONTHLY;INTERVAL=1;BYSETPOS=-1;BYDAY=FR", series.GetRecurrenceManager().GetICalendarString(series).Trim());
        }

        [Fact]
        public void ARangeThatEndsBeforeItStartsIsRefused()
        {
            var series = Event(RecurrenceData.CreateDailyRecurrence(1), new DateTime(2024, 3, 1, 15, 0, 0));

            Assert.Throws<ArgumentException>(() => series.GetEventOccurrenceList(new DateTime(2024, 3, 2), new DateTime(2024, 3, 1)));
        }

        [Fact]
        public void TheEventXmlKeepsTheRecurrenceDaysAndTheOccurrenceItReplaces()
        {
            // The XML that EventDal stores as the event's content and reads back.
            var series = Event(RecurrenceData.CreateWeeklyRecurrence(1, RecurrenceDaysOfWeek.Monday | RecurrenceDaysOfWeek.Wednesday), new DateTime(2024, 2, 26, 15, 0, 0));
            // A variance of the 4 March occurrence, not cancelled, whose XML is read back below.
            var variance = series.CreateVariance(new DateTime(2024, 3, 4, 15, 0, 0));
            string seriesXml = root.GetEventDataXml(series);

            Assert.Contains("<ReoccursWeekly><Multiple>1</Multiple><numOccurences>0</numOccurences><DaysOfWeek>2</DaysOfWeek><DaysOfWeek>8</DaysOfWeek></ReoccursWeekly>", seriesXml);

            var read = new WebEventData { CurrentTimeZone = NewYork, Html = root.GetEventDataXml(variance) };
            root.LoadEventDataFromXml(read);
            Assert.Equal("Choir practice", read.DisplayTitle);
            Assert.Equal("<p>Bring music</p>", read.Description);
            Assert.Equal("Hall", read.Location);
            // The occurrence the variance replaces comes back as OriginalStartUtc, still in UTC.
            Assert.Equal(new DateTime(2024, 3, 4, 15, 0, 0), read.OriginalStartUtc);
            Assert.Equal(NewYork.StandardName, read.OriginalTimeZone.StandardName);
        }
    }
}
