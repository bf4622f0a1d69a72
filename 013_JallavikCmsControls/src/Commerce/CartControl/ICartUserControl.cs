#region Using Directives

using System.Collections.Generic;

#endregion

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// I_cartUserControl
    /// 
    /// Contract which identifies the UI-deployed minimum set of widget methods and
    /// properties needed to implement;  the minimum UI use cases.  It is, in fact, lightweight
    /// with event-level hooks to Cart Control UI.
    /// </summary>
    public interface ICartUserControl
    {
        /// <summary>
        /// Control's supertype calls this page-level endpoint to demand that
        /// container deliver MVP methods, then container returns in calling
        /// instruction followed by supertype invocation.
        /// </summary>
        void JallavikPageInit();

        /// <summary>
        /// Gets the coupon code from the container.
        /// </summary>
        /// <returns></returns>
        string GetCouponCode();

        /// <summary>
        /// Gets the product code of one or more displayed items from widget.
        /// </summary>
        /// <returns></returns>
        string GetProductCode(int cartItemIndex);

        /// <summary>
        /// Gets the product quantity from the widget.
        /// </summary>
        /// <param name="cartItemIndex"></param>
        /// <returns></returns>
        string GetProductQuantity(int cartItemIndex);

        /// <summary>
        /// Pass cart advisory messages to the the UI.
        /// </summary>
        /// <param name="message"></param>
        void SetAdvisoryMessage(string message);

        /// <summary>
        /// Set path to Jallavik Framework image directory.
        /// </summary>
        /// <param name="applicationImagePath"></param>
        void SetApplicationImagePath(string applicationImagePath);

        /// <summary>
        /// Absolute path to Jallavik root.  Used when Jallavik is child of web root.
        /// </summary>
        /// <param name="basePath"></param>
        void SetBasePath(string basePath);

        /// <summary>
        /// Set path to checkout page.
        /// </summary>
        /// <param name="checkoutUrl"></param>
        void SetCheckoutUrl(string checkoutUrl);

        /// <summary>
        /// Set the control client ID.
        /// </summary>
        /// <param name="controlClientId"></param>
        void SetControlClientId(string controlClientId);

        /// <summary>
        /// Coupons from Model.  
        /// </summary>
        /// <param name="coupons"></param>
        void SetCoupons(List<ICartCoupon> coupons);

        /// <summary>
        /// Sets whether the cart is empty.
        /// </summary>
        void SetEmpty();

        /// <summary>
        /// Sets whether the cart is not empty.
        /// </summary>
        void SetNotEmpty();

        /// <summary>
        /// Sets the interface reference.
        /// </summary>
        /// <param name="interfaceReference"></param>
        void SetICartViewToPresenter(ICartViewToPresenter interfaceReference);

        /// <summary>
        /// Cart ID.  Used when storing saved carts.
        /// </summary>
        /// <param name="cartId"></param>
        void SetId(long cartId);

        /// <summary>
        /// Cart items from Model.  May be presented or alternatively, hidden.
        /// </summary>
        /// <param name="items"></param>
        void SetItems(List<ICartItem> items);

        /// <summary>
        /// Language ID.  Does not adjust website preference.
        /// </summary>
        /// <param name="languageId"></param>
        void SetLanguageId(long languageId);

        /// <summary>
        /// Cart name.  Used when storing saved carts.
        /// </summary>
        /// <param name="cartName"></param>
        void SetName(string cartName);

        /// <summary>
        /// Sets the product Url.
        /// </summary>
        /// <param name="productUrl"></param>
        void SetProductUrl(string productUrl);
        
        /// <summary>
        /// Saved carts from Model.  May be presented or alternatively, hidden.
        /// </summary>
        /// <param name="savedCarts"></param>
        void SetSavedCarts(List<ISavedCart> savedCarts);

        /// <summary>
        /// Sets the shopping Url.
        /// </summary>
        /// <param name="shoppingUrl"></param>
        void SetShoppingUrl(string shoppingUrl);

        /// <summary>
        /// Calculated subtotal of cart.  Currency string conversion.
        /// </summary>
        /// <param name="subTotal"></param>
        void SetSubTotal(string subTotal);
    }
}
