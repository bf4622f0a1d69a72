/*
 * Maps a date to its week of the month (day divided by seven, rounded up), cast to
 * RecurrenceDayOfMonth, or to Last when the date is within the month's final seven days.
 */
namespace Jallavik.Cms.Common.Calendar
{
    using System;

    public static class CalendarFunctions
    {
        public static RecurrenceDayOfMonth GetRecurrenceDayOfWeek(DateTime date)
        {
            int week = date.Day / 7;
            // Day 14 stays week 2, while day 15 becomes week 3.
            if (date.Day > week * 7)
            {
                week++;
            }
            RecurrenceDayOfMonth day = (RecurrenceDayOfMonth)week;
            if (date.Day + 7 > System.DateTime.DaysInMonth(date.Year, date.Month))
                day = RecurrenceDayOfMonth.Last;

            return day;
        }
    }
}
