/*
 * Holds report values for one month as a list of per-day DayValueData buckets. AddValue sends each
 * ReportItem to the bucket for the day of its date and creates that bucket on first use. The
 * totals, Value and list properties then add up or join across the buckets in the order the
 * buckets were created. YearValueData keeps one of these per month and calls the same AddValue and
 * DayTotal.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Analytics.Reporting
{
    [Serializable()]
    public class MonthValueData
    {
        /// <summary>
        /// Field initializers run before the constructor body, so the month and year constructor
        /// overwrites these current-UTC defaults.
        /// </summary>
        private int _month = DateTime.UtcNow.Month;
        private int _year = DateTime.UtcNow.Year;
        private List<DayValueData> _days = new List<DayValueData>();

        public MonthValueData()
        {
        }

        public MonthValueData(int month, int year)
        {
            this._month = month;
            this._year = year;
        }

        /// <summary>
        /// Joins each day's list in bucket creation order, not in date order, so items for day 9
        /// added before day 2 come first.
        /// </summary>
        public List<DateTime> GetDateTimes
        {
            get
            {
                var returnData = new List<DateTime>();
                for (int i = 0; i < this._days.Count; i++)
                {
                    returnData.AddRange(this._days[i].GetDateTimes);
                }
                return returnData;
            }
        }

        public List<ReportItem> GetTrends
        {
            get
            {
                var returnData = new List<ReportItem>();
                for (int i = 0; i < this._days.Count; i++)
                {
                    returnData.AddRange(this._days[i].GetTrends);
                }
                return returnData;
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
        /// Sums each day's Total into a long; with no days the result is 0.
        /// </summary>
        public long Total
        {
            get
            {
                long total = 0;
                for (int i = 0; i < this._days.Count; i++)
                {
                    total += this._days[i].Total;
                }
                return total;
            }
        }
        public double Value()
        {
            double total = 0;
            for (int i = 0; i < this._days.Count; i++)
            {
                total += this._days[i].Value();
            }
            return total;
        }
        /// <summary>
        /// Scans the whole list and does not stop at the first match.
        /// </summary>
        public bool DoesDayExist(int day)
        {
            bool found = false;
            for (int i = 0; i < this._days.Count; i++)
            {
                if (this._days[i].Day == day)
                {
                    found = true;
                }
            }
            return found;
        }

        /// <summary>
        /// Returns -1 when no bucket has that day number. AddValue never makes two buckets for one
        /// day, so at most one bucket matches.
        /// </summary>
        public int GetDayIndex(int day)
        {
            int returnIndex = -1;
            for (int i = 0; i < this._days.Count; i++)
            {
                if (this._days[i].Day == day)
                {
                    returnIndex = i;
                }
            }
            return returnIndex;
        }

        public long DayTotal(DateTime dateTime)
        {
            // GetDayIndex already returns -1 on an empty list, so the count check only skips the
            // scan. Only the day number is compared, so a date in another month with the same day
            // still matches.
            int index = this._days.Count == 0 ? -1 : GetDayIndex(dateTime.Day);
            if (index == -1) return 0;
            return this._days[index].Total;
        }

        public void AddValue(ReportItem reportItem)
        {
            // The item's month and year are not compared with this object's. The first item for
            // day 5 dated in March creates a bucket with March's month and year, even in an object
            // built for February.
            int index = this._days.Count == 0 ? -1 : GetDayIndex(reportItem.Date.Day);
            if (index == -1)
            {
                this._days.Add(new DayValueData(reportItem.Date.Day, reportItem.Date.Month, reportItem.Date.Year));
                index = this._days.Count - 1;
            }
            this._days[index].AddValue(reportItem);
        }
    }
}
