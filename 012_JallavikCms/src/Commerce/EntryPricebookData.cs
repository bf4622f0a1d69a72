namespace Jallavik.Cms.Commerce
{
    using System;

    /// <summary>
    /// A price adjustment for one entry within a pricebook.
    /// </summary>
    [Serializable]
    public class EntryPricebookData
    {
        #region Fields

        private long _pricebookid;
        private long _id;
        /// <summary>
        /// Positive values are a premium and negative values a discount. Zero means no change.
        /// </summary>
        private decimal _pricebookprice = 0.00m;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the EntryPricebookData class.
        /// </summary>
        public EntryPricebookData() { }

        #endregion

        #region Public properties

        /// <summary>
        /// Gets or sets the discount/premium price of this Pricebook Entry.
        /// A positive value would equal a Premium, and a negative value would equal a Discount.
        /// </summary>
        public decimal PricebookPrice
        {
            get { return _pricebookprice; }
            set { _pricebookprice = value; }
        }

        public long Id
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// only used for single fetch
        /// </summary>
        public long PricebookId
        {
            get { return _pricebookid; }
            set { _pricebookid = value; }
        }

        #endregion

    }
}
