/*
 * Gives callers one entry point for coupon work: creating, updating, deleting and deactivating
 * coupons, linking them to objects, listing the products, catalogs and taxonomies they apply to,
 * and checking validity and usage. Each manager method first tests IsCommerceEnabled, and only
 * when it is true forwards its arguments unchanged to the coupon service. When commerce is
 * disabled the service is never touched and the method returns a default: null for data and lists,
 * 0 for GetCouponId, false for every boolean check, and nothing for void methods. A service
 * exception is logged through EkException.LogException and then rethrown, so callers still receive
 * it. The service object is built lazily once per CouponManager instance and reused by every later
 * call.
 */
using System;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Common;
using System.Collections.Generic;
namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// API to get Cart Coupon related info
    /// </summary>
    public class CouponManager : CmsApi<CouponManager>
    {
        #region Private Members

        /// <summary>
        /// Holds the coupon service for this instance; it stays null until CouponService is first
        /// read and is then reused by every method.
        /// </summary>
        ICouponManager _couponService;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public CouponManager()
            : base()
        { }

        /// <summary>
        /// Creates an CouponManager with a differnt mode aside for the ContentAPI.Current
        /// </summary>
        /// <param name="mode"></param>
        public CouponManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets a Interface of CouponService.
        /// </summary>
        protected ICouponManager CouponService
        {
            get
            {
                // The factory runs only on first access and receives this instance's
                // RequestInformation; if it returns null, the next access calls the factory again.
                if (_couponService == null)
                {
                    _couponService = ObjectFactory.GetCouponManager(this.RequestInformation);
                }
                return _couponService;
            }
        }
        #endregion

        #region Manager Methods

        /// <summary>
        /// Adds a coupon.
        /// </summary>
        /// <param name="couponData">Data of the coupon to be added.</param>
        /// <returns>The added coupon.</returns>
        public CouponData Add(CouponData couponData)
        {
            // Starts as null so that, with commerce disabled, the caller gets null instead of a
            // created coupon.
            CouponData responseData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    // Whatever the service returns is passed back as is; this layer adds no checks
                    // on couponData.
                    responseData = this.CouponService.Add(couponData);
                }
                return responseData;
            }
            catch (Exception ex)
            {
                // Logging happens here, and the bare throw then rethrows the same exception with
                // its original stack trace, so callers can still catch the service's own exception
                // types.
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Adds the coupon to object
        /// </summary>
        /// <param name="couponEntryData">Coupon Data</param>
        public void AddCouponToObject(CouponEntryData couponEntryData)
        {
            try
            {
                // With commerce disabled this void method returns without doing anything, so the
                // caller gets no sign that no coupon entry was stored.
                if (IsCommerceEnabled)
                {
                    CouponService.AddCouponToObject(couponEntryData);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Forwards the coupon id and the entry list together; the list is passed through without a
        /// null or empty check, so the service decides what those cases mean.
        /// </summary>
        public void SaveCouponApplications(long couponId, List<CouponEntryData> couponEntryList)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CouponService.SaveCouponApplications(couponId, couponEntryList);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a Coupon.
        /// </summary>
        /// <param name="couponData">Data of the Coupon to be updated.</param>
        /// <returns>The updated Coupon.</returns>
        public CouponData Update(CouponData couponData)
        {
            CouponData responseData = null;
            try
            {
                // Same guard as Add: a disabled commerce setting turns the update into a no-op
                // that returns null.
                if (IsCommerceEnabled)
                {
                    responseData = CouponService.Update(couponData);
                }
                return responseData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a coupon.
        /// </summary>
        /// <param name="couponId">"Id of the coupon to be deleted."</param>
        public void Delete(long couponId)
        {
            try
            {
                // With commerce disabled nothing is deleted and no exception is raised.
                if (IsCommerceEnabled)
                {
                    CouponService.Delete(couponId);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The exclusion ids and object type go straight to the service; this method does not
        /// filter them or check them against couponId.
        /// </summary>
        public void DeleteCouponApplications(long couponId, IEnumerable<long> exclusionIdList, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CouponService.DeleteCouponApplications(couponId, exclusionIdList, objectType);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deactivate a coupon.
        /// </summary>
        public void Deactivate(long couponId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    // Deactivate is a separate service call from Delete; this layer does not
                    // decide how the two differ.
                    CouponService.Deactivate(couponId);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetch Coupon Entity Details
        /// </summary>
        /// <param name="couponId">Id of the Coupon</param>
        /// <returns>Coupon object with data</returns>
        public CouponData GetItem(long couponId)
        {
            // A null result can mean either that commerce is disabled or that the service itself
            // returned null, and the caller cannot tell which from the return value.
            CouponData responseData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    responseData = CouponService.GetItem(couponId);
                }
                return responseData; 
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a List of Coupons
        /// </summary>
        /// <param name="criteria">Criteria of Coupons</param> 
        /// <returns>List of Coupons</returns>
        public List<CouponData> GetList(CouponCriteria criteria)
        {
            // When commerce is disabled this returns null rather than an empty list, so a caller
            // looping over the result must check for null first.
            List<CouponData> responseData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    responseData = CouponService.GetList(criteria);
                }
                return responseData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a List of Products Coupon Entity Details
        /// </summary>
        /// <param name="criteria">criteria</param>
        /// <returns>List of Product Coupon Details</returns>
        public List<ProductCouponEntryData> GetProductList(CouponEntryCriteria criteria)
        {
            // Product entries come back as ProductCouponEntryData, while the catalog and taxonomy
            // lists below use CouponEntryData.
            List<ProductCouponEntryData> couponEntryData = null; 
            try
            {
                if (IsCommerceEnabled)
                {
                    couponEntryData = CouponService.GetProductList(criteria);
                }
                return couponEntryData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a List of Catalogs Coupon Entity Details
        /// </summary>
        /// <param name="criteria">criteria</param>
        /// <returns>List of Catalog Coupon Details</returns>
        public List<CouponEntryData> GetCatalogList(CouponEntryCriteria criteria)
        {
            // Same pattern as GetProductList: null when commerce is disabled, otherwise the
            // service's catalog entries for the criteria.
            List<CouponEntryData> couponEntryData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    couponEntryData = CouponService.GetCatalogList(criteria);
                }
                return couponEntryData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a List of Taxonomies Coupon Entity Details
        /// </summary>
        /// <param name="criteria">criteria</param>
        /// <returns>List of Taxonomy Coupon Details</returns>
        public List<CouponEntryData> GetTaxonomyList(CouponEntryCriteria criteria)
        {
            // Taxonomy entries follow the same pattern and return null when commerce is disabled.
            List<CouponEntryData> couponEntryData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    couponEntryData = CouponService.GetTaxonomyList(criteria);
                }
                return couponEntryData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public long GetCouponId(string couponCode)
        {
            // Defaults to 0, so with commerce disabled GetCouponId("any code") returns 0 without a
            // lookup; callers that treat 0 as "no such coupon" get that answer here too.
            long couponId = 0;
            try
            {
                if (IsCommerceEnabled)
                {
                    // The code string is passed unchanged, so any trimming or case handling is
                    // left to the service.
                    couponId = CouponService.GetCouponId(couponCode);
                }
                return couponId;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Validate Coupon
        /// </summary>
        public bool Validate(long couponId)
        {
            // Defaults to false, so with commerce disabled every coupon reports as invalid.
            bool retVal = false;
            try
            {
                if (IsCommerceEnabled)
                {
                    retVal = CouponService.Validate(couponId);
                }
                return retVal;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Validate Coupon
        /// </summary>
        public bool Validate(long couponId, long productId)
        {
            // This overload adds the product id and calls the service's two-argument Validate; it
            // has the same false default when commerce is disabled.
            bool retVal = false;
            try
            {
                if (IsCommerceEnabled)
                {
                    retVal = CouponService.Validate(couponId, productId);
                }
                return retVal;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// To check whether a Coupon is already applied
        /// </summary>
        public bool IsCouponAppliedToObject(long couponId, long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            // False when commerce is disabled, which reads as "not applied" even if an entry
            // exists.
            bool retVal = false;
            try
            {
                if (IsCommerceEnabled)
                {
                    retVal = CouponService.IsCouponAppliedToObject(couponId, objectId, objectType);
                }
                return retVal;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public bool IsCouponUsedForOrder(long couponId)
        {
            // Defaults to false, so with commerce disabled a coupon always looks unused by orders.
            bool retVal = false;
            try
            {
                if (IsCommerceEnabled)
                {
                    retVal = CouponService.IsCouponUsedForOrder(couponId);
                }
                return retVal;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public bool IsCouponUsedForBasket(long couponId)
        {
            // Same false default for baskets: with commerce disabled the basket check always
            // reports the coupon as unused.
            bool retVal = false;
            try
            {
                if (IsCommerceEnabled)
                {
                    retVal = CouponService.IsCouponUsedForBasket(couponId);
                }
                return retVal;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        public bool IsCouponApplicabletoSubscriptions(long couponId)
        {
            // With commerce disabled this reports the coupon as not applicable to subscriptions,
            // whatever the stored data says.
            bool retVal = false;
            try
            {
                if (IsCommerceEnabled)
                {
                    retVal = CouponService.IsCouponApplicabletoSubscriptions(couponId);
                }
                return retVal;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion
    }
}
