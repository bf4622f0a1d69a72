using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Data.Common;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using System.Data.SqlClient;
using Jallavik.Cms.BusinessObjects;
using Jallavik.Cms;
using Microsoft.Practices.EnterpriseLibrary.Validation;




namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents a means of managing <see cref="Jallavik.Cms.Commerce.TaxRateData"/> objects and their collections.
    /// </summary>
    public class Tax : CommerceBaseObject, ITaxRate, ICmsObject, ITaxRateManager
    {

        #region Constructors

        /// <summary>
        /// Creates an empty instance.
        /// </summary>
        public Tax()
        {
        }

        /// <summary>
        /// Creates an instance with the specified information.
        /// </summary>
        /// <param name="requestInformation">The information used to communicate with the framework.</param>
        public Tax(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Created on first use of the TaxDal property and then reused for the life of this object.
        /// </summary>
        private TaxDal _taxDalInstance = null;
        internal TaxDal TaxDal
        {
            get
            {
                // Checked on every access, so a Tax built with the empty constructor fails here
                // unless RequestInformation is set by some other means.
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (this._taxDalInstance == null)
                {
                    this._taxDalInstance = new TaxDal(this.RequestInformation);
                }

                return this._taxDalInstance;
            }
        }

        #endregion

        #region Public

        #region ITaxRateManager

        #region Add

        /// <summary>
        /// Adds a tax rate.
        /// </summary>
        /// <param name="taxRateData">The tax rate data to add.</param>
        /// <returns>The added tax rate.</returns>
        public virtual TaxRateData Add(TaxRateData taxRateData)
        {
            // The permission check runs before any lookup, so a caller without rights gets no
            // database work done on its behalf.
            this.CheckUserPermission(0);
            //Postal code is a special case. Instead of storing the postal code as numeric, we store it as free-form text,
            //so to prevent duplicate rows in the database, we'll load the postal code row here if this is a postal code
            //data and resolve the TypeItemId from the postal code table.
            PostalCodeTaxRateData postalCodeRateData = taxRateData as PostalCodeTaxRateData;

            // Only postal code rates get their TypeItemId replaced; country and region rates keep
            // the TypeItemId the caller supplied.
            if (postalCodeRateData != null)
            {
                taxRateData.TypeItemId = this.TaxDal.GetPostalCodeId(postalCodeRateData.PostalCode, postalCodeRateData.RegionId);
            }

            // A rate is a duplicate when type, item and class all match, so the same postal code
            // may carry one rate per tax class.
            if (GetItem(taxRateData.TypeId, taxRateData.TypeItemId, taxRateData.TaxClassId) != null)
            {
                ValidationResults results = new ValidationResults();
                results.AddResult(new ValidationResult(Errors.TaxRate_AlreadyExists, taxRateData, "", "", null));
                // The duplicate is reported as a validation result inside the exception, so
                // callers can show the message next to the rate that clashed.
                throw new CmsException(Errors.TaxClass_ErrorSaving, results);
            }

            // Save returns the stored ID, and the caller's object is updated in place and handed
            // back.
            taxRateData.Id = this.TaxDal.Save(taxRateData);
            return taxRateData;
        }

        #endregion

        #region Update

        /// <summary>
        /// Updates a tax rate.
        /// </summary>
        /// <param name="taxRateData">The tax rate data to update.</param>
        /// <returns>The updated tax rate</returns>
        public virtual TaxRateData Update(TaxRateData taxRateData)
        {
            this.CheckUserPermission(0);

            //Postal code is a special case. Instead of storing the postal code as numeric, we store it as free-form text,
            //so to prevent duplicate rows in the database, we'll load the postal code row here if this is a postal code
            //data and resolve the TypeItemId from the postal code table.
            PostalCodeTaxRateData postalCodeRateData = taxRateData as PostalCodeTaxRateData;

            // The postal code is resolved to its ID before the lookup below, so the lookup matches
            // on the same TypeItemId that Save will write.
            if (postalCodeRateData != null)
            {
                taxRateData.TypeItemId = this.TaxDal.GetPostalCodeId(postalCodeRateData.PostalCode, postalCodeRateData.RegionId);
            }

            //If the ID is not populated, we need to load it from the table to ensure a primary key violation does not occur (bug 122260).
            if (taxRateData.Id == 0)
            {
                // The match is on type, item and class. If nothing is found, Id stays 0 and the
                // Save below is given an ID of 0.
                TaxRateData existingRate = GetItem(taxRateData.TypeId, taxRateData.TypeItemId, taxRateData.TaxClassId);

                if (existingRate != null)
                {
                    taxRateData.Id = existingRate.Id;
                }
            }

            taxRateData.Id = this.TaxDal.Save(taxRateData);
            return taxRateData;
        }

        #endregion

        #region Delete

        /// <summary>
        /// Deletes the specified tax rate.
        /// </summary>
        /// <param name="id">The ID of the tax rate to delete.</param>
        public virtual void Delete(long id)
        {
            this.CheckUserPermission(0);
            this.TaxDal.Delete(id);
        }

        /// <summary>
        /// Deletes all tax rates for the specified region ID.
        /// </summary>
        /// <param name="regionId">The ID of the region to use in identifying tax rates to delete.</param>
        public virtual void DeleteByRegion(long regionId)
        {
            this.CheckUserPermission(0);
            // This removes every rate tied to the region in one call, with one permission check
            // for the whole batch.
            this.TaxDal.DeleteByRegion(regionId);
        }

        /// <summary>
        /// Deletes all tax rates for the specified country ID.
        /// </summary>
        /// <param name="countryId">The ID of the country to use in identifying tax rates to delete.</param>
        public virtual void DeleteByCountry(int countryId)
        {
            this.CheckUserPermission(0);
            this.TaxDal.DeleteByCountry(countryId);
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Gets a specific tax rate.
        /// </summary>
        /// <param name="taxRateId">The ID of the tax rate to retrieve.</param>
        /// <returns>The tax rate.</returns>
        public virtual TaxRateData GetItem(long taxRateId)
        {
            return GetRate<TaxRateData>(taxRateId);
        }

        /// <summary>
        /// Gets a specific tax rate.
        /// </summary>
        /// <param name="taxTypeId">The ID of the tax rate type to use in identifying the tax rate to retrieve.</param>
        /// <param name="typeItemId">The ID of the tax rate item to use in identifying the tax rate to retrieve.</param>
        /// <returns>The tax rate.</returns>
        public virtual TaxRateData GetItem(long taxTypeId, long typeItemId)
        {
            return GetRate<TaxRateData>(taxTypeId, typeItemId);
        }

        /// <summary>
        /// Gets a specific tax rate.
        /// </summary>
        /// <param name="taxTypeId">The ID of the tax rate type to use in identifying the tax rate to retrieve.</param>
        /// <param name="typeItemId">The ID of the tax rate item to use in identifying the tax rate to retrieve.</param>
        /// <param name="taxClassId">The ID of the tax rate class to use in identifying the tax rate to retrieve.</param>
        /// <returns>The tax rate.</returns>
        public virtual TaxRateData GetItem(long taxTypeId, long typeItemId, long taxClassId)
        {
            return GetRate<TaxRateData>(taxTypeId, typeItemId, taxClassId);
        }

        #endregion

        #region GetList

        /// <summary>
        /// Gets a list of tax rates.
        /// </summary>
        /// <param name="criteria">Filters and sorts the list.</param>
        /// <returns>The list of tax rates.</returns>
        public virtual List<TaxRateData> GetList(Criteria<TaxRateProperty> criteria)
        {
            return GetRateList<TaxRateData>(criteria);
        }

        /// <summary>
        /// Gets a list of tax rates.
        /// </summary>
        /// <param name="taxTypeId">The ID of the tax rate type to use in identifying the tax rates to retrieve.</param>
        /// <param name="criteria">Filters and sorts the list.</param>
        /// <returns>The list of tax rates.</returns>
        public virtual List<TaxRateData> GetList(long taxTypeId, Criteria<TaxRateProperty> criteria)
        {
            // The filter is added to the caller's criteria object, so reusing that object later
            // keeps the TaxTypeId filter.
            criteria.Filters.Add(new CriteriaFilter<TaxRateProperty>(TaxRateProperty.TaxTypeId, CriteriaFilterOperator.EqualTo, taxTypeId));

            return GetRateList<TaxRateData>(criteria);
        }

        #endregion

        #region GetApplicableTaxRateList, GetApplicableTaxRate

        /// <summary>
        /// Gets a list of TaxRates that should be used to calculate taxes, ordered by the tax type precedence.
        /// </summary>
        /// <param name="shipFromAddress">Address from which the taxable items are being shipped.</param>
        /// <param name="shipToAddress">Address to which the taxable items are being shipped.</param>
        /// <returns>A list of the applicable tax rates.</returns>
        public virtual List<TaxRateData> GetApplicableTaxRateList(AddressData shipFromAddress, AddressData shipToAddress)
        {
            // Tax types are ordered by precedence, highest first, so that each rate's type can be
            // looked up below.
            ITaxType taxTypeManager = ObjectFactory.GetTaxType();

            Criteria<TaxTypeProperty> criteria = new Criteria<TaxTypeProperty>(TaxTypeProperty.Precedence, EkEnumeration.OrderByDirection.Descending);
            List<TaxTypeData> taxTypeList = taxTypeManager.GetList(criteria);

            // Only the ship-to address decides which rates apply; shipFromAddress is accepted but
            // not used.
            List<TaxRateData> taxRates = TaxDal.GetApplicableTaxRateList(shipToAddress);
            Dictionary<long, TaxRateData> applicableTaxRates = new Dictionary<long, TaxRateData>();

            //Compare all applicable rates for each tax class. The tax class with the highest tax type
            //precedence will be the applicable tax rate.
            foreach (TaxRateData rate in taxRates)
            {
                // At most one rate is kept per tax class. For example, if a class has a country
                // rate and a postal code rate, only one of them reaches the result.
                if (applicableTaxRates.ContainsKey(rate.TaxClassId))
                {
                    TaxRateData existingRate = applicableTaxRates[rate.TaxClassId];

                    // Find returns null when a rate's TypeId has no matching tax type, and reading
                    // Precedence on that null would throw.
                    TaxTypeData existingRateType = taxTypeList.Find(delegate(TaxTypeData typeData)
                    {
                        return typeData.Id == existingRate.TypeId;
                    });

                    TaxTypeData newRateType = taxTypeList.Find(delegate(TaxTypeData typeData)
                    {
                        return typeData.Id == rate.TypeId;
                    });

                    //Our dictionary already contains a rate for this tax class, so let's check to see which rate should be used.
                    if (newRateType.Precedence < existingRateType.Precedence)
                    {
                        applicableTaxRates[rate.TaxClassId] = rate;
                    }
                }
                else
                {
                    applicableTaxRates.Add(rate.TaxClassId, rate);
                }
            }

            // The list follows the dictionary's order, not the precedence order the summary
            // mentions.
            return new List<TaxRateData>(applicableTaxRates.Values);
        }

        /// <summary>
        /// Gets the tax rate from the applicable tax rate list.
        /// </summary>
        /// <param name="shipFromAddress">Address from which the taxable items are being shipped.</param>
        /// <param name="shipToAddress">Address to which the taxable items are being shipped.</param>
        /// <param name="taxClassId">The ID of the tax class to use in identifying the tax rate to retrieve.</param>
        /// <returns>The tax rate to use.</returns>
        public virtual TaxRateData GetApplicableTaxRate(AddressData shipFromAddress, AddressData shipToAddress, long taxClassId)
        {
            // The whole applicable list is worked out on every call, so looking up several classes
            // this way repeats the database queries.
            List<TaxRateData> rates = GetApplicableTaxRateList(shipFromAddress, shipToAddress);

            TaxRateData taxRate = rates.Find(delegate(TaxRateData t)
            {
                return t.TaxClassId == taxClassId;
            });

            // Returns null when no applicable rate exists for the class.
            return taxRate;
        }

        #endregion

        #endregion

        #region ITaxRate

        /// <summary>
        /// Gets a list of tax rates.
        /// </summary>
        /// <param name="criteria">Filters and sorts the list.</param>
        /// <returns>The list of tax rates.</returns>
        public List<TaxRateData> GetList(TaxRateCriteria criteria)
        {
            Log.WriteStartMethod();

            try
            {
                // A TaxRateCriteria can be assigned to Criteria<TaxRateProperty>, so this goes
                // through the virtual GetList overload and subclasses can change its behaviour.
                Criteria<TaxRateProperty> genericTaxCriteria = criteria;
                return this.GetList(genericTaxCriteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #endregion

        #endregion

        #region Protected

        /// <summary>
        /// Gets a specific tax rate.
        /// </summary>
        /// <param name="taxRateId">The ID of the tax rate to retrieve.</param>        
        /// <returns>The tax rate.</returns>
        protected T GetRate<T>(long taxRateId) where T : TaxRateData, new()
        {
            // Lookup by ID goes through the virtual GetRateList, unlike the other GetRate
            // overloads, which call TaxDal directly.
            Criteria<TaxRateProperty> criteria = new Criteria<TaxRateProperty>();
            criteria.Filters.Add(new CriteriaFilter<TaxRateProperty>(TaxRateProperty.TaxRateId, CriteriaFilterOperator.EqualTo, taxRateId));
            List<T> rates = this.GetRateList<T>(criteria);

            if (rates.Count > 0)
            {
                return rates[0];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Gets a specific tax rate.
        /// </summary> 
        /// <param name="taxTypeId">The ID of the tax rate type to use in identifying the tax rate to retrieve.</param>
        /// <param name="typeItemId">The ID of the tax rate item to use in identifying the tax rate to retrieve.</param>
        /// <returns>The tax rate.</returns>
        protected virtual T GetRate<T>(long taxTypeId, long typeItemId) where T : TaxRateData, new()
        {
            Criteria<TaxRateProperty> criteria = new Criteria<TaxRateProperty>();
            criteria.Filters.Add(new CriteriaFilter<TaxRateProperty>(TaxRateProperty.TaxTypeId, CriteriaFilterOperator.EqualTo, taxTypeId));
            criteria.Filters.Add(new CriteriaFilter<TaxRateProperty>(TaxRateProperty.TypeItemId, CriteriaFilterOperator.EqualTo, typeItemId));

            // There is no class filter, so if more than one class has a rate for this type and
            // item, the first row the DAL returns wins.
            List<T> rates = TaxDal.GetTaxRateList<T>(criteria);

            if (rates.Count > 0)
            {
                return rates[0];
            }
            else
            {
                return null;
            }
            
        }

        /// <summary>
        /// Gets a specific tax rate.
        /// </summary>        
        /// <param name="taxTypeId">The ID of the tax rate type to use in identifying the tax rate to retrieve.</param>
        /// <param name="typeItemId">The ID of the tax rate item to use in identifying the tax rate to retrieve.</param>
        /// <param name="taxClassId">The ID of the tax rate class to use in identifying the tax rate to retrieve.</param>
        /// <returns>The tax rate.</returns>
        protected virtual T GetRate<T>(long taxTypeId, long typeItemId, long taxClassId) where T : TaxRateData, new()
        {
            Criteria<TaxRateProperty> criteria = new Criteria<TaxRateProperty>();
            criteria.Filters.Add(new CriteriaFilter<TaxRateProperty>(TaxRateProperty.TaxClassId, CriteriaFilterOperator.EqualTo, taxClassId));
            criteria.Filters.Add(new CriteriaFilter<TaxRateProperty>(TaxRateProperty.TypeItemId, CriteriaFilterOperator.EqualTo, typeItemId));
            criteria.Filters.Add(new CriteriaFilter<TaxRateProperty>(TaxRateProperty.TaxTypeId, CriteriaFilterOperator.EqualTo, taxTypeId));

            // Type, item and class together are the key that Add checks for duplicates.
            List<T> rates = TaxDal.GetTaxRateList<T>(criteria);

            if (rates.Count > 0)
            {
                return rates[0];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Gets a list of tax rates.
        /// </summary>
        /// <param name="criteria">Filters and sorts the list.</param>
        /// <returns>The list of tax rates.</returns>
        protected virtual List<T> GetRateList<T>(Criteria<TaxRateProperty> criteria) where T : TaxRateData, new()
        {
            return TaxDal.GetTaxRateList<T>(criteria);
        }

        #endregion

        #region Internal

        /// <summary>
        /// Helper method to return the proper TaxRateData-derived object per tax type ID.
        /// </summary>
        /// <param name="taxTypeId">The ID of the TaxType whose rate object is to be returned.</param>
        /// <returns>A new tax rate object matching the tax type.</returns>
        protected internal static TaxRateData GetNewTaxRateData(long taxTypeId)
        {
            // IDs not listed in TaxTypes get the base TaxRateData, so no postal-code-specific
            // fields are available for them.
            switch (taxTypeId)
            {
                case (long)CommerceTaxType.Country:
                    return new CountryTaxRateData();

                case (long)CommerceTaxType.Region:
                    return new RegionTaxRateData();

                case (long)CommerceTaxType.PostalCode:
                    return new PostalCodeTaxRateData();

                default:
                    return new TaxRateData();
            }
        }

        #endregion

    }
}
