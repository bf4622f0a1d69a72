namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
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
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CouponData))]
    [ServiceKnownType(typeof(CouponEntryData))]
    [ServiceKnownType(typeof(Criteria<CouponProperty>))]
    [ServiceKnownType(typeof(Criteria<CouponEntryProperty>))]
    [ServiceKnownType(typeof(CouponCriteria))]
    [ServiceKnownType(typeof(CouponEntryCriteria))]
    [ServiceKnownType(typeof(EkEnumeration.CMSObjectTypes))]
    [ServiceKnownType(typeof(EkEnumeration.CouponType))]
    [ServiceKnownType(typeof(EkEnumeration.CouponDiscountType))]
    [ServiceKnownType(typeof(EkEnumeration.CatalogEntryType))]
    [ServiceKnownType(typeof(List<long>))]
    public interface ICouponManager : ICmsObject
    {
        /// <summary>
        /// Adds a coupon to the Jallavik.Cms data store.
        /// </summary>
        /// <param name="couponData">The data from which to create the coupon.</param>
        [OperationContract(Action = "Add")]
        CouponData Add(CouponData couponData);

        /// <summary>
        /// Updates a coupon in the Jallavik.Cms data store.
        /// </summary>
        /// <param name="couponData">The data from which to update the coupon.</param>
        [OperationContract(Action = "Update")]
        CouponData Update(CouponData couponData);

        /// <summary>
        /// Deletes a coupon in the Jallavik.Cms data store.
        /// </summary>
        /// <param name="couponId">The coupon to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long couponId);

        /// <summary>
        /// Deactivates a coupon.
        /// </summary>
        [OperationContract(Action = "Deactivate")]        
        void Deactivate(long couponId);

        /// <summary>
        /// Both Validate overloads need distinct WCF Names; these names form the wire contract.
        /// </summary>
        [OperationContract(Action = "Validate", Name = "Validate")]
        bool Validate(long couponId);

        /// <summary>
        /// Validates the coupon for one product.
        /// </summary>
        [OperationContract(Action = "ValidateCouponwithProductId", Name = "ValidateCouponwithProductId")]
        bool Validate(long couponId, long productId);

        /// <summary>
        /// Gets a coupon from the Jallavik.Cms data store.
        /// </summary>
        /// <param name="couponId">The coupon to retrieve.</param>
        /// <returns>The coupon having the <paramref name="couponId"/>.</returns>
        [OperationContract(Action = "GetItem")]
        CouponData GetItem(long couponId);

        /// <summary>
        /// Retrieves a list of <see cref="CouponData"/> objects satisfying the <paramref name="criteria"/> of the caller.
        /// </summary>
        /// <param name="criteria">The caller's criteria for which <see cref="CouponData"/> to list.</param>
        /// <returns>The list of <see cref="CouponData"/> satisifying the <paramref name="criteria"/>.</returns>
        [OperationContract(Action = "GetList")]
        List<CouponData> GetList(CouponCriteria criteria);

        /// <summary>
        /// Links a coupon to an object.
        /// </summary>
        [OperationContract(Action = "AddCouponToObject")]
        void AddCouponToObject(CouponEntryData couponEntryData);

        /// <summary>
        /// Stores the full list of objects the coupon applies to.
        /// </summary>
        [OperationContract(Action = "SaveCouponApplications")]
        void SaveCouponApplications(long couponId, List<CouponEntryData> couponEntryList);

        /// <summary>
        /// Lists products for the coupon via CouponEntryCriteria.
        /// </summary>
        [OperationContract(Action = "GetProductList")]
        List<ProductCouponEntryData> GetProductList(CouponEntryCriteria criteria);

        /// <summary>
        /// Lists catalogs for the coupon.
        /// </summary>
        [OperationContract(Action = "GetCatalogList")]
        List<CouponEntryData> GetCatalogList(CouponEntryCriteria criteria);

        /// <summary>
        /// Lists taxonomies for the coupon.
        /// </summary>
        [OperationContract(Action = "GetTaxonomyList")]
        List<CouponEntryData> GetTaxonomyList(CouponEntryCriteria criteria);

        /// <summary>
        /// Removes the coupon's links of one type, keeping ids in exclusionIdList.
        /// </summary>
        [OperationContract(Action = "DeleteCouponApplications")]
        void DeleteCouponApplications(long couponId, IEnumerable<long> exclusionIdList, EkEnumeration.CMSObjectTypes objectType);

        /// <summary>
        /// Resolves a coupon code to its id.
        /// </summary>
        [OperationContract(Action = "GetCouponId")]
        long GetCouponId(string couponCode);

        /// <summary>
        /// Checks whether the coupon is linked to the object.
        /// </summary>
        [OperationContract(Action = "IsCouponAppliedToObject")]
        bool IsCouponAppliedToObject(long couponId, long objectId, EkEnumeration.CMSObjectTypes objectType);

        /// <summary>
        /// Checks whether any order used the coupon.
        /// </summary>
        [OperationContract(Action = "IsCouponUsedForOrder")]
        bool IsCouponUsedForOrder(long couponId);

        /// <summary>
        /// Checks whether any basket holds the coupon.
        /// </summary>
        [OperationContract(Action = "IsCouponUsedForBasket")]
        bool IsCouponUsedForBasket(long couponId);

        /// <summary>
        /// Checks whether the coupon applies to subscriptions.
        /// </summary>
        [OperationContract(Action = "IsCouponApplicabletoSubscriptions")]
        bool IsCouponApplicabletoSubscriptions(long couponId);
    }
}
