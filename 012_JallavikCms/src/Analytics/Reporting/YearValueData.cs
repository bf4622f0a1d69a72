/*
 * Holds report values for a year as a list of MonthValueData and passes work on to them. AddValue
 * picks the month by the item's date, creates it from the item's month and year when missing, and
 * lets that month file the item by day. DayTotal and MonthTotal look up by month, then by day;
 * Total and Value sum over all months. The Months setter can replace the whole list and so bypass
 * the one-entry-per-month rule that AddValue keeps.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Analytics.Reporting
{
    [Serializable()]
    public class YearValueData
    {
        /// <summary>
        /// Defaults to the current UTC year; the year constructor overwrites it.
        /// </summary>
        private int _year = DateTime.UtcNow.Year;
        private List<MonthValueData> _months = new List<MonthValueData>();

        public YearValueData()
        {
        }
        public YearValueData(int year)
        {
            this._year = year;
        }

        public List<DateTime> GetDateTimes
        {
            get
            {
                var returnData = new List<DateTime>();
                for (int i = 0; i < this._months.Count; i++)
                {
                    returnData.AddRange(this._months[i].GetDateTimes);
                }
                return returnData;
            }
        }

        public List<ReportItem> GetTrends
        {
            get
            {
                var returnData = new List<ReportItem>();
                for (int i = 0; i < this._months.Count; i++)
                {
                    returnData.AddRange(this._months[i].GetTrends);
                }
                return returnData;
            }
        }

        /// <summary>
        /// Hands out the live list, so changes a caller makes to it change this object.
        /// </summary>
        public List<MonthValueData> Months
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
        /// Sums each month's Total, which is itself the sum of that month's days, so with no months
        /// it returns 0.
        /// </summary>
        public long Total
        {
            get
            {
                long total = 0;
                for (int i = 0; i < this._months.Count; i++)
                {
                    total += this._months[i].Total;
                }
                return total;
            }
        }

        public double Value()
        {
            double total = 0;
            for (int i = 0; i < this._months.Count; i++)
            {
                total += this._months[i].Value();
            }
            return total;
        }

        public bool DoesMonthExist(int month)
        {
            bool found = false;
            for (int i = 0; i < this._months.Count; i++)
            {
                if (this._months[i].Month == month)
                {
                    found = true;
                }
            }
            return found;
        }

        /// <summary>
        /// Returns -1 when absent. Scanning runs to the end, so if the Months setter brought in two
        /// entries for one month, the last one wins.
        /// </summary>
        public int GetMonthIndex(int month)
        {
            int returnIndex = -1;
            for (int i = 0; i < this._months.Count; i++)
            {
                if (this._months[i].Month == month)
                {
                    returnIndex = i;
                }
            }
            return returnIndex;
        }

        /// <summary>
        /// A date in month 3 on day 5 finds the month-3 entry, then its day-5 bucket. The result is
        /// 0 if either is missing. The date's year is not compared.
        /// </summary>
        public long DayTotal(DateTime dateTime)
        {
            int index = this._months.Count == 0 ? -1 : GetMonthIndex(dateTime.Month);
            if (index == -1) return 0;

            return this._months[index].DayTotal(dateTime);
        }

        /// <summary>
        /// Returns the whole month's Total, or 0 when no entry has the date's month number.
        /// </summary>
        public long MonthTotal(DateTime dateTime)
        {
            int index = this._months.Count == 0 ? -1 : GetMonthIndex(dateTime.Month);
            if (index == -1) return 0;

            return this._months[index].Total;
        }

        /// <summary>
        /// The item's year is not checked against this object's year; a new month takes the item's
        /// own year.
        /// </summary>
        public void AddValue(ReportItem reportItem)
        {
            int index = this._months.Count == 0 ? -1 : GetMonthIndex(reportItem.Date.Month);
            if (index == -1)
            {
                this._months.Add(new MonthValueData(reportItem.Date.Month, reportItem.Date.Year));
                index = this._months.Count - 1;
            }
            this._months[index].AddValue(reportItem);
        }
    }
}
