namespace Jallavik.Cms.Framework.Services.Settings.DxH
{
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.DxH;

    using Microsoft.Practices.Unity;

    /// <summary>
    /// Client for the mapping service. Its endpoint name is written "DxhMappingService.svc", with a
    /// lowercase h.
    /// </summary>
    public class DxHMappingServiceClient : ServiceClient<IDxHMapping>, IDxHMapping
    {
        [InjectionConstructor]
        public DxHMappingServiceClient()
            : base("DxhMappingService.svc")
        {
        }

        public DxHMappingServiceClient(string authenticationToken)
            : base("DxhMappingService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Add a new DxH Mapping.
        /// </summary>
        /// <param name="DxhMappingData">DxHMappingData object indicating the new mapping to be added</param>
        /// <returns>An object representing the DxH Mapping that was added</returns>
        public DxHMappingData Add(DxHMappingData DxhMappingData)
        {
            try
            {
                // The service returns a new object; the caller's object keeps no server state
                // beyond the copied Id.
                DxHMappingData result = this.ServiceInstance.Add(DxhMappingData);
                // Copies the Id onto the caller's object, so that object can be passed straight to
                // Update or Delete.
                DxhMappingData.Id = result.Id;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates a DxH Mapping item.
        /// </summary>
        /// <param name="DxhMappingData">An object representing the DxH Mapping to update.</param>
        /// <returns>An object representing the updated DxH Mapping</returns>
        public DxHMappingData Update(DxHMappingData DxhMappingData)
        {
            try
            {
                return this.ServiceInstance.Update(DxhMappingData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes the requested DxH Mapping.
        /// </summary>
        /// <param name="id">The ID of the DxH Mapping to delete.</param>
        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Get a DxH Mapping by Id.
        /// </summary>
        /// <param name="id">The Id of the DxH Mapping.</param>
        /// <returns>The DxH Mapping.</returns>
        public DxHMappingData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Runs a paged search; the total record count is written back to the caller's criteria.
        /// </summary>
        public List<DxHMappingData> GetList(DxHMappingCriteria criteria)
        {
            try
            {
                DxHMappingCriteria rec;
                rec = criteria;
                // The criteria is sent by ref. The returned instance carries the total, which the
                // caller's object does not receive over the channel.
                var results = this.ServiceInstance.GetListRef(ref rec);
                criteria.PagingInfo.TotalRecords = rec.PagingInfo.TotalRecords;
                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Routes the interface call through GetList so the total is written back.
        /// </summary>
        List<DxHMappingData> IDxHMapping.GetListRef(ref DxHMappingCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Saves the CMS mappings held by the given DxHCmsMappingData object.
        /// </summary>
        /// <param name="DxhCmsMappingData">The CMS mappings to save.</param>
        /// <returns>
        /// The saved CMS mappings.
        /// </returns>
        public DxHCmsMappingData SaveCmsMappings(DxHCmsMappingData DxhCmsMappingData)
        {
            // Returns the mappings as saved by the service.
            try
            {
                return this.ServiceInstance.SaveCmsMappings(DxhCmsMappingData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes the CMS mappings held by the given DxHCmsMappingData object.
        /// </summary>
        /// <param name="DxhCmsMappingData">The CMS mappings to delete.</param>
        public void DeleteCmsMappings(DxHCmsMappingData DxhCmsMappingData)
        {
            try
            {
                this.ServiceInstance.DeleteCmsMappings(DxhCmsMappingData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Returns a list of CMS mappings for the given map id.
        /// </summary>
        /// <returns>
        /// Returns a list of DxHCmsMappingData.
        /// </returns>
        public List<DxHCmsMappingData> GetCmsMappingList(long mapId)
        {
            // Overload keyed by map Id; the criteria overload below filters by search criteria
            // instead.
            try
            {
                return this.ServiceInstance.GetCmsMappingList(mapId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Returns a list of CMS mappings, given search criteria
        /// </summary>
        /// <returns>
        /// Returns a list of DxHCmsMappingData.
        /// </returns>
        public List<DxHCmsMappingData> GetCmsMappingList(DxHCmsMappingCriteria criteria)
        {
            try
            {
                return this.ServiceInstance.GetCmsMappingList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }
    }

}
