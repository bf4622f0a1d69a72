using System.Collections.Generic;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// I_cartModel interface.
    /// 
    /// Commerce cart model contract which is internal to the Commerce cart control.
    /// </summary>
    public interface ICartModel
    {
        /// <summary>
        /// Coupon code.
        /// </summary>
        /// <param name="couponCode"></param>
        /// <returns></returns>
        bool ApplyCoupon(string couponCode);

        /// <summary>
        /// Coupons.
        /// </summary>
        List<ICartCoupon> Coupons { get; }

        /// <summary>
        /// Create a saved cart.
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        bool Create(string name);

        /// <summary>
        /// Delete a saved cart.
        /// </summary>
        /// <param name="savedId"></param>
        void DeleteSaved(long savedId);

        /// <summary>
        /// Path to Jallavik root.
        /// </summary>
        /// <returns></returns>
        string GetBasePath();

        /// <summary>
        /// Published events.
        /// </summary>
        IPublishEvent GetIPublishEvent { get; }

        /// <summary>
        /// Cart ID.
        /// </summary>
        long Id { get; }

        /// <summary>
        /// Cart empty.
        /// </summary>
        bool IsEmpty { get; }

        /// <summary>
        /// Cart items.
        /// </summary>
        List<ICartItem> Items { get; }

        /// <summary>
        /// Load a saved cart.
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        bool Load(long id);

        /// <summary>
        /// Load the active cart.
        /// </summary>
        /// <returns></returns>
        bool LoadDefault();

        /// <summary>
        /// Cart name.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Empty a cart.
        /// </summary>
        /// <returns></returns>
        bool RemoveAllItems();

        /// <summary>
        /// Remove a cart item.
        /// </summary>
        /// <param name="itemId"></param>
        bool RemoveItem(long itemId);

        /// <summary>
        /// Remove coupon.
        /// </summary>
        /// <param name="couponCode"></param>
        /// <returns></returns>
        bool RemoveCoupon(string couponCode);

        /// <summary>
        /// Rename a saved cart.  Active cart may not be renamed.
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        bool Rename(string name);

        /// <summary>
        /// Saved carts.
        /// </summary>
        List<ISavedCart> SavedCarts { get; }

        /// <summary>
        /// Cart subtotal.
        /// </summary>
        string Subtotal { get; }

        /// <summary>
        /// Update a quantity.
        /// </summary>
        /// <param name="itemId"></param>
        /// <param name="quantity"></param>
        void Update(long itemId, int quantity);

        /// <summary>
        /// User ID.
        /// </summary>
        long UserId { get; }

        /// <summary>
        /// Determine if the cart is valid.  Invalid means catalog entries were removed.
        /// </summary>
        /// <returns></returns>
        bool ValidateCart();

        /// <summary>
        /// Check if any products that have been added to the cart are subscription products.
        /// </summary>
        /// <returns></returns>
        bool CartHasSubscriptionProducts();
    }
}
