/*
 * Holds the month entries of one year in the reporting tree, sitting between DateRangeData and
 * MonthReportData. AddOrder finds or creates the MonthReportData for the order's month number and
 * passes the order on; the totals, values and flattened date and order lists are recomputed from
 * the months on every call. Months are stored in first-seen order, not calendar order.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce.Reporting
{
    /* ========================================================== 
    Year Data Elements
    ========================================================== */
    [Serializable()]
    public class YearReportData
    {
        /// <summary>
        /// The UtcNow default is always overwritten, since the only constructor sets the year.
        /// </summary>
        private int _year = DateTime.UtcNow.Year;
        private List<MonthReportData> _months = new List<MonthReportData>();
		
        
        #region Ctor
        public YearReportData(int year)
        {
            _year = year;
        }
        #endregion

        public List<DateTime> GetDateTimes
        {
            get
            {
                List<DateTime> returnValues = new List<DateTime>();
                for (int i = 0; i < _months.Count; i++)
                {
                    returnValues.AddRange(_months[i].GetDateTimes);
                }

                return returnValues;
            }
        }

        public List<OrderReportItemData> GetOrders
        {
            get
            {
                List<OrderReportItemData> returnValues = new List<OrderReportItemData>();
                for (int i = 0; i < _months.Count; i++)
                {
                    returnValues.AddRange(_months[i].GetOrders);
                }

                return returnValues;
            }
        }

        /// <summary>
        /// The setter takes a caller's list as it is, so duplicate month numbers or months of
        /// another year can enter; lookups then use the last match.
        /// </summary>
        public List<MonthReportData> Months
        {
            get
            {
                return _months;
            }
            set
            {
                _months = value;
            }
        }

        public int Year
        {
            get
            {
                return _year;
            }
        }

        /// <summary>
        /// Sum of every month's order count; 0 when no months exist.
        /// </summary>
        public Int64 Total
        {
            get
            {
                Int64 totalOrders = 0;
                for (int i = 0; i < _months.Count; i++)
                {
                    totalOrders += _months[i].Total;
                }
                return totalOrders;
            }
        }

        public decimal OrderValue(Int64 currencyId)							
        {
            decimal orders = 0.00M;
            for (int i = 0; i < _months.Count; i++)
            {
                orders += _months[i].OrderValue(currencyId);
            }
            
            return orders;
        }

        public bool DoesMonthExist(int month)
        {
            bool exists = false;
            for (int i = 0; i < _months.Count; i++)
            {
                if (_months[i].Month == month)
                {
                    exists = true;
                }
            }
            
            return exists;
        }


        /// <summary>
        /// Returns the last index whose Month equals the argument, or -1; the whole list is always
        /// scanned.
        /// </summary>
        public int GetMonthIndex(int month)
        {
            int returnVal = -1;
            for (int i = 0; i < _months.Count; i++)
            {
                if (_months[i].Month == month)
                {
                    returnVal = i;
                }
            }

            return returnVal;
        }

        /// <summary>
        /// Looks up the month and defers to it, which in turn matches only the day of month; gives
        /// 0 if the month is absent.
        /// </summary>
        public Int64 DayTotal(DateTime dateTime)
        {
            int monthIndex = (_months.Count == 0) ? -1 : GetMonthIndex(dateTime.Month);
            if (monthIndex == -1)
            {
                return 0;
            }

            return _months[monthIndex].DayTotal(dateTime);
        }

        /// <summary>
        /// Returns the whole month's count rather than a single day's, or 0 when the month has no
        /// entry.
        /// </summary>
        public Int64 MonthTotal(DateTime dateTime)
        {
            int monthIndex = (_months.Count == 0) ? -1 : GetMonthIndex(dateTime.Month);
            if (monthIndex == -1)
            {
                return 0;
            }

            return _months[monthIndex].Total;
        }

        /// <summary>
        /// For example, two orders in one month and one in a later month leave two entries: the
        /// first order creates index 0, the second finds it, and the third appends index 1. The new
        /// MonthReportData takes its year from dateTime, not from this object's Year.
        /// </summary>
        public void AddOrder(DateTime dateTime, decimal orderValue, Int64 currencyId)				
        {
            int monthIndex = (_months.Count == 0) ? -1 : GetMonthIndex(dateTime.Month);
            if (monthIndex == -1)
            {
                _months.Add(new MonthReportData(dateTime.Month, dateTime.Year));
                monthIndex = (_months.Count - 1);
            }

            _months[monthIndex].AddOrder(dateTime, orderValue, currencyId);							
        }
    }
}
