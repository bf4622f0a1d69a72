/*
 * Holds the day entries of one month inside the reporting tree and answers count, value and lookup
 * queries over them. AddOrder finds or creates the DayReportData for the order's day of month and
 * hands the order to it; the totals and flattened lists are rebuilt by summing or concatenating
 * the days on each call. Days are kept in first-seen order.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce.Reporting
{
    /* ========================================================== 
    Month Data Elements
    ========================================================== */
    [Serializable()]
    public class MonthReportData
    {
        /// <summary>
        /// These UtcNow defaults are always replaced, since the only constructor sets both fields.
        /// </summary>
        private int _month = DateTime.UtcNow.Month;
        private int _year = DateTime.UtcNow.Year;
        /// <summary>
        /// One entry per distinct day of month when filled only through AddOrder.
        /// </summary>
        private List<DayReportData> _days = new List<DayReportData>();

        #region Ctor
        public MonthReportData(int month, int year)
        {
            _month = month;
            _year  = year;
        }
        #endregion

        public List<DateTime> GetDateTimes
        {
            get
            {
                List<DateTime> returnValues = new List<DateTime>();
                for (int i = 0; i < _days.Count; i++)
                {
                    returnValues.AddRange(_days[i].GetDateTimes);
                }

                return returnValues;
            }
        }

        public List<OrderReportItemData> GetOrders
        {
            get
            {
                List<OrderReportItemData> returnValues = new List<OrderReportItemData>();
                for (int i = 0; i < _days.Count; i++)
                {
                    returnValues.AddRange(_days[i].GetOrders);
                }

                return returnValues;
            }
        }

        public int Month
        {
            get
            {
                return _month;
            }
        }

        public int Year
        {
            get
            {
                return _year;
            }
        }

        public Int64 Total
        {
            get
            {
                Int64 totalOrders = 0;
                for (int i = 0; i < _days.Count; i++)
                {
                    totalOrders += _days[i].Total;
                }

                return totalOrders;
            }
        }

        public decimal OrderValue(Int64 currencyId)						
        {
            decimal orders = 0.00M;
            for (int i = 0; i < _days.Count; i++)
            {
                orders += _days[i].OrderValue(currencyId);
            }

            return orders;
        }

        public bool DoesDayExist(int day)
        {
            bool exists = false;
            for (int i = 0; i < _days.Count; i++)
            {
                if (_days[i].Day == day)
                {
                    exists = true;
                }
            }
            
            return exists;
        }

        /// <summary>
        /// Returns the last index whose Day matches, or -1 if none does; the whole list is always
        /// scanned.
        /// </summary>
        public int GetDayIndex(int day)
        {
            int returnVal = -1;
            for (int i = 0; i < _days.Count; i++)
            {
                if (_days[i].Day == day)
                {
                    returnVal = i;
                }
            }

            return returnVal;
        }

        /// <summary>
        /// Returns the count of the matching day, or 0 if that day has no entry; only the day of
        /// month is compared, so the caller must already have picked the right month.
        /// </summary>
        public Int64 DayTotal(DateTime dateTime)
        {
            int dayIndex = (_days.Count == 0) ? -1 : GetDayIndex(dateTime.Day);
            if (dayIndex == -1)
            {
                return 0;
            }

            return _days[dayIndex].Total;
        }

        /// <summary>
        /// Matching is by day number alone, and a new day entry takes its day, month and year from
        /// dateTime, so an order is filed here by its day even if its month differs from this
        /// object's Month.
        /// </summary>
        public void AddOrder(DateTime dateTime, decimal orderValue, Int64 currencyId)				
        {
            int dayIndex = (_days.Count == 0) ? -1 : GetDayIndex(dateTime.Day);
            if (dayIndex == -1)
            {
                _days.Add(new DayReportData(dateTime.Day, dateTime.Month, dateTime.Year));
                dayIndex = (_days.Count - 1);
            }

            _days[dayIndex].AddOrder(dateTime, orderValue, currencyId);				
            
        }


    } // End Class: MonthReportData
}
