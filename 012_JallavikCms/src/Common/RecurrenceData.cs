namespace Jallavik.Cms.Common
{
    using System;
    using System.Collections.ObjectModel;
    using System.Runtime.Serialization;

    /// <summary>
    /// How something repeats: daily, weekly, monthly (by date or by weekday), yearly or not at all,
    /// every <see cref="RecurrenceMultiple"/> periods, between <see cref="StartDateUtc"/> and
    /// <see cref="EndDateUtc"/>. A subscription counts its billing periods in <see cref="Intervals"/>.
    /// Made through the Create* methods, which fill the fields each kind uses.
    /// </summary>
    [Serializable]
    [DataContract]
    public class RecurrenceData
    {
        public RecurrenceData()
        {
            this.RecurrenceMultiple = 1;
            this.EndDateUtc = DateTime.MaxValue;
        }

        [DataMember]
        public long Id { get; set; }

        [DataMember]
        public RecurrenceType RecurrenceType { get; set; }

        /// <summary>Repeats every this many periods (days, weeks, months or years).</summary>
        [DataMember]
        public int RecurrenceMultiple { get; set; }

        /// <summary>The days of the week it falls on (weekly, monthly by day, yearly by day).</summary>
        [DataMember]
        public RecurrenceDaysOfWeek Days { get; set; }

        /// <summary>
        /// The day of the month (monthly by date, yearly), or the week of the month as a
        /// <see cref="RecurrenceDayOfMonth"/> value (monthly or yearly by day; -1 for the last).
        /// </summary>
        [DataMember]
        public int DayOfMonth { get; set; }

        /// <summary>The month of the year (yearly), 1 to 12.</summary>
        [DataMember]
        public int Month { get; set; }

        /// <summary>How many periods a subscription runs for.</summary>
        [DataMember]
        public int Intervals { get; set; }

        [DataMember]
        public DateTime StartDateUtc { get; set; }

        [DataMember]
        public DateTime EndDateUtc { get; set; }

        /// <summary>The time zone the recurrence was set in, from which its days are counted.</summary>
        public TimeZoneInfo OriginatingTimeZone { get; set; }

        /// <summary>Something that happens once.</summary>
        public static RecurrenceData CreateNonRecurrence()
        {
            return new RecurrenceData { RecurrenceType = RecurrenceType.None };
        }

        /// <summary>Every <paramref name="multiple"/> days.</summary>
        public static RecurrenceData CreateDailyRecurrence(int multiple)
        {
            return new RecurrenceData { RecurrenceType = RecurrenceType.Daily, RecurrenceMultiple = multiple, Days = RecurrenceDaysOfWeek.EveryDay };
        }

        /// <summary>Every day that is one of <paramref name="days"/>.</summary>
        public static RecurrenceData CreateDailyRecurrence(RecurrenceDaysOfWeek days)
        {
            return new RecurrenceData { RecurrenceType = RecurrenceType.Daily, Days = days };
        }

        /// <summary>On <paramref name="days"/> of every <paramref name="multiple"/> weeks.</summary>
        public static RecurrenceData CreateWeeklyRecurrence(int multiple, RecurrenceDaysOfWeek days)
        {
            return new RecurrenceData { RecurrenceType = RecurrenceType.Weekly, RecurrenceMultiple = multiple, Days = days };
        }

        /// <summary>On day <paramref name="dayOfMonth"/> of every <paramref name="multiple"/> months.</summary>
        public static RecurrenceData CreateMonthlyByDateRecurrence(int multiple, int dayOfMonth)
        {
            return new RecurrenceData { RecurrenceType = RecurrenceType.MonthlyByDate, RecurrenceMultiple = multiple, DayOfMonth = dayOfMonth };
        }

        /// <summary>On the <paramref name="week"/> <paramref name="days"/> (such as the second Tuesday) of every <paramref name="multiple"/> months.</summary>
        public static RecurrenceData CreateMonthlyByDayRecurrence(int multiple, RecurrenceDayOfMonth week, RecurrenceDaysOfWeek days)
        {
            return new RecurrenceData { RecurrenceType = RecurrenceType.MonthlyByDay, RecurrenceMultiple = multiple, DayOfMonth = (int)week, Days = days };
        }

        /// <summary>
        /// On the weekday of <paramref name="start"/> in its week of the month (such as the second
        /// Tuesday), every <paramref name="multiple"/> months; a day in the month's last seven is
        /// "the last".
        /// </summary>
        public static RecurrenceData CreateMonthlyByDayRecurrence(int multiple, DateTime start)
        {
            return CreateMonthlyByDayRecurrence(multiple, Calendar.CalendarFunctions.GetRecurrenceDayOfWeek(start), ToDays(start.DayOfWeek));
        }

        /// <summary>On day <paramref name="dayOfMonth"/> of month <paramref name="month"/>, every <paramref name="multiple"/> years.</summary>
        public static RecurrenceData CreateYearlyRecurrence(int multiple, int month, int dayOfMonth)
        {
            return new RecurrenceData { RecurrenceType = RecurrenceType.Yearly, RecurrenceMultiple = multiple, Month = month, DayOfMonth = dayOfMonth };
        }

        /// <summary>On the <paramref name="week"/> <paramref name="days"/> of month <paramref name="month"/>, every <paramref name="multiple"/> years.</summary>
        public static RecurrenceData CreateYearlyRecurrence(int multiple, int month, RecurrenceDayOfMonth week, RecurrenceDaysOfWeek days)
        {
            return new RecurrenceData { RecurrenceType = RecurrenceType.Yearly, RecurrenceMultiple = multiple, Month = month, DayOfMonth = (int)week, Days = days };
        }

        /// <summary>The days of the week in <see cref="Days"/>, Sunday first.</summary>
        public Collection<DayOfWeek> GetDayOfWeekList()
        {
            Collection<DayOfWeek> list = new Collection<DayOfWeek>();
            foreach (DayOfWeek day in Enum.GetValues(typeof(DayOfWeek)))
            {
                if ((this.Days & ToDays(day)) != 0)
                {
                    list.Add(day);
                }
            }
            return list;
        }

        public RecurrenceData Clone()
        {
            return (RecurrenceData)this.MemberwiseClone();
        }

        private static RecurrenceDaysOfWeek ToDays(DayOfWeek day)
        {
            return (RecurrenceDaysOfWeek)(1 << (int)day);
        }
    }
}
