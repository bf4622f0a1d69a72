using System;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Encapsulates information about a new AppliedCouponData item added
    /// to the AppliedCouponDataCollection.
    /// </summary>
    [Serializable]
    public class AppliedCouponEventArgs : EventArgs
    {
        #region Constructors

        /// <summary>
        /// AppliedCouponEventArgs Constructor
        /// </summary>
        public AppliedCouponEventArgs()
        {
        }

        /// <summary>
        /// AppliedCouponEventArgs Constructor
        /// </summary>
        /// <param name="appliedCoupon">The AppliedCouponData item added to the AppliedCouponDataCollection.</param>
        public AppliedCouponEventArgs(AppliedCouponData appliedCoupon)
        {
            // May be null if the collection received a null item.
            this._item = appliedCoupon;
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// The AppliedCouponData item added to the AppliedCouponDataCollection.
        /// </summary>
        public AppliedCouponData AppliedCoupon
        {
            get { return this._item; }
            set { this._item = value; }
        }

        #endregion

        #region Members

        private AppliedCouponData _item;

        #endregion
    }
}
