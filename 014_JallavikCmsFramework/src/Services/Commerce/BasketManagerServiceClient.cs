namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents a basket service client.
    /// </summary>
    public class BasketManagerServiceClient : ServiceClient<IBasketManagerBase>, IBasketManagerBase, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref = "BasketManagerServiceClient" /> class.
        /// </summary>
        [InjectionConstructor]
        public BasketManagerServiceClient()
            : base("Commerce/BasketService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref = "BasketManagerServiceClient" /> class.
        /// </summary>
        /// <param name = "authenticationToken">Authentication token issued by provider</param>
        public BasketManagerServiceClient(string authenticationToken)
            : base("Commerce/BasketService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This function adds a new basket.
        /// </summary>
        /// <param name="basketData">The basket to add.</param>
        /// <returns>The added basket.</returns>
        public BasketData Add(BasketData basketData)
        {
            // The service call runs inside try so that the finally block closes the connection
            // whether the call returns or throws.
            try
            {
                // The returned basket is captured before the finally block runs, so closing the
                // connection does not affect the value handed back.
                return this.ServiceInstance.Add(basketData);
            }
            finally
            {
                // Every method in this client closes the connection after its single call, so each
                // call stands alone and keeps no open channel between calls.
                this.CloseService();
            }
        }

        /// <summary>
        /// This method updates a current basket
        /// </summary>
        /// <param name="basketData">The BasketData object to update.</param>
        /// <returns>The updated basket.</returns>
        public BasketData Update(BasketData basketData)
        {
            try
            {
                return this.ServiceInstance.Update(basketData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This functions deletes a basket.
        /// </summary>
        /// <param name="basketId">ID of the basket to delete</param>
        public void Delete(long basketId)
        {
            try
            {
                this.ServiceInstance.Delete(basketId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function empties a basket.
        /// </summary>
        /// <param name="basketId">ID of the basket to empty.</param>
        public void Empty(long basketId)
        {
            try
            {
                this.ServiceInstance.Empty(basketId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This method sets a basket as default.
        /// If the default basket already exists, the existing basket's IsDefault field will be changed to false 
        /// and the passed in basket will become the default.
        /// </summary>
        /// <param name="basketId">ID of the Basket to set as default</param>
        /// <param name="userId">ID of  the user the default basket will be added to</param>
        public void SetDefault(long basketId, long userId)
        {
            // The remote service handles clearing IsDefault on any previous default basket; this
            // client only forwards the two IDs in the order basket, then user.
            try
            {
                this.ServiceInstance.SetDefault(basketId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This method adds a coupon to a basket.
        /// Once coupon has been added for the given basket, Validate() method will be called, and if validate has any issues, exception returns.
        /// </summary>
        /// <param name="basketId">ID of the Basket to add the coupon</param>
        /// <param name="couponId">ID of the coupon</param>
        public void ApplyCoupon(long basketId, long couponId)
        {
            // Any failure raised by the remote side when it checks the coupon reaches the caller
            // as an exception, after the connection has been closed.
            try
            {
                this.ServiceInstance.ApplyCoupon(basketId, couponId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function removes coupon from a basket
        /// </summary>
        /// <param name="basketId">ID of the Basket to remove the coupon</param>
        /// <param name="couponId">ID of the coupon</param>
        public void RemoveCoupon(long basketId, long couponId)
        {
            try
            {
                this.ServiceInstance.RemoveCoupon(basketId, couponId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function selects basket item based on a basket ID.
        /// </summary>
        /// <param name="basketId">ID of the basket to select</param>
        /// <returns>Returns a basket</returns>
        public BasketData GetItem(long basketId)
        {
            try
            {
                return this.ServiceInstance.GetItem(basketId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function returns the default basket.
        /// Always returns the most recent basket with IsDefault set to true. If no basket exists that has IsDefault set to true, function returns null.
        /// </summary>
        /// <returns>Returns a basket</returns>
        public BasketData GetDefault()
        {
            // This overload takes no user or shopper ID, so the service decides whose default
            // basket is returned; the result can be null.
            try
            {
                return this.ServiceInstance.GetDefault();
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function returns a default basket for a user.
        /// Always returns the most recent basket with IsDefault set to true
        /// </summary>
        /// <param name="userId">ID of The user to return the default basket for</param>
        /// <returns>Returns a basket</returns>
        public BasketData GetDefault(long userId)
        {
            // Overloads are chosen by argument type: a long picks the user ID lookup, and a string
            // picks the shopper ID lookup below.
            try
            {
                return this.ServiceInstance.GetDefault(userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function returns a default basket for a shopperID
        /// Always returns the most recent basket with IsDefault set to true
        /// </summary>
        /// <param name="shopperId">Shopper Id from Request History object</param>
        /// <returns>Returns a basket</returns>
        public BasketData GetDefault(string shopperId)
        {
            try
            {
                return this.ServiceInstance.GetDefault(shopperId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function selects all the basket items.
        /// </summary>
        /// <param name="userId">The ID of the user for whom to retrieve baskets for. 
        /// If 0 is passed, all baskets are returned.</param>
        /// <returns>Returns list of all baskets</returns>
        public List<BasketData> GetList(long userId)
        {
            // A userId of 0 asks for every basket rather than one user's baskets.
            try
            {
                return this.ServiceInstance.GetList(userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function returns a list of coupons applied to the current basket.
        /// </summary>
        /// <param name="basketId">ID of the Basket to retrieve applied coupons</param>
        /// <returns>Returns list containing the applied coupons</returns>
        public List<CouponData> GetAppliedCoupons(long basketId)
        {
            try
            {
                return this.ServiceInstance.GetAppliedCoupons(basketId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit implementation that forwards to the base class property, so callers using
        /// ICmsObject and the base class read and write the same value.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }
    }
}
