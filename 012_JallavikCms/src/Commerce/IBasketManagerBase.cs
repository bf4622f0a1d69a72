namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    /// <summary>
    /// An interface for managing <see cref="BasketData"/> objects.
    /// </summary>
    /// <remarks>
    /// <para>This interface provides the ability to create a basket for a user in the 
    /// Jallavik.Cms application.</para>
    /// <para><see cref="BasketManager" /> is the concrete implementation of this interface.</para>
    /// </remarks>
    /// <seealso cref="BasketManager" />
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(BasketData))]
    public interface IBasketManagerBase : ICmsObject
    {
        /// <summary>
        /// Add a basket to the Jallavik.Cms data store.
        /// </summary>
        [OperationContract(Action = "Add")]
        BasketData Add(BasketData basketData);

        /// <summary>
        /// Update a basket in the Jallavik.Cms data store.
        /// </summary>
        [OperationContract(Action = "Update")]
        BasketData Update(BasketData basketData);

        /// <summary>
        /// Delete a basket with the given <paramref name="basketId"/> in the Jallavik.Cms data store.
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(long basketId);

        /// <summary>
        /// Empty a basket with the given <paramref name="basketId"/> in the Jallavik.Cms data store.
        /// </summary>
        [OperationContract(Action = "Empty")]
        void Empty(long basketId);

        /// <summary>
        /// Get an item based Id in the Jallavik.Cms.Common.Basket data store.
        /// </summary>
        [OperationContract(Action = "GetItem")]
        BasketData GetItem(long basketId);

		/// <summary>
		/// The three GetDefault overloads share a C# name, so each carries its own WCF Name; those
		/// names form the wire contract.
		/// </summary>
		[OperationContract(Action = "GetDefault", Name = "GetDefault")]
        BasketData GetDefault();

        /// <summary>
        /// Returns the default basket of a signed-in user.
        /// </summary>
        [OperationContract(Action = "GetDefaultBasketForUser", Name = "GetDefaultBasketForUser")]
        BasketData GetDefault(long userId);
        
        /// <summary>
        /// Returns the default basket of a visitor known only by shopper id.
        /// </summary>
        [OperationContract(Action = "GetDefaultBasketForVisitor", Name = "GetDefaultBasketForVisitor")]
        BasketData GetDefault(string shopperId);

        /// <summary>
        /// Lists all baskets of a user.
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<BasketData> GetList(long userId);

        /// <summary>
        /// Lists coupons applied to the basket.
        /// </summary>
        [OperationContract(Action = "GetAppliedCoupons")]
        List<CouponData> GetAppliedCoupons(long basketId);

        /// <summary>
        /// Marks the basket as the user's default.
        /// </summary>
        [OperationContract(Action = "SetDefault")]
        void SetDefault(long basketId, long userId);

        /// <summary>
        /// Attaches a coupon to a basket.
        /// </summary>
        [OperationContract(Action = "ApplyCoupon")]
        void ApplyCoupon(long basketId, long couponId);

        /// <summary>
        /// Detaches a coupon from a basket.
        /// </summary>
        [OperationContract(Action = "RemoveCoupon")]
        void RemoveCoupon(long basketId, long couponId);
    }
}
