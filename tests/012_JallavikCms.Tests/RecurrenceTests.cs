/*
 * Checks how RecurrenceData's factory methods fill a monthly-by-day and a weekly recurrence, and
 * the order in which GetDayOfWeekList returns the days.
 */
using System;
using System.Linq;
using Jallavik.Cms.Common;
using Xunit;

namespace Jallavik.Cms.Tests
{
    public class RecurrenceTests
    {
        [Fact]
        public void MonthlyByDayTakesTheWeekAndWeekdayOfTheStartDate()
        {
            // 14 May 2024 is the second Tuesday of May, so the test expects Second and Tuesday.
            RecurrenceData second = RecurrenceData.CreateMonthlyByDayRecurrence(1, new DateTime(2024, 5, 14));
            Assert.Equal(RecurrenceType.MonthlyByDay, second.RecurrenceType);
            Assert.Equal((int)RecurrenceDayOfMonth.Second, second.DayOfMonth);
            Assert.Equal(new[] { DayOfWeek.Tuesday }, second.GetDayOfWeekList().ToArray());

            // 28 May is the fourth Tuesday, and no Tuesday follows it in May, so the test expects
            // Last rather than Fourth; the multiple 2 is kept as given.
            RecurrenceData last = RecurrenceData.CreateMonthlyByDayRecurrence(2, new DateTime(2024, 5, 28));
            Assert.Equal((int)RecurrenceDayOfMonth.Last, last.DayOfMonth);
            Assert.Equal(2, last.RecurrenceMultiple);
        }

        [Fact]
        public void WeeklyRecurrenceListsItsDaysSundayFirst()
        {
            // The days come back in DayOfWeek order from Sunday, not in the order the flags were
            // combined.
            RecurrenceData weekly = RecurrenceData.CreateWeeklyRecurrence(1, RecurrenceDaysOfWeek.Weekends | RecurrenceDaysOfWeek.Wednesday);

            Assert.Equal(new[] { DayOfWeek.Sunday, DayOfWeek.Wednesday, DayOfWeek.Saturday }, weekly.GetDayOfWeekList().ToArray());
        }
    }
}
