/*
 * Groups the results of an order report: the raw order list, a date tree of counts and values, top
 * products, and separate counters for coupon use and new versus returning customers. Every member
 * is a plain get/set with no logic, so nothing here keeps the counters in step with Orders or
 * Dates; the code that fills this object sets each one.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce.Reporting
{

    [Serializable()]
    public class OrderReportData
    {
        private List<OrderData> _orders = new List<OrderData>();
        /// <summary>
        /// Starts as an empty tree, so Dates is non-null unless a caller assigns null.
        /// </summary>
        private DateRangeData _dateRanges = new DateRangeData();

        private long _withCoupons = 0;
        private long _withoutCoupons = 0;
        private long _byNewCustomers = 0;
        private long _byReturningCustomers = 0;
        /// <summary>
        /// Set independently of Dates.Total and Orders.Count; the three are not reconciled here.
        /// </summary>
        private long _totalOrders = 0;

        private List<OrderTopProductData> topproducts = new List<OrderTopProductData>();

        #region Properties
        public List<OrderTopProductData> TopProducts
        {
            get
            {
                return topproducts;
            }
            set
            {
                topproducts = value;
            }
        }

        /// <summary>
        /// The setter replaces the whole tree, so orders added to the previous DateRangeData are no
        /// longer reachable through this object.
        /// </summary>
        public DateRangeData Dates
        {
            get
            {
                return _dateRanges;
            }
            set
            {
                _dateRanges = value;
            }
        }

        public Int64 WithCoupons
        {
            get
            {
                return _withCoupons;
            }
            set
            {
                _withCoupons = value;
            }
        }

        public Int64 WithoutCoupons
        {
            get
            {
                return _withoutCoupons;
            }
            set
            {
                _withoutCoupons = value;
            }
        }

        public Int64 ByNewCustomers
        {
            get
            {
                return _byNewCustomers;
            }
            set
            {
                _byNewCustomers = value;
            }
        }

        public Int64 ByReturningCustomers
        {
            get
            {
                return _byReturningCustomers;
            }
            set
            {
                _byReturningCustomers = value;
            }
        }

        public Int64 TotalOrders
        {
            get
            {
                return _totalOrders;
            }
            set
            {
                _totalOrders = value;
            }
        }

        public List<OrderData> Orders
        {
            get
            {
                return _orders;
            }
            set
            {
                _orders = value;
            }
        }
        #endregion
    }
}
