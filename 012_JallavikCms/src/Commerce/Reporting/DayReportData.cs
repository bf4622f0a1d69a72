/*
 * Collects the orders of one calendar day for reporting. AddOrder wraps each date, value and
 * currency in an OrderReportItemData, and the read members count the orders, list their timestamps
 * or total their values for one currency. The day, month and year are fixed at construction and
 * are not checked against the orders' own dates.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce.Reporting
{
    [Serializable()]
    public class DayReportData
    {
        /// <summary>
        /// The only constructor overwrites all three UtcNow defaults, so they never survive into an
        /// instance.
        /// </summary>
        private int _day = DateTime.UtcNow.Day;
        private int _month = DateTime.UtcNow.Month;
        private int _year = DateTime.UtcNow.Year;
        private List<OrderReportItemData> _orders = new List<OrderReportItemData>();

        public DayReportData(int day, int month, int year)
        {
            _day = day;
            _month = month;
            _year = year;
        }

        public List<DateTime> GetDateTimes { get { return this.GetDatesFromOrders(); } }

        public List<OrderReportItemData> GetOrders { get { return this._orders; } set { this._orders = value; } }

        public int Day { get { return this._day; } }

        public int Month { get { return this._month; } }

        public int Year { get { return this._year; } }

        public long Total { get { return _orders.Count; } }

        /// <summary>
        /// Adds only orders whose CurrencyId matches: orders of 10.00 and 5.50 in currency 1 and
        /// 3.00 in currency 2 give 15.50 for currency 1, and no match gives 0.00.
        /// </summary>
        public decimal OrderValue(long currencyId)
        {
            decimal total = 0.00M;

            for (int i = 0; i < _orders.Count; i++)
            {
                if (currencyId == _orders[i].CurrencyId)
                {
                    total = total + _orders[i].Value;
                }
            }

            return total;
        }

        public void AddOrder(DateTime dateTime, decimal orderValue, long currencyId)
        {
            this._orders.Add(new OrderReportItemData(dateTime, orderValue, currencyId));
        }

        /// <summary>
        /// Builds a new list, in the order the orders were added, on each GetDateTimes call, so
        /// editing it leaves the stored orders untouched.
        /// </summary>
        private List<DateTime> GetDatesFromOrders()
        {
            List<DateTime> dt = new List<DateTime>();

            for (int i = 0; i < _orders.Count; i++)
            {
                dt.Add(_orders[i].Date);
            }
            return dt;
        }
    }
}
