/*
 * Declares the operations on one shopper basket, which is never passed in as a parameter.
 * Products, variants and kit configurations are added by product id. Later calls address the
 * resulting items by basket item id, while SaveBasket and MakeDefaultBasket act on the basket as a
 * whole.
 */
namespace Jallavik.Cms.Commerce
{
    public interface IBasket : ICmsObject
    {
        long AddProduct(long productId, KitConfigData config);
        long AddProduct(long productId, KitConfigData config, int quantity);
        long AddProduct(long productId);
        long AddProduct(long productId, int quantity);
        long AddProductVariant(long productId, long variantId);
        long AddProductVariant(long productId, long variantId, int quantity);
        long UpdateKitConfiguration(long productId, KitConfigData config);
        /// <summary>
        /// Sets the quantity outright, whereas IncrementItemQuantity and Decrement change it by
        /// one.
        /// </summary>
        void UpdateItemQuantity(long basketItemId, int productQuantity);
        void Decrement(long basketItemId);
        int GetItemIndex(long basketItemId);
        KitConfigData GetKitConfiguration(long basketItemId);
        KitConfigData GetKitConfigurationAsAdmin(long basketItemId);
        void IncrementItemQuantity(long basketItemId);
        void MakeDefaultBasket();
        void RemoveItem(long basketItemId);
        void SaveBasket();
    }
}
