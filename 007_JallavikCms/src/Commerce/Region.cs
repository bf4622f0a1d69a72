/*
 * Manages regions: admin-only add, update and delete with validation, plus lookup by id or
 * criteria through RegionDal. Deletion is gated by region strategies registered under the "Region"
 * key. Each strategy may veto and add messages to a shared ValidationResults, and a veto becomes
 * an exception carrying those messages before anything is removed.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms.Commerce.Data;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Exceptions;
    using Jallavik.Cms.Commerce.Helpers;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Extensibility.Commerce;
    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using EkEnumeration = Jallavik.Cms.Common.EkEnumeration;

    public class Region : CommerceBaseObject, IRegion, Jallavik.Cms.ICmsObject
    {
        private RegionDal _regionDalInstance;

        #region Constructors

        public Region() : base()
        {
        }
        public Region(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #endregion Constructors


        #region Properties
        internal RegionDal RegionDal
        {
            get
            {
                // Checked on every access, even when the DAL is already cached.
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }
                if (_regionDalInstance == null)
                {
                    _regionDalInstance = new RegionDal(RequestInformation);
                }
                return _regionDalInstance;
            }
        }

        protected List<RegionStrategy> StrategyList
        {
            get
            {
                // Fetched from the object factory on each access rather than cached, so each
                // caller requests the list anew.
                return ObjectFactory.GetStrategyList<RegionStrategy>("Region");
            }
        }
        #endregion Properties


        #region Methods

        /// <summary>
        /// Adds a new region.
        /// </summary>
        /// <param name="regionData"></param>
        /// <returns></returns>
        public RegionData Add(RegionData regionData)
        {
            //only admin can add/create new Region
            CheckUserPermission(0);
            // Validation runs after the permission check, so a non-admin gets the permission
            // failure first.
            var validationResult = regionData.Validate();
            if (!validationResult.IsValid)
            {
                EkException.ThrowException(new Jallavik.Cms.Common.CmsException(validationResult.GetAllValidationMessages(), validationResult));
            }

            // Save returns the stored row's id, which is written back onto the passed object and
            // returned.
            regionData.Id = RegionDal.Save(regionData);
            return regionData;
        }


        public RegionData Update(RegionData regionData)
        {
            //only admin can update Region
            CheckUserPermission(0);
            var validationResult = regionData.Validate();
            if (!validationResult.IsValid)
            {
                EkException.ThrowException(new Jallavik.Cms.Common.CmsException(validationResult.GetAllValidationMessages(), validationResult));
            }

            // Update shares Save with Add; the DAL decides which operation takes place.
            regionData.Id =  RegionDal.Save(regionData);
            return regionData;
        }


        /// <summary>
        /// Removes the region after the registered strategies allow it.
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id) 
        {
            //only admin can delete Region
            CheckUserPermission(0);
            ValidationResults validationResult = null;
            // The strategies are asked before anything is removed. A veto raises an exception with
            // the collected messages, and neither OnDelete nor the DAL delete runs.
            if (!CanDelete(id, out validationResult))
            {
                EkException.ThrowException(new Jallavik.Cms.Common.CmsException(validationResult.GetAllValidationMessages(), validationResult));
            }
            OnDelete(id);
            RegionDal.Delete(id);
        }

        /// <summary>
        /// Get the specified region by id
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public RegionData GetItem(long id)
        {
            // With descending Id order, the highest Id would be returned if several rows matched;
            // no match throws ApplicationException.
            var criteria = new Criteria<RegionProperty>(RegionProperty.Id, EkEnumeration.OrderByDirection.Descending);
            criteria.Filters.Add(new CriteriaFilter<RegionProperty>(RegionProperty.Id, CriteriaFilterOperator.EqualTo, id));
            var regions = GetList(criteria);
            if (regions.Count == 0)
            {
                throw new ApplicationException(string.Format(Errors.Region_NotFound, id));
            }
            return regions[0];
        }


        /// <summary>
        /// Get the list of regions filter by criteria 
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<RegionData> GetList(Criteria<RegionProperty> criteria)
        {
            return RegionDal.GetRegionList(criteria);
        }

        public bool CanDelete(long regionId, out ValidationResults result)
        {
            // A fresh result is created for each call, so messages from earlier checks never mix
            // in.
            result = new ValidationResults();
            return OnCanDelete(regionId, result);
        }

        protected bool OnCanDelete(long regionId, ValidationResults result)
        {
            bool isValid = true;
            foreach (var item in StrategyList)
            {
                // Each strategy receives its own event arguments for this region and request.
                var args = new CmsEventArgs(regionId, RequestInformation);
                // The && short-circuits: once a strategy says no, later strategies are not called
                // and add no messages. Example: if A returns false, B is never consulted and
                // result holds only A's messages. With no strategies, the region can be deleted.
                isValid = isValid && item.OnCanDelete(regionId, result, args);
            }
            return isValid;
        }

        protected void OnDelete(long regionId)
        {
            foreach (var item in StrategyList)
            {
                var args = new CmsEventArgs(regionId, RequestInformation);
            }
        }

        #endregion Methods
    }
}
