/*
 * Holds the top level of a year, month and day tree used to tally orders over a date range.
 * AddOrder routes an order down by its date, creating the year, month and day entries the first
 * time each is met, while the read members walk the same tree to flatten its dates and orders or
 * to sum counts and values. Years are kept in the order they were first added, not sorted.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce.Reporting
{
    /* ========================================================== 
    Date Range Data Elements
    ========================================================== */
    [Serializable()]
    public class DateRangeData
    {
        /// <summary>
        /// Holds one YearReportData per distinct year, as long as entries are only added through
        /// AddOrder.
        /// </summary>
        private List<YearReportData> _years = new List<YearReportData>();


        #region Ctor
        public DateRangeData()
        {
        }
        #endregion

        /// <summary>
        /// Builds a new list on each read, concatenating every year's dates in the order the years
        /// were first added.
        /// </summary>
        public List<DateTime> GetDateTimes
        {
            get
            {
                List<DateTime> returnValues = new List<DateTime>();
                for (int i = 0; i < _years.Count; i++)
                {
                    returnValues.AddRange(_years[i].GetDateTimes);
                }

                return returnValues;
            }
        }

        public List<OrderReportItemData> GetOrders
        {
            get
            {
                List<OrderReportItemData> returnValues = new List<OrderReportItemData>();
                for (int i = 0; i < _years.Count; i++)
                {
                    returnValues.AddRange(_years[i].GetOrders);
                }

                return returnValues;
            }
        }

        /// <summary>
        /// The returned list is new, but its elements are the same MonthReportData objects held by
        /// the years, so changes to them show in this tree.
        /// </summary>
        public List<MonthReportData> Months
        {
            get
            {
                List<MonthReportData> returnValues = new List<MonthReportData>();
                for (int i = 0; i < _years.Count; i++)
                {
                    returnValues.AddRange(_years[i].Months);
                }

                return returnValues;
            }
        }

        /// <summary>
        /// Returns the live list, so callers that add or remove years change this object's totals
        /// and lookups.
        /// </summary>
        public List<YearReportData> Years
        {
            get
            {
                return _years;
            }
        }

        public Int64 Total
        {
            get
            {
                Int64 totalOrders = 0;
                for (int i = 0; i < _years.Count; i++)
                {
                    totalOrders += _years[i].Total;
                }

                return totalOrders;
            }
        }

        public decimal OrderValue(Int64 currencyId)						
        {
            decimal orders = 0.00M;
            for (int i = 0; i < _years.Count; i++)
            {
                orders += _years[i].OrderValue(currencyId);
            }

            return orders;
        }

        public bool DoesYearExist(int year)
        {
            bool exists = false;
            for (int i = 0; i < _years.Count; i++)
            {
                if (_years[i].Year == year)
                {
                    exists = true;
                }
            }
            
            return exists;
        }


        /// <summary>
        /// Scans the whole list and returns the last matching index, or -1 when no year matches,
        /// including on an empty list.
        /// </summary>
        public int GetYearIndex(int year)
        {
            int returnVal = -1;
            for (int i = 0; i < _years.Count; i++)
            {
                if (_years[i].Year == year)
                {
                    returnVal = i;
                }
            }

            return returnVal;
        }

        /// <summary>
        /// Gives 0 for a year that has no entry; otherwise the year's entry narrows the lookup to
        /// its month and then its day.
        /// </summary>
        public Int64 DayTotal(DateTime dateTime)
        {
            int yearIndex = (_years.Count == 0) ? -1 : GetYearIndex(dateTime.Year);
            if (yearIndex == -1)
            {
                return 0;
            }

            return _years[yearIndex].DayTotal(dateTime);
        }

        public Int64 MonthTotal(DateTime dateTime)
        {
            int yearIndex = (_years.Count == 0) ? -1 : GetYearIndex(dateTime.Year);
            if (yearIndex == -1)
            {
                return 0;
            }

            return _years[yearIndex].MonthTotal(dateTime);
        }

        /// <summary>
        /// For example, on an empty list GetYearIndex is skipped, a YearReportData for the order's
        /// year is appended at index 0 and receives the order; a second order in the same year
        /// finds index 0 and creates no new year.
        /// </summary>
        public void AddOrder(DateTime dateTime, decimal orderValue, Int64 currencyId)				
        {
            int yearIndex = (_years.Count == 0) ? -1 : GetYearIndex(dateTime.Year);
            if (yearIndex == -1)
            {
                _years.Add(new YearReportData(dateTime.Year));
                yearIndex = (_years.Count - 1);
            }

            _years[yearIndex].AddOrder(dateTime, orderValue, currencyId);							
        }

      
    }
}
