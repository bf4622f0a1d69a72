/*
 * Wraps basket-level operations and passes each one straight to an IBasketManagerBase service. The
 * operations are add, update, delete, empty, choosing a user's default basket, applying and
 * removing coupons, and reading baskets and their coupons. The service is created lazily from
 * RequestInformation and held in a private field, so all calls on one manager share it. No
 * commerce-enabled check is made, so every call reaches the service. Each method logs a failure
 * with EkException.LogException and rethrows it with throw;, which keeps the original stack trace
 * for the caller.
 */
namespace Jallavik.Cms.Framework.Commerce
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.Commerce;
    using System.Collections.Generic;


    public class BasketManager : CmsApi<BasketManager>
    {
        /// <summary>
        /// Null until BasketManagerService is first read, then reused for every later call.
        /// </summary>
        private IBasketManagerBase _basketManagerService;

        public BasketManager() { }
        public BasketManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// This property is private, unlike the protected service properties of the other managers,
        /// so a derived class cannot reach the service and must use the public methods. The first
        /// read calls the factory with the current RequestInformation and caches the result.
        /// </summary>
        private IBasketManagerBase BasketManagerService
        {
            get
            {
                if (_basketManagerService == null)
                {
                    _basketManagerService = ObjectFactory.GetBasketManagerBase(RequestInformation);
                }
                return _basketManagerService;
            }
        }

        /// <summary>
        /// Add basket
        /// </summary>
        /// <param name="basketData">BasketData</param>
        public BasketData Add(BasketData basketData)
        {
            // There is no commerce gate: the call always reaches the service. A failure is logged
            // and rethrown, so the caller never gets a null result in place of an error.
            try
            {
                return BasketManagerService.Add(basketData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public BasketData Update(BasketData basketData)
        {
            try
            {
                return BasketManagerService.Update(basketData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Delete and Empty are separate service calls. This method does not empty the basket first
        /// or call anything else.
        /// </summary>
        public void Delete(long basketId)
        {
            try
            {
                BasketManagerService.Delete(basketId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Empty basket: use to remove all items from target basket
        /// </summary>
        /// <param name="basketId">basket id</param>
        public void Empty(long basketId)
        {
            try
            {
                BasketManagerService.Empty(basketId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Set basket to target user
        /// </summary>
        /// <param name="basketId">basket id</param>
        /// <param name="userId">user id</param>
        public void SetDefault(long basketId, long userId)
        {
            try
            {
                // Both ids are forwarded as given. This wrapper does not read the current default
                // basket before the change.
                BasketManagerService.SetDefault(basketId, userId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Applying and removing a coupon are separate calls, and GetAppliedCoupons reads the
        /// result back. Nothing in this wrapper stops the same couponId from being applied twice.
        /// </summary>
        public void ApplyCoupon(long basketId, long couponId)
        {
            try
            {
                BasketManagerService.ApplyCoupon(basketId, couponId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void RemoveCoupon(long basketId, long couponId)
        {
            try
            {
                // Forwards the same id pair as ApplyCoupon, in the same order.
                BasketManagerService.RemoveCoupon(basketId, couponId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get a basket
        /// </summary>
        /// <param name="basketId">basket id</param>
        public BasketData GetItem(long basketId)
        {
            try
            {
                return BasketManagerService.GetItem(basketId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get default basket
        /// </summary>
        public BasketData GetDefault()
        {
            try
            {
                // This overload passes no user or shopper id to the service. The overloads below
                // take a numeric user id or a string shopper id, and the compiler chooses by
                // argument type.
                return BasketManagerService.GetDefault();
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get default basket
        /// </summary>
        /// <param name="userId">user id</param>
        public BasketData GetDefault(long userId)
        {
            try
            {
                return BasketManagerService.GetDefault(userId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get default basket
        /// <param name="shopperId">shopper id</param>
        /// </summary>
        public BasketData GetDefault(string shopperId)
        {
            try
            {
                return BasketManagerService.GetDefault(shopperId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get a collection of baskets
        /// </summary>
        /// <param name="userId">user id</param>
        public List<BasketData> GetList(long userId)
        {
            try
            {
                // The list is returned exactly as the service produces it. This wrapper applies no
                // filtering, sorting or null replacement.
                return BasketManagerService.GetList(userId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Get a collection of coupons applied to the basket
        /// </summary>
        /// <param name="basketId">basket id</param>
        public List<CouponData> GetAppliedCoupons(long basketId)
        {
            try
            {
                // Reads the coupons for one basket, so it reflects earlier ApplyCoupon and
                // RemoveCoupon calls made through the service.
                return BasketManagerService.GetAppliedCoupons(basketId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
