namespace Jallavik.Cms.Commerce
{
    using System.Collections.Generic;
    using System.Data;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    /// <summary>
    /// An interface for managing <see cref="CouponData"/> objects.
    /// </summary>
    /// <remarks>
    /// <para>This interface provides the ability to create a coupon in the Jallavik.Cms application.</para>
    /// <para><see cref="CouponManager"/> is the concrete implentation of this interface.</para>
    /// </remarks>
    /// <seealso cref="CouponManager"/>
    public interface ICoupon : ICmsObject
    {
        /// <summary>
        /// Adds a coupon to the Jallavik.Cms data store.
        /// </summary>
        /// <param name="couponData">The data from which to create the coupon.</param>
        CouponData Add(CouponData couponData);

        /// <summary>
        /// Deletes a coupon in the Jallavik.Cms data store.
        /// </summary>
        /// <param name="couponId">The coupon to delete.</param>
        void Delete(long couponId);
        
        /// <summary>
        /// Deactivates a coupon.
        /// </summary>
        void Deactivate(long couponId);

        /// <summary>
        /// Updates a coupon in the Jallavik.Cms data store.
        /// </summary>
        /// <param name="couponData">The data from which to update the coupon.</param>
        CouponData Update(CouponData couponData);

        /// <summary>
        /// Links a coupon to an object such as a product, catalog or taxonomy.
        /// </summary>
        void AddCouponToObject(CouponEntryData couponEntryData);

        /// <summary>
        /// Checks whether the coupon may be used.
        /// </summary>
        bool ValidateCoupon(long couponId);
        /// <summary>
        /// Checks whether the coupon may be used for this product.
        /// </summary>
        bool ValidateCoupon(long couponId, long productId);

        /// <summary>
        /// Gets a coupon from the Jallavik.Cms data store.
        /// </summary>
        /// <param name="couponId">The coupon to retrieve.</param>
        /// <returns>The coupon having the <paramref name="couponId"/>.</returns>
        CouponData GetItem(long couponId);

        /// <summary>
        /// Retrieves a list of <see cref="CouponData"/> objects satisfying the <paramref name="criteria"/> of the caller.
        /// </summary>
        /// <param name="criteria">The caller's criteria for which <see cref="CouponData"/> to list.</param>
        /// <returns>The list of <see cref="CouponData"/> satisifying the <paramref name="criteria"/>.</returns>
        List<CouponData> GetList(Criteria<CouponProperty> criteria);

        /// <summary>
        /// Lists products a coupon applies to.
        /// </summary>
        List<ProductCouponEntryData> GetProductList(Criteria<CouponEntryProperty> criteria);

        /// <summary>
        /// Lists catalogs a coupon applies to.
        /// </summary>
        List<CouponEntryData> GetCatalogList(Criteria<CouponEntryProperty> criteria);

        /// <summary>
        /// Lists taxonomies a coupon applies to.
        /// </summary>
        List<CouponEntryData> GetTaxonomyList(Criteria<CouponEntryProperty> criteria);

        /// <summary>
        /// Removes the coupon's links of the given object type, except ids in exclusionIdList.
        /// </summary>
        void DeleteCouponApplications(long couponId, IEnumerable<long> exclusionIdList, EkEnumeration.CMSObjectTypes objectType);
        /// <summary>
        /// Stores the full list of objects the coupon applies to.
        /// </summary>
        void SaveCouponApplications(long couponId, List<CouponEntryData> couponEntryList);

        /// <summary>
        /// Looks up a coupon id from the code a shopper types.
        /// </summary>
        long GetCouponId(string couponCode);

        /// <summary>
        /// Applies the coupon to a basket.
        /// </summary>
        void ApplyCouponToBasket(long couponId, long basketId);

        /// <summary>
        /// Applies the coupon to an order.
        /// </summary>
        void ApplyCouponToOrder(long couponId, long orderId);

        /// <summary>
        /// Same, within the caller's transaction.
        /// </summary>
        void ApplyCouponToOrder(long couponId, long orderId, IDbTransaction transaction);

        /// <summary>
        /// Checks whether the coupon is linked to the object of that type.
        /// </summary>
        bool IsCouponAppliedToObject(long couponId, long objectId, EkEnumeration.CMSObjectTypes objectType);

        /// <summary>
        /// Removes the coupon from the basket within the caller's transaction.
        /// </summary>
        void RemoveCouponFromBasket(long couponId, long basketId, IDbTransaction transaction);

        /// <summary>
        /// Lists coupons applied to the basket.
        /// </summary>
        List<CouponData> GetCouponsAppliedToBasket(long basketId);
        /// <summary>
        /// Checks whether any order used the coupon.
        /// </summary>
        bool IsCouponUsedForOrder(long couponId);
        /// <summary>
        /// Checks whether any basket holds the coupon.
        /// </summary>
        bool IsCouponUsedForBasket(long couponId);
        /// <summary>
        /// Checks whether the coupon can apply to subscription products.
        /// </summary>
        bool IsCouponApplicabletoSubscriptions(long couponId);
    }
}
