/*
 * Forwards basket-item operations from IBasketItemManager to the ServiceInstance supplied by the
 * ServiceClient base, which is given the relative service path Commerce/BasketItemService.svc.
 * Each operation makes one call on ServiceInstance and then calls CloseService in a finally block.
 * The close step therefore runs whether the call returns a value or throws, and any exception
 * still reaches the caller.
 */
namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System;

    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.Unity;

    public class BasketItemServiceClient : ServiceClient<IBasketItemManager>, IBasketItemManager
    {
        /// <summary>
        /// The InjectionConstructor attribute makes Unity use this parameterless constructor when
        /// it resolves the client. It passes only the service path to the base, with no token.
        /// </summary>
        [InjectionConstructor]
        public BasketItemServiceClient() : 
                base("Commerce/BasketItemService.svc")
        {
        }

        /// <summary>
        /// For callers who build the client themselves and have an authentication token. The token
        /// goes to the base together with the same service path.
        /// </summary>
        public BasketItemServiceClient(String authenticationToken) : 
                base("Commerce/BasketItemService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// The service's returned object is handed back as is. Nothing is copied onto the argument,
        /// so callers must read the new state from the return value.
        /// </summary>
        public BasketItemData Add(BasketItemData basketItemData)
        {
            try
            {
                return this.ServiceInstance.Add(basketItemData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public BasketItemData Update(BasketItemData basketItemData)
        {
            try
            {
                return this.ServiceInstance.Update(basketItemData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(Int64 basketItemId, Int64 basketId)
        {
            try
            {
                this.ServiceInstance.Delete(basketItemId, basketId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Only the item id, its basket id and the new quantity are sent; no item object is
        /// returned.
        /// </summary>
        public void UpdateQuantity(Int64 basketItemId, Int64 basketId, Int32 productQuantity)
        {
            try
            {
                this.ServiceInstance.UpdateQuantity(basketItemId, basketId, productQuantity);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Identifies the shopper by a numeric user id. The overload below takes a shopper id
        /// string instead, and both forward their arguments unchanged.
        /// </summary>
        public KitConfigData GetKitConfiguration(Int64 basketItemId, Int64 userId)
        {
            try
            {
                return this.ServiceInstance.GetKitConfiguration(basketItemId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public KitConfigData GetKitConfiguration(Int64 basketItemId, String shopperId)
        {
            try
            {
                return this.ServiceInstance.GetKitConfiguration(basketItemId, shopperId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This explicit implementation can only be reached through an ICmsObject reference. It
        /// reads and writes the RequestInformation member inherited from the base, so both views
        /// share one value.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return RequestInformation; }
            set { RequestInformation = value; }
        }
    }
}
