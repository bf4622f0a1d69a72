/*
 * Forwards basket item operations to an IBasketItemManager: add, update, delete, quantity change
 * and kit configuration lookup. ObjectFactory creates that service from RequestInformation on
 * first use, and this manager keeps it. No commerce-enabled check is made, so every call reaches
 * the service. Each method logs any exception through EkException.LogException and rethrows it
 * unchanged with throw;.
 */
namespace Jallavik.Cms.Framework.Commerce
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.Commerce;


    public class BasketItemManager : CmsApi<BasketItemManager>
    {
        private IBasketItemManager _basketitemService;
        public BasketItemManager() { }
        public BasketItemManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// Lazy getter. The factory runs once, on the first read, and the cached instance serves
        /// all later calls on this manager.
        /// </summary>
        protected IBasketItemManager BasketItemService
        {
            get
            {
                if (_basketitemService == null)
                {
                    _basketitemService = ObjectFactory.GetBasketItemManager(RequestInformation);
                }
                return _basketitemService;
            }
        }

        /// <summary>
        /// Add item to basket
        /// </summary>
        /// <param name="basketItemData">BasketItemData</param>
        public BasketItemData Add(BasketItemData basketItemData)
        {
            try
            {
                return BasketItemService.Add(basketItemData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public BasketItemData Update(BasketItemData basketItemData)
        {
            try
            {
                return BasketItemService.Update(basketItemData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Both ids are forwarded in this order as given. Nothing here checks that the item belongs
        /// to that basket.
        /// </summary>
        public void Delete(long basketItemId, long basketId)
        {
            try
            {
                BasketItemService.Delete(basketItemId, basketId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// productQuantity is passed on without any range check, so zero or negative values reach
        /// the service as they are.
        /// </summary>
        public void UpdateQuantity(long basketItemId, long basketId, int productQuantity)
        {
            try
            {
                BasketItemService.UpdateQuantity(basketItemId, basketId, productQuantity);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Takes a numeric user id. The overload below takes a string shopper id instead, and the
        /// compiler picks between them by argument type.
        /// </summary>
        public KitConfigData GetKitConfiguration(long basketItemId, long userId)
        {
            try
            {
                return BasketItemService.GetKitConfiguration(basketItemId, userId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public KitConfigData GetKitConfiguration(long basketItemId, string shopperId)
        {
            try
            {
                return BasketItemService.GetKitConfiguration(basketItemId, shopperId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
