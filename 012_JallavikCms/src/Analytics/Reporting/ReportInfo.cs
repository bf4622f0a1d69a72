/*
 * Builds analytics report totals as a tree keyed by calendar parts. YearTotalData holds
 * MonthTotalData entries, which hold per-day entries, and TrendReportData groups plain named
 * values into YearValueData entries by year. Items enter at the top through AddValue or Add, which
 * create any missing bucket for the item's date part, look its index up again and forward the item
 * down, while the total classes and TrendReportData also record the largest single-item value they
 * have seen. Reads go the other way: sums and lists are recomputed on every call from the
 * children, and per-day or per-month queries find the bucket by a linear scan and fall back to
 * zero or an empty TimeSpan when it is absent. Rates and averages are built from these sums
 * through the shared GetRatio and GetPercent helpers.
 */
namespace Jallavik.Cms.Analytics.Reporting
{
    using System;
    using System.Collections.Generic;
    using Common;

    /// <summary>
    /// Month-level container of per-day totals. Every metric is recomputed from the day list on
    /// each read, with nothing cached, so each read costs a pass over the days. The Maximum
    /// properties are the only stored figures, and only AddValue or their public setters change
    /// them.
    /// </summary>
    [Serializable ()]
    public class MonthTotalData
    {
        /// <summary>
        /// With the parameterless constructor, month and year take the current UTC month and year
        /// at the moment of construction; the two-argument constructor overwrites both.
        /// </summary>
        private int _month = DateTime.UtcNow.Month;
        private int _year = DateTime.UtcNow.Year;
        /// <summary>
        /// Days are kept in insertion order, one entry per day number as long as AddValue is the
        /// only writer; every lookup and sum walks this list.
        /// </summary>
        private List<DayTotalData> _days = new List<DayTotalData> ();

        public MonthTotalData ()
        {
        }

        /// <summary>
        /// No range check is made, so a month of 0 or 13 is stored as given.
        /// </summary>
        public MonthTotalData (int month, int year)
        {
            this._month  = month;
            this._year = year;
        }

        /// <summary>
        /// Concatenates each day's dates into a new list on every call, so a caller may change the
        /// result without touching this object. The order is that of each day's first arrival, not
        /// calendar order.
        /// </summary>
        public List<DateTime> GetDateTimes
        {
            get
            {
                List<DateTime> _toReturn = new List<DateTime> ();
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toReturn.AddRange (this._days [i].GetDateTimes);
                }
                return _toReturn;
            }
        }

        /// <summary>
        /// Flattens the days' items in the same day-insertion order, into a fresh list each time.
        /// </summary>
        public List<AnalyticsReportItem> GetTrends
        {
            get
            {
                List<AnalyticsReportItem> _toReturn = new List<AnalyticsReportItem> ();
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toReturn.AddRange (this._days [i].GetTrends);
                }
                return _toReturn;
            }
        }

        public int Month
        {
            get
            {
                return this._month;
            }
        }

        public int Year
        {
            get
            {
                return this._year;
            }
        }

        /// <summary>
        /// Summed in a long from each day's TotalItems, unlike the int metric sums below.
        /// </summary>
        public long TotalItems
        {
            get
            {
                long _toReturn = 0;
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toReturn += this._days [i].TotalItems;
                }
                return _toReturn;
            }
        }

        /// <summary>
        /// Largest value of one metric carried by any single item passed to AddValue, not the
        /// largest daily sum. Items with 3 and 4 visits for the same day leave MaximumVisits at 4
        /// while Visits reads 7. Because it starts at 0, it stays 0 when every item carries zero or
        /// negative values.
        /// </summary>
        public int MaximumVisits { get; set; }

        public int MaximumPageViews { get; set; }

        public int MaximumUniqueViews { get; set; }

        public double MaximumTimeOnSite { get; set; }

        public int MaximumBounces { get; set; }

        public int MaximumExits { get; set; }

        public int MaximumEntrances { get; set; }

        /// <summary>
        /// Sum of the days' visits, recomputed per read; the other int metric sums below follow the
        /// same loop.
        /// </summary>
        public int Visits
        {
            get
            {
                int _toReturn = 0;
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toReturn += this._days [i].Visits;
                }
                return _toReturn;
            }
        }

        public int PageViews
        {
            get
            {
                int _toREturn = 0;
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toREturn += this._days [i].PageViews;
                }
                return _toREturn;
            }
        }

        public int UniqueViews
        {
            get
            {
                int _toREturn = 0;
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toREturn += this._days [i].UniqueViews;
                }
                return _toREturn;
            }
        }

        public double TimeOnSite
        {
            get
            {
                double _toReturn = 0.0;
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toReturn += this._days [i].TimeOnSite;
                }
                return _toReturn;
            }
        }

        public double TimeOnPage
        {
            get
            {
                double _toReturn = 0.0;
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toReturn += this._days [i].TimeOnPage;
                }
                return _toReturn;
            }
        }

        public int Bounces
        {
            get
            {
                int _toReturn = 0;
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toReturn += this._days [i].Bounces;
                }
                return _toReturn;
            }
        }

        public int Exits
        {
            get
            {
                int _toReturn = 0;
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toReturn += this._days [i].Exits;
                }
                return _toReturn;
            }
        }

        public int Entrances
        {
            get
            {
                int _toReturn = 0;
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toReturn += this._days [i].Entrances;
                }
                return _toReturn;
            }
        }

        public int NewVisits
        {
            get
            {
                int _toReturn = 0;
                for (var i = 0; i < this._days.Count; i++)
                {
                    _toReturn += this._days [i].NewVisits;
                }
                return _toReturn;
            }
        }

        /// <summary>
        /// Passes the month's summed time on site and summed visits to GetRatio. The figure is
        /// taken over month totals, not by averaging the daily averages, so busy days weigh more.
        /// </summary>
        public double AverageTimeOnSite
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetRatio (this.TimeOnSite, this.Visits);
            }
        }

        /// <summary>
        /// Math.Round uses its default round-half-to-even rule, so 74.5 seconds becomes 74 and 75.5
        /// becomes 76 before the value is turned into a TimeSpan.
        /// </summary>
        public TimeSpan AverageTimeSpanOnSite
        {
            get
            {
                return TimeSpan.FromSeconds (Math.Round (this.AverageTimeOnSite));
            }
        }

        public double AverageTimeOnPage
        {
            get
            {
                // Exits are left out of the denominator. With 50 page views and 10 exits, the
                // summed time on page is set against 40 views. When exits equal page views the
                // denominator is 0, and the result is whatever GetRatio gives for that.
                return Jallavik.Cms.Common.EkFunctions.GetRatio (this.TimeOnPage, this.PageViews - this.Exits);
            }
        }

        public TimeSpan AverageTimeSpanOnPage
        {
            get
            {
                return TimeSpan.FromSeconds (Math.Round (this.AverageTimeOnPage));
            }
        }

        /// <summary>
        /// Bounces are measured against entrances, while ExitRate below measures exits against page
        /// views; both go through GetPercent.
        /// </summary>
        public float BounceRate
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetPercent (this.Bounces, this.Entrances);
            }
        }

        public float ExitRate
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetPercent (this.Exits, this.PageViews);
            }
        }

        /// <summary>
        /// Summed page views set against summed visits through GetRatio.
        /// </summary>
        public double PagesPerVisit
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetRatio (this.PageViews, this.Visits);
            }
        }

        /// <summary>
        /// New visits set against all visits of the month through GetPercent.
        /// </summary>
        public float PercentNewVisits
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetPercent (this.NewVisits, this.Visits);
            }
        }

        /// <summary>
        /// Goes through GetDayIndex, so it matches on the day number alone.
        /// </summary>
        public bool DoesDayExist (int day)
        {
            return GetDayIndex(day) != -1;
        }

        /// <summary>
        /// Linear scan that returns the first entry whose Day equals the argument, or -1 when none
        /// does. The entries' month and year are not compared, so the match is unambiguous only
        /// while one month's items are fed in.
        /// </summary>
        public int GetDayIndex (int day)
        {
            for (var i = 0; i < this._days.Count; i++)
            {
                if (this._days [i].Day == day)
                {
                    return i;
                }
            }

            return -1;
        }

        /// <summary>
        /// The Day accessors share one pattern. The date's Day picks the entry and its month and
        /// year are ignored here. A missing day yields zero instead of throwing, so a caller can
        /// ask for every date in a range.
        /// </summary>
        public long DayTotalItems (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0;
            return this._days [_index].TotalItems;
        }

        public int DayVisits (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0;
            return this._days [_index].Visits;
        }

        public int DayPageViews (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0;
            return this._days [_index].PageViews;
        }

        public int DayUniqueViews (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0;
            return this._days [_index].UniqueViews;
        }

        public double DayTimeOnSite (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0.0;
            return this._days [_index].TimeOnSite;
        }

        public int DayBounces (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0;
            return this._days [_index].Bounces;
        }

        public int DayExits (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0;
            return this._days [_index].Exits;
        }

        public int DayEntrances (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0;
            return this._days [_index].Entrances;
        }

        public double DayAverageTimeOnSite (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0.0;
            return this._days [_index].AverageTimeOnSite;
        }

        /// <summary>
        /// A missing day gives new TimeSpan(), which equals TimeSpan.Zero.
        /// </summary>
        public TimeSpan DayAverageTimeSpanOnSite (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return new TimeSpan ();
            return this._days [_index].AverageTimeSpanOnSite;
        }

        public double DayAverageTimeOnPage (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0.0;
            return this._days [_index].AverageTimeOnPage;
        }

        public TimeSpan DayAverageTimeSpanOnPage (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return new TimeSpan ();
            return this._days [_index].AverageTimeSpanOnPage;
        }

        public float DayBounceRate (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0.0f;
            return this._days [_index].BounceRate;
        }

        public float DayExitRate (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0.0f;
            return this._days [_index].ExitRate;
        }

        public double DayPagesPerVisit (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0.0;
            return this._days [_index].PagesPerVisit;
        }

        public float DayPercentNewVisits (DateTime dateTime)
        {
            int _index = this.GetDayIndex (dateTime.Day);
            if (_index == -1)
                return 0.0f;
            return this._days [_index].PercentNewVisits;
        }

        /// <summary>
        /// Routes one item into its day bucket, creating the bucket the first time that day number
        /// appears, then updates the running maxima from the raw item. Only the day number chooses
        /// the bucket, so an item dated in another month with the same day goes into this month's
        /// entry for that day.
        /// </summary>
        public void AddValue (AnalyticsReportItem reportItem)
        {
            if (!this.DoesDayExist (reportItem.Date.Day))
            {
                // The new bucket takes the item's own day, month and year.
                this._days.Add (new DayTotalData (reportItem.Date.Day, reportItem.Date.Month, reportItem.Date.Year));
            }
            // The index is looked up again rather than taken from the Add, because the bucket may
            // already have existed. After the step above it is never -1.
            var _newIndex = this.GetDayIndex (reportItem.Date.Day);
            this._days [_newIndex].AddValue (reportItem);

            // Each check compares the single item, not the day's running sum, so the maxima are
            // per-item peaks.
            if (reportItem.Visits > this.MaximumVisits) {
                this.MaximumVisits = reportItem.Visits;
            }

            if (reportItem.PageViews > this.MaximumPageViews) {
                this.MaximumPageViews = reportItem.PageViews;
            }

            if (reportItem.UniqueViews > this.MaximumUniqueViews) {
                this.MaximumUniqueViews = reportItem.UniqueViews;
            }

            if (reportItem.TimeOnSite > this.MaximumTimeOnSite) {
                this.MaximumTimeOnSite = reportItem.TimeOnSite;
            }

            if (reportItem.Bounces > this.MaximumBounces) {
                this.MaximumBounces = reportItem.Bounces;
            }

            if (reportItem.Exits > this.MaximumExits) {
                this.MaximumExits = reportItem.Exits;
            }

            if (reportItem.Entrances > this.MaximumEntrances) {
                this.MaximumEntrances = reportItem.Entrances;
            }
        }
    }

    /// <summary>
    /// Year-level container of MonthTotalData, built and read the same way one level up. AddValue
    /// routes by month number, and the Month accessors read one month's totals. The Day accessors
    /// first pick the month and then hand the day lookup to it.
    /// </summary>
    [Serializable ()]
    public class YearTotalData
    {
        /// <summary>
        /// Current UTC year unless the year constructor is used.
        /// </summary>
        private int _year = DateTime.UtcNow.Year;
        private List<MonthTotalData> _months = new List<MonthTotalData> ();

        public YearTotalData ()
        {

        }

        public YearTotalData (int year)
        {
            this._year = year;
        }

        public List<DateTime> GetDateTimes
        {
            get
            {
                List<DateTime> _toReturn = new List<DateTime> ();
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toReturn.AddRange (this._months [i].GetDateTimes);
                }
                return _toReturn;
            }
        }

        public List<AnalyticsReportItem> GetTrends
        {
            get
            {
                List<AnalyticsReportItem> _toReturn = new List<AnalyticsReportItem> ();
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toReturn.AddRange (this._months [i].GetTrends);
                }
                return _toReturn;
            }
        }

        /// <summary>
        /// Returns the live list, not a copy, and the setter replaces it outright. Anything a
        /// caller adds or removes here changes every total, while the stored maxima are not
        /// recomputed to match.
        /// </summary>
        public List<MonthTotalData> Months
        {
            get
            {
                return this._months;
            }
            set
            {
                this._months = value;
            }
        }

        public int Year
        {
            get
            {
                return this._year;
            }
        }

        /// <summary>
        /// Summed in a long from each month's TotalItems, which are themselves long sums over days.
        /// </summary>
        public long TotalItems
        {
            get
            {
                long _toReturn = 0;
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toReturn += this._months [i].TotalItems;
                }
                return _toReturn;
            }
        }

        public int MaximumVisits { get; set; }

        public int MaximumPageViews { get; set; }

        public int MaximumUniqueViews { get; set; }

        public double MaximumTimeOnSite { get; set; }

        public int MaximumBounces { get; set; }

        public int MaximumExits { get; set; }

        public int MaximumEntrances { get; set; }

        public int Visits
        {
            get
            {
                int _toReturn = 0;
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toReturn += this._months [i].Visits;
                }
                return _toReturn;
            }
        }

        public int PageViews
        {
            get
            {
                int _toREturn = 0;
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toREturn += this._months [i].PageViews;
                }
                return _toREturn;
            }
        }

        public int UniqueViews
        {
            get
            {
                int _toREturn = 0;
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toREturn += this._months [i].UniqueViews;
                }
                return _toREturn;
            }
        }

        public double TimeOnSite
        {
            get
            {
                double _toReturn = 0.0;
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toReturn += this._months [i].TimeOnSite;
                }
                return _toReturn;
            }
        }

        public double TimeOnPage
        {
            get
            {
                double _toReturn = 0.0;
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toReturn += this._months [i].TimeOnPage;
                }
                return _toReturn;
            }
        }

        public int Bounces
        {
            get
            {
                int _toReturn = 0;
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toReturn += this._months [i].Bounces;
                }
                return _toReturn;
            }
        }

        public int Exits
        {
            get
            {
                int _toReturn = 0;
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toReturn += this._months [i].Exits;
                }
                return _toReturn;
            }
        }

        public int Entrances
        {
            get
            {
                int _toReturn = 0;
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toReturn += this._months [i].Entrances;
                }
                return _toReturn;
            }
        }

        public int NewVisits
        {
            get
            {
                int _toReturn = 0;
                for (var i = 0; i < this._months.Count; i++)
                {
                    _toReturn += this._months [i].NewVisits;
                }
                return _toReturn;
            }
        }

        public double AverageTimeOnSite
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetRatio (this.TimeOnSite, this.Visits);
            }
        }

        public TimeSpan AverageTimeSpanOnSite
        {
            get
            {
                return TimeSpan.FromSeconds (Math.Round (this.AverageTimeOnSite));
            }
        }

        public double AverageTimeOnPage
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetRatio (this.TimeOnPage, this.PageViews - this.Exits);
            }
        }

        public TimeSpan AverageTimeSpanOnPage
        {
            get
            {
                return TimeSpan.FromSeconds (Math.Round (this.AverageTimeOnPage));
            }
        }

        public float BounceRate
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetPercent (this.Bounces, this.Entrances);
            }
        }

        public float ExitRate
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetPercent (this.Exits, this.PageViews);
            }
        }

        public double PagesPerVisit
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetRatio (this.PageViews, this.Visits);
            }
        }

        public float PercentNewVisits
        {
            get
            {
                return Jallavik.Cms.Common.EkFunctions.GetPercent (this.NewVisits, this.Visits);
            }
        }

        public bool DoesMonthExist (int month)
        {
            return GetMonthIndex(month) != -1;
        }

        /// <summary>
        /// Matches by month number only; the year held by each MonthTotalData is not compared.
        /// </summary>
        public int GetMonthIndex (int month)
        {
            for (var i = 0; i < this._months.Count; i++)
            {
                if (this._months [i].Month == month)
                    return i;
            }

            return -1;
        }

        /// <summary>
        /// Two-stage lookup: the month is found by dateTime.Month here, then the day by
        /// dateTime.Day inside MonthTotalData. A miss at either stage gives zero.
        /// </summary>
        public long DayTotalItems (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months[_index].DayTotalItems (dateTime);
        }

        /// <summary>
        /// Whole-month item count for the month of the date; the day part is ignored.
        /// </summary>
        public long MonthTotalItems (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].TotalItems;
        }

        public int DayVisits (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].DayVisits (dateTime);
        }

        public int DayPageViews (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].DayPageViews (dateTime);
        }

        public int DayUniqueViews (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].DayUniqueViews (dateTime);
        }

        public double DayTimeOnSite (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0;
            return this._months [_index].DayTimeOnSite (dateTime);
        }

        public int DayBounces (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].DayBounces (dateTime);
        }

        public int DayExits (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].DayExits (dateTime);
        }

        public int DayEntrances (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].DayEntrances (dateTime);
        }

        public double DayAverageTimeOnSite (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0;
            return this._months [_index].DayAverageTimeOnSite (dateTime);
        }

        public TimeSpan DayAverageTimeSpanOnSite (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return new TimeSpan ();
            return this._months [_index].DayAverageTimeSpanOnSite (dateTime);
        }

        public double DayAverageTimeOnPage (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0;
            return this._months [_index].DayAverageTimeOnPage (dateTime);
        }

        public TimeSpan DayAverageTimeSpanOnPage (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return new TimeSpan ();
            return this._months [_index].DayAverageTimeSpanOnPage (dateTime);
        }

        public float DayBounceRate (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0f;
            return this._months [_index].DayBounceRate (dateTime);
        }

        public float DayExitRate (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0f;
            return this._months [_index].DayExitRate (dateTime);
        }

        public double DayPagesPerVisit (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0;
            return this._months [_index].DayPagesPerVisit (dateTime);
        }

        public float DayPercentNewVisits (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0f;
            return this._months [_index].DayPercentNewVisits (dateTime);
        }

        /// <summary>
        /// The Month accessors return the whole month's figures for the date's month. The day and
        /// year parts of dateTime play no part.
        /// </summary>
        public int MonthVisits (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].Visits;
        }

        public int MonthPageViews (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].PageViews;
        }

        public int MonthUniqueViews (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].UniqueViews;
        }

        public double MonthTimeOnSite (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0;
            return this._months [_index].TimeOnSite;
        }

        public int MonthBounces (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].Bounces;
        }

        public int MonthExits (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].Exits;
        }

        public int MonthEntrances (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0;
            return this._months [_index].Entrances;
        }

        public double MonthAverageTimeOnSite (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0;
            return this._months [_index].AverageTimeOnSite;
        }

        public TimeSpan MonthAverageTimeSpanOnSite (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return new TimeSpan ();
            return this._months [_index].AverageTimeSpanOnSite;
        }

        public double MonthAverageTimeOnPage (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0;
            return this._months [_index].AverageTimeOnPage;
        }

        public TimeSpan MonthAverageTimeSpanOnPage (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return new TimeSpan ();
            return this._months [_index].AverageTimeSpanOnPage;
        }

        public float MonthBounceRate (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0f;
            return this._months [_index].BounceRate;
        }

        public float MonthExitRate (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0f;
            return this._months [_index].ExitRate;
        }

        public double MonthPagesPerVisit (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0;
            return this._months [_index].PagesPerVisit;
        }

        public float MonthPercentNewVisits (DateTime dateTime)
        {
            int _index = this.GetMonthIndex (dateTime.Month);
            if (_index == -1)
                return 0.0f;
            return this._months [_index].PercentNewVisits;
        }

        /// <summary>
        /// Same routing as MonthTotalData.AddValue one level up. The month bucket is created from
        /// the item's month and year if no entry has that month number, and the item then passes
        /// down to the day level. When every item enters here, each year maximum ends up equal to
        /// the largest of the matching month maxima.
        /// </summary>
        public void AddValue (AnalyticsReportItem reportItem)
        {
            if (!this.DoesMonthExist (reportItem.Date.Month))
            {
                this._months.Add (new MonthTotalData (reportItem.Date.Month, reportItem.Date.Year));
            }
            var _newIndex = this.GetMonthIndex (reportItem.Date.Month);
            this._months [_newIndex].AddValue (reportItem);

            if (reportItem.Visits > this.MaximumVisits)
            {
                this.MaximumVisits = reportItem.Visits;
            }

            if (reportItem.PageViews > this.MaximumPageViews)
            {
                this.MaximumPageViews = reportItem.PageViews;
            }

            if (reportItem.UniqueViews > this.MaximumUniqueViews)
            {
                this.MaximumUniqueViews = reportItem.UniqueViews;
            }

            if (reportItem.TimeOnSite > this.MaximumTimeOnSite)
            {
                this.MaximumTimeOnSite = reportItem.TimeOnSite;
            }

            if (reportItem.Bounces > this.MaximumBounces)
            {
                this.MaximumBounces = reportItem.Bounces;
            }

            if (reportItem.Exits > this.MaximumExits)
            {
                this.MaximumExits = reportItem.Exits;
            }
            
            if (reportItem.Entrances > this.MaximumEntrances)
            {
                this.MaximumEntrances = reportItem.Entrances;
            }
        }
    }

    /// <summary>
    /// Plain settable holder of site-wide summary figures; nothing here computes or checks them.
    /// AverageTimeOnSite is a TimeSpan here, where the total classes also offer a double in
    /// seconds.
    /// </summary>
    [Serializable ()]
    public class SiteAverageData
    {
        public int Visits { get; set; }

        public double PagesPerVisit { get; set; }

        public TimeSpan AverageTimeOnSite { get; set; }

        public float NewVisitsPercentage { get; set; }

        public float BounceRate { get; set; }

        public SiteAverageData ()
        {
        }
    }

    /// <summary>
    /// One named value with an optional date and an optional list of child items. Date stays at
    /// default(DateTime) unless the three-argument constructor or the setter supplies it.
    /// </summary>
    [Serializable ()]
    public class ReportItem
    {
        public ReportItem ()
        {
        }

        public ReportItem (string name, double value)
        {
            this.Name  = name;
            this.Value = value;
        }

        public ReportItem (string name, double value, DateTime date)
        {
            this.Name  = name;
            this.Value = value;
            this.Date  = date;
        }

        public string Name { get; set; }

        public double Value { get; set; }

        public DateTime Date { get; set; }

        /// <summary>
        /// Null until Add or the Items setter supplies a list, so readers of Items must allow for
        /// null.
        /// </summary>
        private List<ReportItem> reportitems;

        public List<ReportItem> Items
        {
            get
            {
                return this.reportitems;
            }
            set
            {
                this.reportitems = value;
            }
        }

        /// <summary>
        /// Creates the child list the first time it is needed, then appends. Duplicates and null
        /// items are kept as given. The method is virtual, so derived types can replace it.
        /// </summary>
        public virtual void Add (ReportItem reportItem)
        {
            if (this.reportitems == null)
            {
                this.reportitems = new List<ReportItem> ();
            }

            this.reportitems.Add (reportItem);
        }

        /// <summary>
        /// These three are Comparison-shaped methods for List.Sort, each ascending.
        /// String.CompareTo is culture-sensitive, and a null name on c1 throws
        /// NullReferenceException.
        /// </summary>
        public static int CompareName (ReportItem c1, ReportItem c2)
        {
            return c1.Name.CompareTo (c2.Name);
        }

        /// <summary>
        /// Ascending by value; swap the arguments for largest-first ordering.
        /// </summary>
        public static int CompareValue (ReportItem c1, ReportItem c2)
        {
            return c1.Value.CompareTo (c2.Value);
        }

        /// <summary>
        /// DateTime.CompareTo compares ticks only, so a UTC date and a local date with the same
        /// clock reading compare as equal.
        /// </summary>
        public static int CompareDate (ReportItem c1, ReportItem c2)
        {
            return c1.Date.CompareTo (c2.Date);
        }
    }

    /// <summary>
    /// Trend series whose items are grouped into YearValueData buckets by year. It also tracks the
    /// largest single value and hands every item on to the base Add.
    /// </summary>
    [Serializable ()]
    public class TrendReportData : ReportBaseData
    {
        /// <summary>
        /// Largest Value seen by Add. It starts at 0, so a series of only negative values leaves it
        /// at 0.
        /// </summary>
        private double maximumValue;

        public Jallavik.Cms.Analytics.Providers.SegmentData Segment
        {
            get
            {
                return this._segment;
            }
            set
            {
                this._segment = value;
            }
        }

        public double MaximumValue
        {
            get
            {
                return this.maximumValue;
            }
            set
            {
                this.maximumValue = value;
            }
        }

        /// <summary>
        /// Flattened year by year in year-insertion order, into a new list each call.
        /// </summary>
        public List<DateTime> GetDateTimes
        {
            get
            {
                List<DateTime> _toReturn = new List<DateTime> ();
                for (var i = 0; i < this._years.Count; i++)
                {
                    _toReturn.AddRange (this._years [i].GetDateTimes);
                }
                return _toReturn;
            }
        }

        /// <summary>
        /// Concatenates each year's month list into a new list, so the result spans all years and
        /// two entries can share a month number.
        /// </summary>
        public List<MonthValueData> Months
        {
            get
            {
                List<MonthValueData> _toReturn = new List<MonthValueData> ();
                for (var i = 0; i < this._years.Count; i++)
                {
                    _toReturn.AddRange (this._years [i].Months);
                }
                return _toReturn;
            }
        }

        /// <summary>
        /// The live year list, not a copy; there is no setter, so only Add or changes through this
        /// reference alter it.
        /// </summary>
        public List<YearValueData> Years
        {
            get
            {
                return this._years;
            }
        }

        /// <summary>
        /// Scans the whole list without stopping at a match; the result is only whether any entry
        /// has the year.
        /// </summary>
        public bool DoesYearExist (int year)
        {
            bool returnVal = false;
            for (var i = 0; i < this._years.Count; i++)
            {
                if (this._years [i].Year == year)
                {
                    returnVal = true;
                }
            }

            return returnVal;
        }

        /// <summary>
        /// Keeps scanning after a match, so if two entries shared a year the last one's index would
        /// be returned. Add creates a year only when none exists, which keeps years unique.
        /// </summary>
        public int GetYearIndex (int year)
        {
            int returnVal = -1;
            for (var i = 0; i < this._years.Count; i++)
            {
                if (this._years [i].Year == year)
                {
                    returnVal = i;
                }
            }

            return returnVal;
        }

        /// <summary>
        /// A date whose year is absent gives 0; otherwise the year bucket answers. The Count check
        /// skips the scan when the list is empty.
        /// </summary>
        public long DayTotal (DateTime dateTime)
        {
            int _index = (this._years.Count == 0) ? -1 : this.GetYearIndex (dateTime.Year);
            if (_index == -1)
                return 0;

            return this._years [_index].DayTotal (dateTime);
        }

        public long MonthTotal (DateTime dateTime)
        {
            int _index = (this._years.Count == 0) ? -1 : this.GetYearIndex (dateTime.Year);
            if (_index == -1)
                return 0;

            return this._years [_index].MonthTotal (dateTime);
        }

        /// <summary>
        /// The year bucket is created the first time its year appears, then looked up and given the
        /// item. The same item is then compared with MaximumValue and passed to the base Add.
        /// </summary>
        public override void Add (ReportItem reportItem)
        {
            if (!this.DoesYearExist (reportItem.Date.Year))
            {
                this._years.Add (new YearValueData (reportItem.Date.Year));
            }

            // The step above guarantees this year is in the list, so the index here is a valid
            // position.
            var _newIndex = (this._years.Count == 0) ? -1 : this.GetYearIndex (reportItem.Date.Year);
            this._years[_newIndex].AddValue (reportItem);
            if (reportItem.Value > this.MaximumValue)
            {
                this.MaximumValue = reportItem.Value;
            }

            base.Add (reportItem);
        }
        #region PRIVATE_VARIABLES
        /// <summary>
        /// Field initializers run before any constructor body, so Segment and the year list are
        /// non-null from construction even though they are declared last.
        /// </summary>
        private Jallavik.Cms.Analytics.Providers.SegmentData _segment = new Jallavik.Cms.Analytics.Providers.SegmentData();
        private List<YearValueData> _years = new List<YearValueData> ();
        #endregion PRIVATE_VARIABLES
    }

    /// <summary>
    /// Holds one day's raw items: Total counts them and Value sums them.
    /// </summary>
    [Serializable ()]
    public class DayValueData
    {
        /// <summary>
        /// Without arguments, day, month and year are taken from the current UTC date, each read
        /// separately.
        /// </summary>
        private int _day = DateTime.UtcNow.Day;
        private int _month = DateTime.UtcNow.Month;
        private int _year = DateTime.UtcNow.Year;
        private List<ReportItem> _trenditems = new List<ReportItem>();

        public DayValueData()
        {
        }

        public DayValueData(int day, int month, int year)
        {
            _day = day;
            _month = month;
            _year = year;
        }

        public List<DateTime> GetDateTimes
        {
            get
            {
                return this.GetDates();
            }
        }

        /// <summary>
        /// Returns the live list, and the setter replaces it. Setting null makes Total, Value,
        /// AddValue and GetDateTimes throw.
        /// </summary>
        public List<ReportItem> GetTrends
        {
            get
            {
                return this._trenditems;
            }
            set
            {
                this._trenditems = value;
            }
        }

        public int Day
        {
            get { return _day; }
        }
        public int Month
        {
            get { return _month; }
        }
        public int Year
        {
            get { return _year; }
        }

        /// <summary>
        /// Number of items, not their sum. Items with values 2.5 and 4 give Total 2, while Value()
        /// gives 6.5.
        /// </summary>
        public long Total
        {
            get
            {
                return this._trenditems.Count;
            }
        }

        /// <summary>
        /// Plain sum of the items' values, recomputed on each call; 0.0 for an empty day.
        /// </summary>
        public double Value ()
        {
            double _toReturn = 0.0;
            for (var i = 0; i < this._trenditems.Count; i++)
            {
                _toReturn += this._trenditems[i].Value;
            }

            return _toReturn;
        }

        /// <summary>
        /// The item is appended as is. Its date is not checked against this day, and duplicates are
        /// kept.
        /// </summary>
        public void AddValue (ReportItem reportItem)
        {
            this._trenditems.Add (reportItem);
        }

        /// <summary>
        /// One date per item in insertion order, duplicates included, so the count always equals
        /// Total.
        /// </summary>
        private List<DateTime> GetDates ()
        {
            List<DateTime> _toReturn = new List<DateTime> ();
            for (var i = 0; i < this._trenditems.Count; i++)
            {
                _toReturn.Add (this._trenditems[i].Date);
            }
            return _toReturn;
        }
    }
}
