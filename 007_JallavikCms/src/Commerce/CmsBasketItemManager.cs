using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// The items of the stored baskets (IBasketItemManager, the framework's BasketItemManager's): each
    /// call works on the item's basket as CmsBasket, so the basket strategies see what is added and
    /// removed, and BasketDal stores it for the request's site.
    /// </summary>
    public class CmsBasketItemManager : IBasketItemManager
    {
        private EkRequestInformation _requestInformation;

        public CmsBasketItemManager() { }

        public CmsBasketItemManager(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }

        public EkRequestInformation RequestInformation
        {
            get { return _requestInformation ?? (_requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation()); }
            set { _requestInformation = value; }
        }

        private CmsBasket Basket(long basketId)
        {
            return new CmsBasket(RequestInformation) { Id = basketId, UserId = RequestInformation.UserId };
        }

        /// <summary>
        /// Adds the item's product to its basket: a kit with its configuration, a variant of the
        /// product, or the product; a quantity below one adds one. Gives the item with the id it was
        /// stored under (0 when nothing was added).
        /// </summary>
        public BasketItemData Add(BasketItemData basketItemData)
        {
            CmsBasket basket = Basket(basketItemData.BasketId);
            int quantity = basketItemData.Quantity > 0 ? basketItemData.Quantity : 1;
            if (basketItemData.ProductType == EkEnumeration.CatalogEntryType.Kit && basketItemData.Configuration != null)
            {
                basketItemData.Id = basket.AddProduct(basketItemData.ProductId, basketItemData.Configuration, quantity);
            }
            else if (basketItemData.VariantId > 0)
            {
                basketItemData.Id = basket.AddProductVariant(basketItemData.ProductId, basketItemData.VariantId, quantity);
            }
            else
            {
                basketItemData.Id = basket.AddProduct(basketItemData.ProductId, quantity);
            }
            basketItemData.Quantity = quantity;
            return basketItemData;
        }

        /// <summary>
        /// Stores the item's quantity and, for a kit, its configuration.
        /// </summary>
        public BasketItemData Update(BasketItemData basketItemData)
        {
            CmsBasket basket = Basket(basketItemData.BasketId);
            basket.UpdateItemQuantity(basketItemData.Id, basketItemData.Quantity);
            if (basketItemData.ProductType == EkEnumeration.CatalogEntryType.Kit && basketItemData.Configuration != null)
            {
                basketItemData.Configuration.BasketItemId = basketItemData.Id;
                basket.UpdateKitConfiguration(basketItemData.ProductId, basketItemData.Configuration);
            }
            return basketItemData;
        }

        public void Delete(long basketItemId, long basketId) { Basket(basketId).RemoveItem(basketItemId); }
        public void UpdateQuantity(long basketItemId, long basketId, int productQuantity) { Basket(basketId).UpdateItemQuantity(basketItemId, productQuantity); }
        public KitConfigData GetKitConfiguration(long basketItemId, long userId) { return new BasketDal(RequestInformation).GetKitConfig(basketItemId, userId, ""); }
        public KitConfigData GetKitConfiguration(long basketItemId, string shopperId) { return new BasketDal(RequestInformation).GetKitConfig(basketItemId, 0, shopperId); }
    }
}
