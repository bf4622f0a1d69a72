using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Settings.DataIO;
using Jallavik.Cms.Settings.DxH;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Settings.DxH
{
    /// <summary>
    /// Business object for mappings of hub objects and their CMS mappings, all passed to
    /// DxhObjectMapDal.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:ValidateArgumentsOfPublicMethods", MessageId = "0#")]
    public class DxHMapping : CmsBusinessObject, IDxHMapping
    {
        #region Private Members

        private DxhObjectMapDal _dxhObjectMapDal;

        #endregion

        #region Constructor

        private DxHMapping()
            : base()
        {
        }

        public DxHMapping(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion
        /// <summary>
        /// Created on first use from base.RequestInformation and reused afterwards.
        /// </summary>
        private DxhObjectMapDal DxhObjectMapDal
        {
            get
            {
                if (null == _dxhObjectMapDal)
                {
                    _dxhObjectMapDal = new DxhObjectMapDal(base.RequestInformation);
                }
                return _dxhObjectMapDal;
            }
        }

        #region IDxHMapping Members

        /// <summary>
        /// Adds a DxHMappingData object.
        /// </summary>
        /// <param name="dxhObjectMap">The DxHMappingData to add.</param>
        /// <returns>The DxHMappingData object that was just added with new ID populated.</returns>
        public DxHMappingData Add(DxHMappingData dxhObjectMap)
        {
            // Validation runs outside the try, so an invalid object throws without WriteEndMethod
            // being logged.
            Log.WriteStartMethod();

            // validate Dxh Mapping
            ValidateDataObject(dxhObjectMap);

            try
            {
                return DxhObjectMapDal.Add(dxhObjectMap);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates a DxHMappingData object
        /// </summary>
        /// <param name="dxhObjectMap">The DxHMappingData object to update with updated data.</param>
        /// <returns>The updated DxHMappingData.</returns>
        public DxHMappingData Update(DxHMappingData dxhObjectMap)
        {
            // Same order as Add: validate first, then log the end only once the try block runs.
            Log.WriteStartMethod();

            // validate Dxh Mapping
            ValidateDataObject(dxhObjectMap);

            try
            {
                return DxhObjectMapDal.Update(dxhObjectMap);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes a DxHMappingData with the passed in ID.
        /// </summary>
        /// <param name="id">The ID of the DxHMappingData object to delete.</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();

            try
            {
                DxhObjectMapDal.Delete(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a DxhMapping on a passed in ID.
        /// </summary>
        /// <param name="id">The ID of the DxhMapping object to get.</param>
        /// <returns>The DxhMapping object that matches the passed in ID.</returns>
        public DxHMappingData GetItem(long id)
        {
            // Returns the first mapping whose ID equals id, or null when nothing matches.
            Log.WriteStartMethod();

            try
            {
                DxHMappingCriteria criteria = new DxHMappingCriteria();
                criteria.AddFilter(DxhObjectMapProperty.ID, CriteriaFilterOperator.EqualTo, id);
                List<DxHMappingData> myDxhMappingList = GetList(criteria);

                if (myDxhMappingList.Count > 0)
                {
                    return (myDxhMappingList[0]);
                }
                else
                {
                    return null;
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a list of DxhMappings based on the passed in criteria.
        /// </summary>
        /// <param name="criteria">The criteria to filter DxhMappings on.</param>
        /// <returns>The DxhMappings that meets the passed in criteria.</returns>
        public List<DxHMappingData> GetList(DxHMappingCriteria criteria)
        {
            Log.WriteStartMethod();

            try
            {
                return DxhObjectMapDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a list of DxhMappings based on the passed in criteria.
        /// </summary>
        /// <param name="criteria">The criteria to filter DxhMappings on.</param>
        /// <returns>The DxhMappings that meets the passed in criteria.</returns>
        List<DxHMappingData> IDxHMapping.GetListRef(ref DxHMappingCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Validates the CMS mapping before saving and returns the object from the DAL.
        /// </summary>
        public DxHCmsMappingData SaveCmsMappings(DxHCmsMappingData dxhcmsMappingData) 
        {
            Log.WriteStartMethod();

            // validate dxh Cms Mapping
            ValidateDataObject(dxhcmsMappingData);

            try
            {
                return DxhObjectMapDal.SaveCmsMappings(dxhcmsMappingData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Validates the whole data object even though it is only used to delete, so an invalid
        /// object cannot be used to delete mappings.
        /// </summary>
        public void DeleteCmsMappings(DxHCmsMappingData dxhcmsMappingData) 
        {
            Log.WriteStartMethod();

            // validate dxh Cms Mapping
            ValidateDataObject(dxhcmsMappingData);

            try
            {
                DxhObjectMapDal.DeleteCmsMappings(dxhcmsMappingData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Fetches the CMS mappings that belong to one mapping ID.
        /// </summary>
        public List<DxHCmsMappingData> GetCmsMappingList(long mapId)
        {
            Log.WriteStartMethod();

            try
            {
                return DxhObjectMapDal.GetCmsMappingList(mapId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Overload that filters CMS mappings by criteria instead of by a single mapping ID.
        /// </summary>
        public List<DxHCmsMappingData> GetCmsMappingList(DxHCmsMappingCriteria criteria)
        {
            Log.WriteStartMethod();

            try
            {
                return DxhObjectMapDal.GetCmsMappingList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion
    }
}
