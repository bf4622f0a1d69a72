/*
 * Holds one order's date, value and currency for the daily report; the parameterless constructor
 * leaves the current UTC time, a value of 0.00 and currency id 840 until they are set.
 */
using System;

namespace Jallavik.Cms.Commerce.Reporting
{
    [Serializable()]
    public class OrderReportItemData
    {
        #region members

        private DateTime orderDate = DateTime.UtcNow;
        private decimal orderValue = 0.00M;
        private long currencyId = 840; 

        #endregion

        #region Constructors

        public OrderReportItemData()
        {

        }

        /// <summary>
        /// Stores the arguments as given, with no check on the date's kind or the value's sign.
        /// </summary>
        public OrderReportItemData(DateTime orderdate, decimal ordervalue, long currencyid)
        {
            orderDate = orderdate;
            orderValue = ordervalue;
            currencyId = currencyid;
        }

        #endregion

        #region Properties

        public DateTime Date
        {
            get { return orderDate; }
            set { orderDate = value; }
        }

        public decimal Value
        {
            get { return orderValue; }
            set { orderValue = value; }
        }

        public long CurrencyId
        {
            get { return currencyId; }
            set { currencyId = value; }
        }

        #endregion
    }
}
