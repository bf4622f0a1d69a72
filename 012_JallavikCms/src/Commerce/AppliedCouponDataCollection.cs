using System;
using System.Collections.ObjectModel;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// A strongly typed collection of AppliedCouponData objects.
    /// </summary>
    [Serializable]
    public class AppliedCouponDataCollection : Collection<AppliedCouponData>
    {
        #region Constructors

        /// <summary>
        /// AppliedCouponDataCollection Constructor
        /// </summary>
        public AppliedCouponDataCollection()
            : base(new List<AppliedCouponData>())
        {
        }

        #endregion

        #region Public Events

        /// <summary>
        /// Defines the event that gets triggered whenever an item is added
        /// to this collection.
        /// </summary>
        public EventHandler<AppliedCouponEventArgs> ItemAdded;

        #endregion

        #region Protected Methods

        /// <summary>
        /// Overridden method which allows the "ItemAdded" event to 
        /// get fired whenever an item is added to the collection.
        /// </summary>
        protected override void InsertItem(int index, AppliedCouponData item)
        {
            // Add and Insert both come through here. AddRange on the base List does not, since
            // this type has none.
            base.InsertItem(index, item);

            // A public delegate field rather than an event, so any holder can also replace or
            // invoke it. It is checked for null before use.
            if (this.ItemAdded != null)
            {
                this.ItemAdded(this, new AppliedCouponEventArgs(item));
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Searches the collection and returns an item matching the
        /// specified coupon Id.
        /// </summary>
        /// <param name="id">The Id of the coupon to search for.</param>
        /// <returns>The matching AppliedCouponData item or null if a match was not found.</returns>
        public AppliedCouponData FindByCouponId(long id)
        {
            // Returns the first match only, or null when nothing matches. An entry with a null
            // Coupon throws a NullReferenceException.
            AppliedCouponData appliedCoupon = ((List<AppliedCouponData>)this.Items).Find(new Predicate<AppliedCouponData>(delegate(AppliedCouponData match)
            {
                return match.Coupon.Id == id;
            }));

            return appliedCoupon;
        }

        #endregion
    }
}
