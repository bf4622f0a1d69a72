namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;

    using Jallavik.Cms;
    using Jallavik.Cms.Commerce.Data;
    using Jallavik.Cms.Common;

    using Jallavik.Cms.Content;

    using Microsoft.Practices.EnterpriseLibrary.Validation;
    /// <summary>
    /// This object represents a coupon.
    /// </summary>
    public class Coupon : CommerceBaseObject, ICoupon, ICouponManager
    {
        #region Members

        /// <summary>
        /// Created lazily by CouponDal and reused for the life of this object.
        /// </summary>
        protected CouponDal CouponDalDalInstance;
        #endregion

        #region Constructor

        public Coupon()
        {
        }
        public Coupon(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }
        #endregion

        #region Properties

        internal CouponDal CouponDal
        {
            get
            {
                // A Coupon built with the parameterless constructor throws here on the first data
                // access.
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }
                if (CouponDalDalInstance == null)
                {
                    this.CouponDalDalInstance = new CouponDal(this.RequestInformation);
                }
                return CouponDalDalInstance;
            }
        }
        #endregion

        #region ICoupon Methods

        /// <summary>
        /// Method that adds an Coupon.
        /// </summary>
        public CouponData Add(CouponData couponData)
        {
            // The permission check runs before validation, so an unauthorised caller gets the role
            // error even for invalid data.
            if (!CouponSecurity.CanAdd(couponData, RequestInformation))
            {
                throw new CmsException(MessageRef.GetMessage("err not role commerce-admin"));
            }

            ValidationResults results = couponData.Validate();
            if (!results.IsValid)
            {
                EkException.ThrowException(new CmsException(EkFunctions.GetAllValidationMessages(results), results));
            }

            // The new id from the data layer is written back onto the same object that is
            // returned.
            couponData.Id = this.CouponDal.Add(couponData);
            return couponData;
        }

        /// <summary>
        /// Method that updates an Coupon.
        /// </summary>
        public CouponData Update(CouponData couponData)
        {
            if (!CouponSecurity.CanUpdate(couponData, RequestInformation))
            {
                throw new CmsException(MessageRef.GetMessage("err not role commerce-admin"));
            }
            ValidationResults results = couponData.Validate();
            if (!results.IsValid)
            {
                EkException.ThrowException(new CmsException(EkFunctions.GetAllValidationMessages(results), results));
            }
            this.CouponDal.Update(couponData);
            return couponData;
        }

        /// <summary>
        /// Method that Deletes an Coupon.
        /// </summary>
        public void Delete(long couponId)
        {
            Delete(couponId, false);
        }

        /// <summary>
        /// Method that Deletes an Coupon.
        /// </summary>
        public void Delete(long couponId, bool force)
        {
            // Without force the data layer decides whether a coupon still in use may be deleted.
            if (!CouponSecurity.CanDelete(couponId, RequestInformation))
            {
                throw new CmsException(MessageRef.GetMessage("err not role commerce-admin"));
            }
            this.CouponDal.Delete(couponId, force);
        }

        /// <summary>
        /// Deactivates a coupon.
        /// </summary>
        /// <param name="couponId">Unique Coupon Identifier</param>
        public void Deactivate(long couponId)
        {
            // Deactivation needs the same delete permission as Delete.
            if (!CouponSecurity.CanDelete(couponId, RequestInformation)) 
            {
                throw new CmsException(MessageRef.GetMessage("err not role commerce-admin"));
            }
            this.CouponDal.Deactivate(couponId);
        }

        public CouponData GetItem(long couponId)
        {
            return GetItem(couponId, false);
        }
        /// <summary>
        /// Gets an item containing the specified Id
        /// </summary>
        /// <param name="couponId">Unique Coupon Identifier</param>
        /// <returns>Specified Coupon Data</returns>
        private CouponData GetItem(long couponId, bool ovrride)
        {
            Criteria<CouponProperty> criteria = new Criteria<CouponProperty>();
            criteria.AddFilter(CouponProperty.Id, CriteriaFilterOperator.EqualTo, couponId);
            List<CouponData> coupons = GetList(criteria);
            return (coupons.Count > 0) ? coupons[0] : null;
        }

        /// <summary>
        /// Get Coupon Id by given coupon code
        /// </summary>
        /// <param name="couponCode">Coupon code</param>
        /// <returns>Coupon Id</returns>
        public long GetCouponId(string couponCode)
        {            
            Criteria<CouponProperty> criteria = new Criteria<CouponProperty>();
            criteria.AddFilter(CouponProperty.Code, CriteriaFilterOperator.EqualTo, couponCode);
            List<CouponData> coupons = GetList(criteria);
            // Returns 0 when no coupon has the code; if several match, the first one's id is used.
            return (coupons.Count > 0) ? coupons[0].Id : 0;
        }
        /// <summary>
        /// Method returning Coupon items based on the criteria provided
        /// </summary>
        /// <param name="criteria">Criteria to filter the query.</param>
        public List<CouponData> GetList(Criteria<CouponProperty> criteria)
        {
            return this.CouponDal.GetCouponList(criteria);
        }

        /// <summary>
        /// Method returning Coupon Entry items based to products based on the criteria provided
        /// </summary>
        /// <param name="criteria">Criteria to filter the query.</param>
        public List<ProductCouponEntryData> GetProductList(Criteria<CouponEntryProperty> criteria)
        {
            return this.CouponDal.GetCouponEntryList<ProductCouponEntryData>(criteria, EkEnumeration.CMSObjectTypes.Product);
        }

        /// <summary>
        /// Method returning Coupon Entry items based to catalog entries based on the criteria provided
        /// </summary>
        /// <param name="criteria">Criteria to filter the query.</param>
        public List<CouponEntryData> GetCatalogList(Criteria<CouponEntryProperty> criteria)
        {
            return this.CouponDal.GetCouponEntryList<CouponEntryData>(criteria, EkEnumeration.CMSObjectTypes.CatalogEntry);
        }

        /// <summary>
        /// Method returning Coupon Entry items based to taxonomies based on the criteria provided
        /// </summary>
        /// <param name="criteria">Criteria to filter the query.</param>
        public List<CouponEntryData> GetTaxonomyList(Criteria<CouponEntryProperty> criteria)
        {
            return this.CouponDal.GetCouponEntryList<CouponEntryData>(criteria, EkEnumeration.CMSObjectTypes.Taxonomy);
        }

        /// <summary>
        /// Related the CouponEntry to the Promotion (Catalog, Product or Catalog Id)
        /// </summary>
        /// <param name="couponEntryData">Coupon Entry Data object.</param>
        public void AddCouponToObject(CouponEntryData couponEntryData)
        {
            this.CouponDal.AddCouponToObject(couponEntryData);
        }

        /// <summary>
        /// Method verifies the coupon is still valid,  
        /// We do not check if the coupon is used for basket or order, since they might need to using the coupon multiple times.
        /// </summary>
        /// <param name="couponId">Unique Coupon Identifier</param>
        public bool ValidateCoupon(long couponId)
        {
            // Passing -1 as the product id asks for validation without a specific product.
            return ValidateCoupon(couponId, -1);
        }

        /// <summary>
        /// Method verifies the coupon is still valid for a product
        /// We do not check if the coupon is used for basket or order, since they might need to using the coupon multiple times.
        /// </summary>
        /// <param name="couponId">Unique Coupon Identifier</param>
        public bool ValidateCoupon(long couponId, long productId)
        {
            // Returns false when the coupon id does not exist.
            CouponData coupon = GetItem(couponId, true);
            if (coupon == null)
            {
                return false;
            }
            // For coupons with currency type, need to check the currency type is the same with global setting if it's fixed amount.
            if (coupon.DiscountType == EkEnumeration.CouponDiscountType.FixedAmount
                && coupon.CurrencyId != this.RequestInformation.CommerceSettings.CurrencyId)
            {
                return false;
            }
            return this.CouponDal.ValidateCoupon(couponId, productId);
        }

        /// <summary>
        /// Tells if this coupon is applied specifically to the object
        /// </summary>
        public bool IsCouponAppliedToObject(long couponId, long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            return this.CouponDal.IsCouponAppliedToObject(couponId, objectId, objectType);
        }

        /// <summary>
        /// Save all the coupon applications for the certain coupon
        /// </summary>
        public void SaveCouponApplications(long couponId, List<CouponEntryData> couponEntryList)
        {
            // An object listed both as included and excluded keeps only the exclusion, for example
            // included and excluded product 5 leave just the excluded entry. The list passed in is
            // changed in place.
            for (int i = 0; i < couponEntryList.Count; i++)
            {
                CouponEntryData entry = couponEntryList[i];
                if (entry.IsIncluded && couponEntryList.Find(match => match.ObjectId == entry.ObjectId && match.ObjectType == entry.ObjectType && !match.IsIncluded) != default(CouponEntryData))
                {
                    // The index is stepped back so the item that moved into this slot is still
                    // checked.
                    couponEntryList.RemoveAt(i--);
                }
            }

            this.CouponDal.SaveCouponApplications(couponId, couponEntryList);
        }
        
        /// <summary>
        /// Delete all the coupon applications for the certain coupon
        /// </summary>
        public void DeleteCouponApplications(long couponId, IEnumerable<long> exclusionIdList, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                // The coupon must exist before its applications are removed; any failure is logged
                // and rethrown.
                if (GetItem(couponId) == null)
                {
                    throw new CmsException("Invalid coupon Id");
                }                
                this.CouponDal.DeleteCouponApplications(couponId, exclusionIdList, objectType);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        
        /// <summary>
        /// Apply Single Coupon To basket
        /// </summary>
        public void ApplyCouponToBasket(long couponId, long basketId)
        {
            List<CouponData> existCoupons = GetCouponsAppliedToBasket(basketId);
            // Applying a coupon already on the basket does nothing, so repeated calls are
            // harmless.
            if (existCoupons.Exists(match => match.Id == couponId))
            {
                return; // not need to apply coupon again.
            }
            CouponData coupon = GetItem(couponId, true);
            // A non-combinable coupon can only be added to a basket with no coupons on it.
            if (!coupon.IsCombinable && existCoupons.Count > 0)
            {
                ValidationResults results = new ValidationResults();
                // Percentage values are stored as whole numbers, so 15 is shown as 15% after
                // scaling by 0.01.
                results.AddResult(new ValidationResult(string.Format(Errors.Coupon_CannotCombine, coupon.Code, (coupon.DiscountType == EkEnumeration.CouponDiscountType.FixedAmount ? EkFunctions.FormatCurrency(coupon.DiscountValue, RequestInformation.CommerceSettings.CurrencyCultureCode) : EkFunctions.FormatPercent(0.01M * coupon.DiscountValue, RequestInformation.CommerceSettings.CurrencyCultureCode))), this, "", "", null));
                throw new CmsException(string.Format(Errors.Coupon_CannotCombine, coupon.Code, (coupon.DiscountType == EkEnumeration.CouponDiscountType.FixedAmount ? EkFunctions.FormatCurrency(coupon.DiscountValue, RequestInformation.CommerceSettings.CurrencyCultureCode) : EkFunctions.FormatPercent(0.01M * coupon.DiscountValue, RequestInformation.CommerceSettings.CurrencyCultureCode))), results);
            }
            // A non-combinable coupon already on the basket also blocks any further coupon.
            foreach (CouponData nonCombineCoupon in existCoupons)
            {
                if (!nonCombineCoupon.IsCombinable)
                {
                    ValidationResults results = new ValidationResults();
                    results.AddResult(new ValidationResult(string.Format(Errors.Coupon_CannotCombine, nonCombineCoupon.Code, (nonCombineCoupon.DiscountType == EkEnumeration.CouponDiscountType.FixedAmount ? EkFunctions.FormatCurrency(nonCombineCoupon.DiscountValue, RequestInformation.CommerceSettings.CurrencyCultureCode) : EkFunctions.FormatPercent(0.01M * nonCombineCoupon.DiscountValue, RequestInformation.CommerceSettings.CurrencyCultureCode))), this, "", "", null));
                    throw new CmsException(string.Format(Errors.Coupon_CannotCombine, nonCombineCoupon.Code, (nonCombineCoupon.DiscountType == EkEnumeration.CouponDiscountType.FixedAmount ? EkFunctions.FormatCurrency(nonCombineCoupon.DiscountValue, RequestInformation.CommerceSettings.CurrencyCultureCode) : EkFunctions.FormatPercent(0.01M * nonCombineCoupon.DiscountValue, RequestInformation.CommerceSettings.CurrencyCultureCode))), results);
                }
            }
            // For coupons with currency type, need to check the currency type is the same with global setting if it's fixed amount.
            if (coupon.DiscountType == EkEnumeration.CouponDiscountType.FixedAmount 
                && coupon.CurrencyId != this.RequestInformation.CommerceSettings.CurrencyId)
            {
                ValidationResults results = new ValidationResults();
                results.AddResult(new ValidationResult(Errors.Basket_CouponInvalidCurrency, "", "", "", null));
                EkException.ThrowException(new CmsException(Errors.Basket_CouponIsInvalid, results));
            }
             
            try
            {
                this.CouponDal.ApplyCouponToBasket(couponId, basketId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Remove Single Coupon from the Basket
        /// </summary>
        public void RemoveCouponFromBasket(long couponId, long basketId)
        {
            RemoveCouponFromBasket(couponId, basketId, null);
        }

        /// <summary>
        /// Remove Single Coupon from the Basket
        /// </summary>
        public void RemoveCouponFromBasket(long couponId, long basketId, IDbTransaction transaction)
        {
            try
            {
                this.CouponDal.RemoveCouponFromBasket(couponId, basketId, transaction);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Query Coupons that are applied to the basket
        /// </summary>
        public List<CouponData> GetCouponsAppliedToBasket(long basketId)
        {
            return CouponDal.GetCouponsAppliedToBasket(basketId);
        }

        /// <summary>
        /// Query Coupons that are applied to the order
        /// </summary>
        public List<CouponData> GetCouponsAppliedToOrder(long orderId)
        {
            return CouponDal.GetCouponsAppliedToOrder(orderId);
        }

        /// <summary>
        /// Apply Coupon to Order
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode]
        public void ApplyCouponToOrder(long couponId, long orderId)
        {
            ApplyCouponToOrder(couponId, orderId, null);
        }

        /// <summary>
        /// Apply Coupon to Order
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode]
        public void ApplyCouponToOrder(long couponId, long orderId, IDbTransaction transaction)
        {
            try
            {
                // Applying a coupon already on the order does nothing; the caller's transaction is
                // passed on only for the insert.
                if (GetCouponsAppliedToOrder(orderId).Exists(match => match.Id == couponId))
                {
                    return; // not need to apply again.
                }
                this.CouponDal.ApplyCouponToOrder(couponId, orderId, transaction);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns true if the order is using this coupon.
        /// </summary>
        public bool IsCouponUsedForOrder(long couponId)
        {
            return this.CouponDal.IsCouponUsedForOrder(couponId);
        }

        /// <summary>
        /// Returns true if the basket is using this coupon.
        /// </summary>
        public bool IsCouponUsedForBasket(long couponId)
        {
            return this.CouponDal.IsCouponUsedForBasket(couponId);
        }

        /// <summary>
        /// Returns true if the subscription is using this coupon
        /// </summary>
        public bool IsCouponApplicabletoSubscriptions(long couponId)
        {
            return this.CouponDal.IsCouponApplicabletoSubscriptions(couponId);
        }
        #endregion

        #region Interface Methods

        public bool Validate(long couponId)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                return ValidateCoupon(couponId);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public bool Validate(long couponId, long productId)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                return ValidateCoupon(couponId, productId);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public List<CouponData> GetList(CouponCriteria criteria)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                // Relies on an explicit conversion from CouponCriteria to the generic criteria
                // type.
                Criteria<CouponProperty> criteriaExpression = (Criteria<CouponProperty>)criteria;
                return GetList(criteriaExpression);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public List<ProductCouponEntryData> GetProductList(CouponEntryCriteria criteria)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                Criteria<CouponEntryProperty> criteriaExpression = (Criteria<CouponEntryProperty>)criteria;
                return GetProductList(criteriaExpression);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public List<CouponEntryData> GetCatalogList(CouponEntryCriteria criteria)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                Criteria<CouponEntryProperty> criteriaExpression = (Criteria<CouponEntryProperty>)criteria;
                return GetCatalogList(criteriaExpression);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public List<CouponEntryData> GetTaxonomyList(CouponEntryCriteria criteria)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                Criteria<CouponEntryProperty> criteriaExpression = (Criteria<CouponEntryProperty>)criteria;
                return GetTaxonomyList(criteriaExpression);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }
        #endregion
    }
}
