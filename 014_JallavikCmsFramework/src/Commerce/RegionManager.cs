using System;
using Jallavik.Cms.Commerce;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Instrumentation;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// API to get Region related info
    /// </summary>
    public class RegionManager : CmsApi<RegionManager>
    {
        #region Private Members

        IRegion _regionService;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public RegionManager()
            : base()
        { }

        /// <summary>
        /// Creates an RegionManager with a differnt mode aside for the ContentAPI.Current
        /// </summary>
        /// <param name="mode"></param>
        public RegionManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets a Interface of RegionService.
        /// </summary>
        protected IRegion RegionService
        {
            get
            {
                if (_regionService == null)
                {
                    _regionService = ObjectFactory.GetRegion(this.RequestInformation);
                }
                return _regionService;
            }
        }
        #endregion

        #region Manager Methods

        /// <summary>
        /// Adds a region.
        /// </summary>
        /// <param name="regionData">Region Data to be added.</param>
        /// <returns>The added region.</returns>
        public RegionData Add(RegionData regionData)
        {
            try
            {
                return this.RegionService.Add(regionData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a Region.
        /// </summary>
        /// <param name="regionData">Region data to be updated.</param>
        /// <returns>The updated region.</returns>
        public RegionData Update(RegionData regionData)
        {
            try
            {
                return RegionService.Update(regionData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a Region.
        /// </summary>
        /// <param name="regionId">Id of the region to be deleted.</param>
        public void Delete(long regionId)
        {
            try
            {
                RegionService.Delete(regionId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Validates whether a Region is in use prior to deleting it
        /// </summary>
        /// <param name="regionId">Id of the region.</param>
        public bool CanDelete(long regionId)
        {
            // As with CountryManager, the reasons a region cannot be deleted are dropped and only
            // the boolean is returned.
            ValidationResults message = null;
            try
            {
                return RegionService.CanDelete(regionId, out message);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
     
        /// <summary>
        /// Fetches Details of a Region.
        /// </summary>
        /// <param name="regionId">Id of the region.</param>
        /// <returns>Region Object with Region Details.</returns>
        public RegionData GetItem(long regionId)
        {
            try
            {
                return RegionService.GetItem(regionId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        
        /// <summary>
        /// Fetches a List of Region.
        /// </summary>
        /// <param name="criteria">Region criteria.</param>
        /// <returns>List of Regions.</returns>
        public List<RegionData> GetList(RegionCriteria criteria)
        {
            try
            {
                return RegionService.GetList(criteria);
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
