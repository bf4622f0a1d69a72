namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// I_cartCoupon interface.
    /// 
    /// Cart Coupon contract which is internal to the Commerce cart control.
    /// </summary>
    public interface ICartCoupon
    {
        /// <summary>
        /// Coupon code.
        /// </summary>
        string Code
        {
            // Part of the coupon contract that CouponXml reads.
            get; set;
        }

        /// <summary>
        /// Discount.
        /// </summary>
        string Discount
        {
            // Discount is text, written to the XML unchanged.
            get; set;
        }

        /// <summary>
        /// Is the coupon applied?
        /// </summary>
        bool Applied
        {
            // Written to the XML as lowercase "true" or "false".
            get; set;
        }
    }
}
