namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents a coupon service client.
    /// </summary>
    public class CouponServiceClient : ServiceClient<ICouponManager>, ICouponManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CouponServiceClient"/> class.
        /// </summary>
        [InjectionConstructor]
        public CouponServiceClient()
            : base("Commerce/CouponService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CouponServiceClient"/> class.
        /// </summary>
        /// <param name="authenticationToken">Authentication token issued by provider</param>
        public CouponServiceClient(string authenticationToken)
            : base("Commerce/CouponService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This function adds a new coupon.
        /// </summary>
        /// <param name="couponData">CouponData object with coupon configuration</param>
        /// <returns>Returns CouponData object representing the new coupon</returns>
        public CouponData Add(CouponData couponData)
        {
            try
            {
                // The coupon returned by the service is captured before the finally block closes
                // the connection.
                return this.ServiceInstance.Add(couponData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Check if a coupon has already been applied to the given object
        /// If not, set the coupon to object only when the operation is Add
        /// If the operation is Update, set isActive flag
        /// </summary>
        /// <param name="couponEntryData">Value to coupon data</param>
        public void AddCouponToObject(CouponEntryData couponEntryData)
        {
            try
            {
                // The remote side decides between adding the coupon and updating its active flag;
                // this client only forwards the data.
                this.ServiceInstance.AddCouponToObject(couponEntryData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The add/update/delete check
        /// </summary>
        /// <param name="couponId">Value to coupon id</param>
        /// <param name="couponEntryList">Value to coupon entry list</param>
        public void SaveCouponApplications(long couponId, List<CouponEntryData> couponEntryList)
        {
            try
            {
                // The whole list goes in one call, so the adds, updates and deletes for one coupon
                // share a single connection.
                this.ServiceInstance.SaveCouponApplications(couponId, couponEntryList);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates a coupon.
        /// </summary>
        /// <param name="couponData">CouponData object with coupon configuration</param>
        /// <returns>Returns CouponData object representing the updated coupon</returns>
        public CouponData Update(CouponData couponData)
        {
            try
            {
                return this.ServiceInstance.Update(couponData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function deletes an existing coupon.
        /// </summary>
        /// <param name="couponId">ID of the coupon to delete</param>
        public void Delete(long couponId)
        {
            try
            {
                this.ServiceInstance.Delete(couponId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The delete coupon applications.
        /// </summary>
        /// <param name="couponId">Value to coupon id</param>
        /// <param name="exclusionIdList">Value to exclusion id list</param>
        /// <param name="objectType">The object type.</param>
        public void DeleteCouponApplications(long couponId, IEnumerable<long> exclusionIdList, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                // The exclusion list is passed as an IEnumerable and is serialized for the remote
                // call, so a lazy sequence is enumerated at this point.
                this.ServiceInstance.DeleteCouponApplications(couponId, exclusionIdList, objectType);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function deactivate an existing coupon.
        /// </summary>
        /// <param name="couponId">ID of the coupon to deactivate</param>
        public void Deactivate(long couponId)
        {
            try
            {
                // Deactivating is a separate remote call from Delete, which removes the coupon.
                this.ServiceInstance.Deactivate(couponId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves an existing coupon.
        /// </summary>
        /// <param name="couponId">ID of the coupon to retrieve</param>
        /// <returns>Returns the selected coupon</returns>
        public CouponData GetItem(long couponId)
        {
            try
            {
                return this.ServiceInstance.GetItem(couponId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of coupons filtered by criteria.
        /// </summary>
        /// <param name="criteria">Criteria for filtering</param>
        /// <returns>Returns list of coupons</returns>
        public List<CouponData> GetList(CouponCriteria criteria)
        {
            try
            {
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The get list.
        /// </summary>
        /// <param name="criteria">Value to criteria</param>
        /// <returns>Returns the product list</returns>
        public List<ProductCouponEntryData> GetProductList(CouponEntryCriteria criteria)
        {
            try
            {
                // The product, catalog and taxonomy lists all take the same CouponEntryCriteria
                // but are fetched through different remote calls.
                return this.ServiceInstance.GetProductList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The get list.
        /// </summary>
        /// <param name="criteria">Value to criteria</param>
        /// <returns>Returns the catalog list</returns>
        public List<CouponEntryData> GetCatalogList(CouponEntryCriteria criteria)
        {
            try
            {
                return this.ServiceInstance.GetCatalogList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The get list.
        /// </summary>
        /// <param name="criteria">Value to criteria</param>
        /// <returns>Returns the taxonomy list</returns>
        public List<CouponEntryData> GetTaxonomyList(CouponEntryCriteria criteria)
        {
            try
            {
                return this.ServiceInstance.GetTaxonomyList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function is called when a coupon is applied to get the coupon ID associated with a code.
        /// </summary>
        /// <param name="couponCode">Code string</param>
        /// <returns>ID of the coupon</returns>
        public long GetCouponId(string couponCode)
        {
            try
            {
                // The code string is forwarded as it is; how the service reports an unknown code
                // is decided remotely.
                return this.ServiceInstance.GetCouponId(couponCode);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This method validates a coupon.
        /// </summary>
        /// <param name="couponId">The coupon ID of the coupon to validate</param>
        /// <returns>True if valid, false if not</returns>
        public bool Validate(long couponId)
        {
            try
            {
                // Overloads are chosen by argument count: this one checks the coupon alone, and
                // the next one checks it against a product.
                return this.ServiceInstance.Validate(couponId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This method validates a coupon.
        /// </summary>
        /// <param name="couponId">The coupon ID of the coupon to validate.</param>
        /// <param name="productId">The product ID.</param>
        /// <returns>True if valid, false if not.</returns>
        public bool Validate(long couponId, long productId)
        {
            try
            {
                return this.ServiceInstance.Validate(couponId, productId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The is coupon applied to object.
        /// </summary>
        /// <param name="couponId">Value to coupon id</param>
        /// <param name="objectId">Value to object id</param>
        /// <param name="objectType">The object type.</param>
        /// <returns>Returns true or false</returns>
        public bool IsCouponAppliedToObject(long couponId, long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                // The object type tells the service what kind of thing objectId refers to, so the
                // same ID can mean different objects.
                return this.ServiceInstance.IsCouponAppliedToObject(couponId, objectId, objectType);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This method identifies if coupon is associated with any orders.
        /// </summary>
        /// <param name="couponId">ID of the coupon.</param>
        /// <returns>A flag true to indicate the coupon is being used for an order else false.</returns>
        public bool IsCouponUsedForOrder(long couponId)
        {
            try
            {
                // The order, basket and subscription checks are separate calls, each on its own
                // short-lived connection.
                return this.ServiceInstance.IsCouponUsedForOrder(couponId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This method identifies if coupon is associated with any baskets.
        /// </summary>
        /// <param name="couponId">ID of the coupon</param>
        /// <returns>A flag true to indicate the coupon is being used for an basket else false.</returns>
        public bool IsCouponUsedForBasket(long couponId)
        {
            try
            {
                return this.ServiceInstance.IsCouponUsedForBasket(couponId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This method identifies if coupon is associated with any subscriptions.
        /// </summary>
        /// <param name="couponId">ID of the coupon.</param>
        /// <returns>A flag true to indicate the coupon is associated with a subscription, the subscription is active and coupon has a
        /// frequency of repeat or repeat until expires. False to indicate the coupon is not being used
        /// with an active subscription or the coupon frequency is Next only.</returns>
        public bool IsCouponApplicabletoSubscriptions(long couponId)
        {
            try
            {
                // The service applies the subscription and frequency conditions; this client only
                // forwards the coupon ID.
                return this.ServiceInstance.IsCouponApplicabletoSubscriptions(couponId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit implementation that forwards to the base class property, so ICmsObject callers
        /// and the base class share one value.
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
