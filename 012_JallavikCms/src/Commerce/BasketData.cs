/*
 * Holds a shopping basket: its owner and shopper ids, name, default flag, shipping choices,
 * timestamps and a collection of line items, all marked as data members for serialization.
 * Subtotal and the tangible, subscription and recurring flags are not stored; each read walks
 * Items again, so they always reflect the collection's current contents. An empty collection gives
 * a subtotal of 0 and false for every flag.
 */
using System;

using Jallavik.Cms.Common;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
	/// The data representation of an order within the commerce system
	/// </summary>
	[Serializable()]
    [DataContract]
    [KnownType(typeof(BasketItemCollection))]
    [KnownType(typeof(Basket))]
    public class BasketData
	{
        long id;
        bool isDefaultBasket;
        long userId;
        /// <summary>
        /// Name and ShopperId start as empty strings, not null, so a new basket can be read without
        /// null checks until a caller sets them to null.
        /// </summary>
        string name = "";

        string _shopperId = "";
        long _ShippingAddressId;
        long _ShippingMethodId;

        /// <summary>
        /// Both timestamps take the current UTC time when the object is built with its constructor;
        /// nothing here updates DateModified when items change, so callers must set it.
        /// </summary>
        DateTime _dateCreated = DateTime.UtcNow;
        DateTime _dateModified = DateTime.UtcNow;
        
        /// <summary>
        /// Starts as an empty collection; the setter accepts any value, and the computed properties
        /// below read Count on it, so it must not be null when they are read.
        /// </summary>
        BasketItemCollection _basketItems = new BasketItemCollection();

		/// <summary>
        /// Constructor
		/// </summary>
		public BasketData()
		{}

        /// <summary>
        /// Id.
        /// </summary>
        [DataMember]
        public long Id
        {
            get
            {
                return id;
            }
            set
            {
                id = value;
            }
        }

        /// <summary>
        /// Cookie ID
        /// </summary>
        [DataMember]
        public string ShopperId
        {
            get
            {
                return _shopperId;
            }
            set
            {
                _shopperId = value;
            }
        }

        

        /// <summary>
        /// UserId
        /// </summary>
        [DataMember]
        public long UserId
        {
            get
            {
                return userId;
            }
            set
            {
                userId = value;
            }
        }

        /// <summary>
        /// Name
        /// </summary>
        [DataMember]
        public string Name
        {
            get
            {
                return name;
            }
            set
            {
                name = value;
            }
        }

        /// <summary>
        /// IsDefault
        /// </summary>
        [DataMember]
        public bool IsDefault
        {
            get
            {
                return isDefaultBasket;
            }
            set
            {
                isDefaultBasket = value;
            }
        }

        /// <summary>
        /// Items
        /// </summary>
        [DataMember]
        public BasketItemCollection Items
        {
            get
            {
                return this._basketItems;
            }
            set
            {
                this._basketItems = value;
            }
        }

        /// <summary>
        /// DateCreated
        /// </summary>
        [DataMember]
        public DateTime DateCreated
        {
            get
            {
                return this._dateCreated;
            }
            set
            {
                this._dateCreated = value;
            }
        }

        /// <summary>
        /// DateModified
        /// </summary>
        [DataMember]
        public DateTime DateModified
        {
            get
            {
                return this._dateModified;
            }
            set
            {
                this._dateModified = value;
            }
        }

        /// <summary>
        /// provided for databinding directly to the basket.
        /// </summary>
        public decimal Subtotal
        {
            get
            {
                // Recomputed on every read and has no DataMember attribute, so it is never
                // serialized and cannot go stale.
                return GetSubtotal();
            }
        }

        /// <summary>
        /// Shipping Address
        /// </summary>
        [DataMember]
        public long ShippingAddressId
        {
            get
            {
                return _ShippingAddressId;
            }
            set
            {
                _ShippingAddressId = value;
            }
        }

        /// <summary>
        /// Shipping Method
        /// </summary>
        [DataMember]
        public long ShippingMethodId
        {
            get
            {
                return _ShippingMethodId;
            }
            set
            {
                _ShippingMethodId = value;
            }
        }

        /// <summary>
        /// flag used to determine if checkout controls should display "split-billing" form.
        /// </summary>
        public bool HasTangibleItems
        {
            get
            {
                return HasTangible();
            }
        }

        public bool HasSubscriptionItems
        {
            get
            {
                return HasSubscriptions();
            }
        }

        public bool HasRecurringItems
        {
            get
            {
                return HasRecurring();
            }
        }

        /// <summary>
        /// gets the sum of all line items
        /// </summary>
        /// <returns></returns>
        protected decimal GetSubtotal()
        {
            // Adds each item's AdjustedTotal in collection order; for example, items with adjusted
            // totals 10.00 and 5.50 give 15.50. Using decimal keeps the cents exact.
            decimal total = 0.00m;
            for (int i = 0; i < this._basketItems.Count; i++)
            {
                // AdjustedTotal is virtual, so an AdjustedBasketItem in the collection contributes
                // its base adjusted total minus its TotalCouponDiscount.
                total += this._basketItems[i].AdjustedTotal;
            }
            return total;
        }

        /// <summary>
        /// checks to see if basket has a tangible item.
        /// </summary>
        /// <returns></returns>
        protected bool HasTangible()
        {
            bool retVal = false;
            for (int i = 0; i < this._basketItems.Count; i++)
            {
                if (this._basketItems[i].IsTangible)
                {
                    retVal = true;
                    // Stops at the first tangible item; the result depends only on whether any
                    // exists, not on how many.
                    break;
                }
            }
            return retVal;
        }

        protected bool HasSubscriptions()
        {
            bool retVal = false;
            for (int i = 0; i < this._basketItems.Count; i++)
            {
                // Checks only the product type, so a subscription with a one-time price still
                // counts here but not in HasRecurring.
                if (this._basketItems[i].ProductType == Common.EkEnumeration.CatalogEntryType.Subscription)
                {
                    retVal = true;
                    break;
                }
            }
            return retVal;
        }

        protected bool HasRecurring()
        {
            bool retVal = false;
            for (int i = 0; i < this._basketItems.Count; i++)
            {
                // The && short-circuits, so Pricing is read only for subscription items; both
                // conditions must hold on the same item for the result to be true.
                if (this._basketItems[i].ProductType == Common.EkEnumeration.CatalogEntryType.Subscription && this._basketItems[i].Pricing.IsRecurringPrice)
                {
                    retVal = true;
                    break;
                }
            }
            return retVal;
        }
    }

}
