/*
 * Holds one payment recorded against an order, together with the criteria type that orders payment
 * lookups. OrderPaymentData stores the amount, currency, gateway and transaction identifiers, the
 * last four card digits and a set of lifecycle dates, all as plain values with no checks. Each
 * date starts at DateTime.MinValue, so a date that was never assigned reads as that value rather
 * than as null.
 */
using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Class to represet search criteria for the Order Comments and Payments plugins.
    /// </summary>
    [Serializable]
    [DataContract]
    public class OrderPaymentCriteria : Jallavik.Cms.Common.Criteria<OrderPaymentProperty>
    {
        /// <summary>
        /// Defaults the ordering to Id ascending.
        /// </summary>
        public OrderPaymentCriteria() : this(OrderPaymentProperty.Id, EkEnumeration.OrderByDirection.Ascending) { }

        public OrderPaymentCriteria(OrderPaymentProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }

    [Serializable]
    public class OrderPaymentData
    {
        public OrderPaymentData() { }

        private long _id;
        private long _orderId;
        private DateTime _paymentDate = DateTime.MinValue;
        private System.DateTime _authorizedOn = DateTime.MinValue;
        private System.DateTime _capturedOn = DateTime.MinValue;
        private decimal _paymentTotal = 0.00m;
        /// <summary>
        /// Starts as a new CurrencyData whose culture code is empty, so reading its CurrencySymbol
        /// falls back to the en-US culture inside CurrencyData.
        /// </summary>
        private CurrencyData _currency = new CurrencyData();
        private string _transactionId = "";
        private string _recurringTransactionId = "";
        private string _last4Digits = "";

        private System.DateTime _authorizedDate = DateTime.MinValue;
        private System.DateTime _capturedDate = DateTime.MinValue;


        private string _paymentType = "";
        private string _gateway = "";
        private DateTime _settledDate = DateTime.MinValue;
        private DateTime _voidedDate = DateTime.MinValue;

        public long Id
        {
            get { return (this._id); }
            set { this._id = value; }
        }

        public long OrderId
        {
            get { return (this._orderId); }
            set { this._orderId = value; }
        }

        public DateTime PaymentDate
        {
            get { return (this._paymentDate); }
            set { this._paymentDate = value; }
        }
        
        /// <summary>
        /// Held as a decimal starting at 0.00m; no sign or range check is made.
        /// </summary>
        public decimal PaymentTotal
        {
            get { return (this._paymentTotal); }
            set { this._paymentTotal = value; }
        }
        
        public CurrencyData Currency
        {
            get { return (this._currency); }
            set { this._currency = value; }
        }

        /// <summary>
        /// TransactionId and RecurringTransactionId start as empty strings, so they read as ""
        /// rather than null unless null is assigned.
        /// </summary>
        public string TransactionId
        {
            get { return (this._transactionId); }
            set { this._transactionId = value; }
        }

        public string RecurringTransactionId
        {
            get { return (this._recurringTransactionId); }
            set { this._recurringTransactionId = value; }
        }

        public string Last4Digits
        {
            get { return (this._last4Digits); }
            set { this._last4Digits = value; }
        }

        /// <summary>
        /// Backed by _authorizedDate; CapturedOn is likewise backed by _capturedDate.
        /// </summary>
        public System.DateTime AuthorizedOn
        {
            get { return (this._authorizedDate); }
            set { this._authorizedDate = value; }
        }
        public System.DateTime CapturedOn
        {
            get { return (this._capturedDate); }
            set { this._capturedDate = value; }
        }

        public string PaymentType
        {
            get { return (this._paymentType); }
            set { this._paymentType = value; }
        }
        
        public string Gateway
        {
            get { return (this._gateway); }
            set { this._gateway = value; }
        }

        public DateTime SettledDate
        {
            get { return (this._settledDate); }
            set { this._settledDate = value; }
        }

        /// <summary>
        /// SettledDate and VoidedDate follow the same DateTime.MinValue default as the other dates.
        /// </summary>
        public DateTime VoidedDate
        {
            get { return (this._voidedDate); }
            set { this._voidedDate = value; }
        }
    }
}
