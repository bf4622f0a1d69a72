using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <remarks>Here only to provide access to the base connector class.</remarks>
    public abstract class Basket : BasketData, IBasket, ICmsObject
    {
        #region Methods

        /// <summary>
        /// Add a customizable product to the basket and return the basket item ID.
        /// </summary>
        /// <param name="productId">The kit ID</param>
        /// <param name="config">Configuration selections as KitConfigData</param>
        /// <returns>Basket item ID</returns>
        public abstract long AddProduct(long productId, KitConfigData config);

        /// <summary>
        /// Add a customizable product to the basket with the given quantity
        /// and return the basket item ID.
        /// </summary>
        /// <param name="productId">The kit ID</param>
        /// <param name="config">Configuration selections as <see cref="KitConfigData" /></param>
        /// <param name="quantity">Amount to add</param>
        /// <returns>Basket item ID</returns>
        public abstract long AddProduct(long productId, KitConfigData config, int quantity);

        /// <summary>
        /// Add a product to the basket and returns the basket item ID.
        /// </summary>
        /// <param name="productId">The product ID</param>
        /// <returns>Basket item ID</returns>
        public abstract long AddProduct(long productId);

        /// <summary>
        /// The overloads without a quantity presumably add one unit, but that depends on the
        /// subclass.
        /// </summary>
        public abstract long AddProduct(long productId, int quantity);
        public abstract long AddProductVariant(long productId, long variantId);
        public abstract long AddProductVariant(long productId, long variantId, int quantity);


        /// <summary>
        /// How a zero or negative quantity is handled is up to the subclass.
        /// </summary>
        public abstract void UpdateItemQuantity(long basketItemId, int productQuantity);

        public abstract void Decrement(long basketItemId);
        

        public abstract int GetItemIndex(long basketItemId);

        public abstract KitConfigData GetKitConfiguration(long basketItemId);
        public abstract KitConfigData GetKitConfigurationAsAdmin(long basketItemId);

        public abstract void IncrementItemQuantity(long basketItemId);

        public abstract void MakeDefaultBasket();

        public abstract void RemoveItem(long basketItemId);


        #endregion

        #region Properties
        /// <summary>
        /// The request context used by the subclass.
        /// </summary>
        public abstract EkRequestInformation RequestInformation { get; set; }
        #endregion

        public abstract void SaveBasket();

        /// <summary>
        /// Returns an id like AddProduct does.
        /// </summary>
        public abstract long UpdateKitConfiguration(long productId, KitConfigData config);
    }
}
