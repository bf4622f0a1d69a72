namespace Jallavik.Cms.Commerce
{
    using System;

    [Serializable]
    public class CustomerData
    {        
        #region Properties

        /// <summary>
        /// Unique ID.
        /// </summary>
        public long Id
        {
            get { return this._id; }
            set { this._id = value; }
        }

        /// <summary>
        /// Unique ID of the associated user.
        /// </summary>
        public long UserId
        {
            get { return this._userId; }
            set { this._userId = value; }
        }

        /// <summary>
        /// Username.
        /// </summary>
        public string UserName 
        { get { return _userName; } set { _userName = value; } }

        /// <summary>
        /// First name.
        /// </summary>
        public string FirstName 
        { get { return _firstName; } set { _firstName = value; } }

        /// <summary>
        /// Last name.
        /// </summary>
        public string LastName 
        { get { return _lastName; } set { _lastName = value; } }

        /// <summary>
        /// Display name. 
        /// </summary>
        public string DisplayName 
        { get { return _displayName; } set { _displayName = value; } }

        /// <summary>
        /// Boolean value indicating whether the customer is a member of the membership system.
        /// </summary>
        public bool IsMembershipUser 
        { 
            get { return this._isMembershipUser; } 
            set { this._isMembershipUser = value; } 
        }

        public int LanguageId
        {
            get { return this._languageId; }
            set { this._languageId = value; }
        }

        /// <summary>
        /// Boolean value indicating whether the customer has been deactivated.
        /// </summary>
        public bool IsDeleted
        {
            get { return this._isDeleted; }
            set { this._isDeleted = value; }
        }

        /// <summary>
        /// Total orders placed by customer.
        /// </summary>
        public int TotalOrders
        {
            // This count and TotalOrderValue are set independently; AverageOrderValue is only
            // meaningful when both come from the same orders.
            get { return this._orders; }
            set { this._orders = value; }
        }

        /// <summary>
        /// Total dollar value of orders.
        /// </summary>
        public decimal TotalOrderValue
        {
            get { return this._orderTotal; }
            set { this._orderTotal = value; }
        }

        /// <summary>
        /// Average value per order.
        /// </summary>
        public decimal AverageOrderValue
        {
            // Zero orders gives 0 instead of a divide-by-zero; for example 250.00 over 4 orders
            // gives 62.50, with decimal keeping the fractional cents.
            get { return (this._orders == 0) ? decimal.Zero : this._orderTotal / this._orders; }
        }

        /// <summary>
        /// Unique ID of the billing address for the customer.
        /// </summary>
        public long BillingAddressId
        {
            get { return this._billingAddressId; }
            set { this._billingAddressId = value; }
        }

        /// <summary>
        /// Unique ID of the shipping address for the customer.
        /// </summary>
        public long ShippingAddressId
        {
            get { return this._shippingAddressId; }
            set { this._shippingAddressId = value; }
        }

        /// <summary>
        /// Password.
        /// </summary>
        public string Password
        {
            get { return this._password; }
            set { this._password = value; }
        }

        /// <summary>
        /// E-mail address of customer.
        /// </summary>
        public string EmailAddress
        {
            get { return this._emailAddress; }
            set { this._emailAddress = value; }
        }

        public DateTime DateCreated
        {
            get { return dateCreated; }
            set { dateCreated = value; }
        }
        #endregion

        #region Private


        private long _id;
        private long _userId;
        private string _userName = "";
        private string _firstName = "";
        private string _lastName = "";
        private string _displayName = "";
        private bool _isMembershipUser;
        /// <summary>
        /// Language 1033 is the default when none is given, matching ProductData.
        /// </summary>
        private int _languageId = 1033;
        private bool _isDeleted;
        private int _orders;
        private decimal _orderTotal;
        private long _billingAddressId;
        private long _shippingAddressId;
        /// <summary>
        /// Empty strings rather than null are the starting values for the text fields, so callers
        /// can read them without a null check on a new record.
        /// </summary>
        private string _password = "";
        private string _emailAddress = "";
        /// <summary>
        /// The creation time is taken in UTC when the object is built, so a record loaded from
        /// storage keeps this value until DateCreated is set.
        /// </summary>
        private DateTime dateCreated = DateTime.UtcNow;
        #endregion
    }
}
