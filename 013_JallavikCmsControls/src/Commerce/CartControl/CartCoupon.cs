/*
 * Plain data holder for one coupon listed in the cart: its code, its discount as display text, and
 * whether it is applied. Strings start empty and Applied starts false. Setters store values
 * without checks.
 */
using Jallavik.Cms.Controls.Commerce.CartControl;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    public class CartCoupon : ICartCoupon
    {
        #region Private Data
        string _code = string.Empty;
        /// <summary>
        /// CartModel fills this with FormatCurrency output, a formatted zero for coupons not
        /// applied.
        /// </summary>
        string _discount = string.Empty;
        bool _applied = false;

        #endregion

        #region ICartCoupon Members

        public string Code
        {
            get
            {
                return this._code;
            }
            set
            {
                this._code = value;
            }
        }

        public string Discount
        {
            get
            {
                return this._discount;
            }
            set
            {
                this._discount = value;
            }
        }

        public bool Applied
        {
            get
            {
                return this._applied;
            }
            set
            {
                this._applied = value;
            }
        }

        #endregion
    }
}
