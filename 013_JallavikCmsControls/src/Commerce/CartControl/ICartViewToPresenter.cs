/*
 * Names the calls a cart view makes on its presenter: coupon apply and removal, cart create,
 * delete, empty, rename and select, item removal, subtotal update, page load, and resource lookup
 * with a default text.
 */
namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    public interface ICartViewToPresenter
    {
        void ApplyCouponHandler(string couponCode);

        void CreateCartHandler(string cartName);

        void DeleteCartHandler(long cartId);

        void EmptyCartHandler();

        string GetResourceString(string key, string defaultText);

        void PageLoadHandler();

        void RemoveCouponHandler(string couponCode);

        void RemoveItemHandler(long itemId);

        void RenameCartHandler(string cartName);

        void SelectCartHandler(long cartId);

        void UpdateSubtotalHandler();
    }
}
